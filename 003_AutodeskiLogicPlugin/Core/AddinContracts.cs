using System;
using System.Collections.Generic;
using Autodesk.iLogic.Core.Security;
using Inventor;

namespace iLogic
{
    /// <summary>
    /// The add-in's side of the engine: how it shows messages and answers questions.
    /// </summary>
    public interface iLogicAddin
    {
        void ShowException(Exception ex, string title);
        void ShowCompileErrors(string errors, string warnings, string title);
        /// <summary>True lets a rule with unsafe items run.</summary>
        bool ApproveUnsafeRuleItems(RuleWithUnsafeItems rule);
    }

    public interface UserInput
    {
        void IncrementRulesRun();
    }

    public interface CommonSettings
    {
        string AddinPath { get; set; }
        IList<string> ExternalRuleDirs { get; set; }
        event EventHandler ExternalRuleDirsChanged;
        IList<string> ExternalRuleFilenames { get; set; }
        string ExternalRuleCurrentDir { get; set; }
        string ExternalRuleDefaultExtension { get; set; }
    }

    /// <summary>
    /// Which events run rules; no event runs rules here, so it holds nothing yet.
    /// </summary>
    public class RulesOnEventsFilter
    {
    }
}

namespace Autodesk.iLogic.Core
{
    public interface UiBuilderGlue
    {
        void RenameParameter(Document doc, string oldName, string newName);
    }
}

namespace Autodesk.iLogic.Core.Security
{
    /// <summary>
    /// A rule and the unsafe items the checker found in it.
    /// </summary>
    public class RuleWithUnsafeItems
    {
        public RuleWithUnsafeItems(string ruleName, IEnumerable<string> unsafeItems)
        {
            RuleName = ruleName;
            UnsafeItems = new List<string>(unsafeItems);
        }

        public string RuleName { get; private set; }
        public IList<string> UnsafeItems { get; private set; }
    }
}
