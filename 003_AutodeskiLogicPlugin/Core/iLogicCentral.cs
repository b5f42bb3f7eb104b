using System;
using Autodesk.iLogic.Exec;
using iLogic;
using Inventor;

namespace Autodesk.iLogic.Core
{
    /// <summary>
    /// The engine's centre: holds what the add-in plugs in and runs rules through 002.
    /// </summary>
    public class iLogicCentral
    {
        /// <summary>
        /// Rules are Visual Basic and call its run-time library, System and LINQ. The rule checker allows
        /// only the assemblies that this assembly references, so it references these too.
        /// </summary>
        internal static readonly Type[] RuleLibraries = { typeof(Microsoft.VisualBasic.Constants), typeof(System.Uri), typeof(System.Linq.Enumerable) };

        public iLogicCentral(iLogicAddin addin, InventorServer server)
        {
            Addin = addin;
            Server = server;
            DomainManager = new OurDomainManager("iLogic");
            ExternalApi = new iLogicAutomation(this);
        }

        public iLogicAddin Addin { get; private set; }
        public InventorServer Server { get; private set; }
        public UserInput UserInput { get; set; }
        public CommonSettings CommonSettings { get; set; }
        public UiBuilderGlue UiBuilderGlue { get; set; }
        internal OurDomainManager DomainManager { get; private set; }

        /// <summary>
        /// The object other programs drive the engine with.
        /// </summary>
        public iLogicAutomation ExternalApi { get; private set; }

        public void Deactivate()
        {
            DomainManager.UnloadOtherDomain();
            TempFiles.DeleteAll();
        }
    }
}
