/*
 * Serves as the Inventor add-in entry point. Activate builds an iLogicCentral around the
 * InventorServer taken from the add-in site and attaches the null UI parts and plugin settings.
 * Automation exposes that object's external API, and Deactivate shuts it down and releases the COM
 * server.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Autodesk.iLogic.Core;
using Inventor;

namespace Autodesk.iLogic.Plugin
{
    [GuidAttribute("0D2B023E-E375-4bd0-9871-8D25465B7F3F")]
    public class PluginServer : ApplicationAddInServer
    {
        private InventorServer m_inventorServer;
        internal iLogicCentral iLogicCentral { get; private set; }

        public PluginServer()
        {
        }

        public void Activate(ApplicationAddInSite addInSiteObject, bool firstTime)
        {
            Trace.WriteLine("iLogic Plugin: initializing...");
            m_inventorServer = addInSiteObject.InventorServer;
            var addin = new NullAddin();
            // iLogicCentral must exist before its user input, settings and glue are assigned, and
            // Automation and Deactivate use it, so both need Activate to have run first.
            iLogicCentral = new iLogicCentral(addin, m_inventorServer);
            iLogicCentral.UserInput = new NullUserInput();
            iLogicCentral.CommonSettings = new PluginSettings();
            iLogicCentral.UiBuilderGlue = new NullUiBuilder();
        }

        public void Deactivate()
        {
            iLogicCentral.Deactivate();
            if (System.Runtime.InteropServices.Marshal.IsComObject(m_inventorServer))
                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_inventorServer);
            m_inventorServer = null;
            // Forces a collection and waits for finalizers, so objects that still hold COM
            // references are finalized during deactivation.
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }
        public void ExecuteCommand(int commandID)
        {
        }
        public object Automation
        {
            get { return iLogicCentral.ExternalApi; }
        }
    }
}
