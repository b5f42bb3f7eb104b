/*
 * Collects temporary file paths in one static list shared by the whole process; DeleteAll deletes
 * each path and then empties the list.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.IO;

namespace Autodesk.iLogic.Exec
{
    public class TempFiles
    {
        private static List<string> tempPaths = new List<string>();

        public static void Add(string path)
        {
            if (!string.IsNullOrEmpty(path))
            {
                tempPaths.Add(path);
            }
        }

        /// <summary>
        /// Enumerating a TempFileCollection yields its file names; unlike the string overload, this
        /// one does not skip empty entries.
        /// </summary>
        internal static void Add(TempFileCollection tempFiles)
        {
            foreach (var path in tempFiles)
            {
                tempPaths.Add(path as string);
            }
        }

        public static void DeleteAll()
        {
            foreach (var path in tempPaths)
            {
                // Each deletion failure is ignored, and the path is still cleared afterwards, so
                // it is not retried.
                try
                {
                    File.Delete(path);
                }
                catch (Exception) { }
            }
            tempPaths.Clear();
        }
    }
}
