/*
 * Holds a setup's string key-value map and its Operation list, both starting empty.
 */
using System.Collections.Generic;

namespace DalvoVel
{
    class Setup
    {
        public Dictionary<string, string> mappings = new Dictionary<string, string>();
        public List<Operation> operations = new List<Operation>();
    }
}
