using System;

namespace Autodesk.iLogic.Common
{
    public static class iLogicDirectories
    {
        /// <summary>
        /// The host program's folder: the folder of the running program.
        /// </summary>
        public static string InventorPath
        {
            get { return AppDomain.CurrentDomain.BaseDirectory; }
        }
    }
}
