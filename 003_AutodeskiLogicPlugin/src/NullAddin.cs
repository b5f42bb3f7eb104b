/*
 * Stands in for the interactive iLogic add-in when there is no user interface. It reports silent
 * operation, writes exceptions and compile errors to Trace output instead of showing them, ignores
 * rules browser and launcher updates, and refuses every rule that has unsafe items.
 */
using System;
using System.Diagnostics;
using Autodesk.iLogic.Core;
using Autodesk.iLogic.Core.Security;
using iLogic;

namespace Autodesk.iLogic.Plugin
{
    internal class NullAddin : iLogicAddin
    {
        /// <summary>
        /// Always reports silent operation, and the setter discards assignments, so callers cannot
        /// turn dialogs back on.
        /// </summary>
        public bool iLogicSilentOperation { get { return true; } set { } }
        public void SaveSilentOperation()
        { }

        public void UpdateCommandStates() { }
        public bool ActiveCommandIsValid { get; set; }
        public int ActiveCommandValidCounter { get; set; }
        public void ShowException(Exception ex, string title)
        {
            Trace.WriteLine("Exception in iLogic: " + title);
            Trace.WriteLine(ex.ToString());
        }

        public void ShowCompileErrors(string errors, string warnings, string title)
        {
            Trace.WriteLine(title);
            Trace.WriteLine(errors);
            Trace.WriteLine(warnings);
        }

        public void RulesBrowserUpdate(Inventor.Document doc, bool outOfProcess) { }

        public void UiLauncherUpdate(Inventor.Document doc, bool outOfProcess) { }

        public bool ApproveUnsafeRuleItems(RuleWithUnsafeItems rule)
        {
            return false;
        }

        /// <summary>
        /// Starts with no valid active command and a counter of -1.
        /// </summary>
        internal NullAddin()
        {
            ActiveCommandIsValid = false;
            ActiveCommandValidCounter = -1;
        }
    }
}
