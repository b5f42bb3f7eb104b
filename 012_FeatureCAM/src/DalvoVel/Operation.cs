/*
 * Stores an operation's string key-value pairs in a dictionary that starts empty.
 */
using System.Collections.Generic;

namespace DalvoVel
{
    class Operation
    {
        public Dictionary<string, string> mappings = new Dictionary<string, string>();
    }
}
