/*
 * Supplies a user-input handler whose rule counter and command calls do nothing, and which never
 * reports being inside an update during open.
 */
using Autodesk.iLogic.Core;
using Autodesk.iLogic.Core.Security;
using iLogic;

namespace Autodesk.iLogic.Plugin
{
    internal class NullUserInput : UserInput
    {
        public void IncrementRulesRun()
        { }
        public void ActivateCommand()
        { }

        public void TerminateCommand()
        { }

        public bool WithinUpdateDuringOpen { get { return false; } }
    }
}
