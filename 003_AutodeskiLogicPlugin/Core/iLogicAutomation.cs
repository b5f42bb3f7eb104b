using System;
using System.Collections.Generic;
using System.IO;
using Autodesk.iLogic.Core.Security;
using Autodesk.iLogic.Exec;
using Inventor;

namespace Autodesk.iLogic.Core
{
    /// <summary>
    /// The way in for a caller: runs a rule's text, or an external rule file, on a document.
    /// </summary>
    public class iLogicAutomation
    {
        private readonly iLogicCentral m_central;

        internal iLogicAutomation(iLogicCentral central)
        {
            m_central = central;
        }

        /// <summary>
        /// Finds the file through the settings' external rule folders and files, then runs it.
        /// </summary>
        public bool RunExternalRule(Document doc, string fileName)
        {
            string path = ExternalRuleFinder.Find(m_central.CommonSettings, fileName);
            if (path == null)
            {
                m_central.Addin.ShowException(new FileNotFoundException(fileName), fileName);
                return false;
            }
            return RunRuleText(doc, Path.GetFileNameWithoutExtension(path), System.IO.File.ReadAllText(path));
        }

        /// <summary>
        /// Compiles the rule with the unsafe-code check on and runs it. False when it does not
        /// compile, when the add-in refuses its unsafe items, or when it fails.
        /// </summary>
        public bool RunRuleText(Document doc, string ruleName, string ruleText)
        {
            RuleHost host = new RuleHost(m_central.Addin, doc, m_central.Server);
            string addinPath = m_central.CommonSettings != null ? m_central.CommonSettings.AddinPath : null;
            AppDomain domain = m_central.DomainManager.GetOrCreateOtherDomain(addinPath);
            AppDomExec exec = new AppDomExec { HostInterface = host };
            try
            {
                string assemName = exec.CompileCodeInOtherDomain(domain, ruleName, host.WrapRule(ruleText), true);
                if (string.IsNullOrEmpty(assemName))
                    return false;
                var unsafeItems = (HashSet<string>)domain.GetData(AppDomExec.UnsafeItemsPropertyName);
                if (unsafeItems.Count > 0 && !m_central.Addin.ApproveUnsafeRuleItems(new RuleWithUnsafeItems(ruleName, unsafeItems)))
                {
                    m_central.Addin.ShowException(new System.Security.SecurityException(
                        "The rule was refused. Unsafe items: " + string.Join(", ", unsafeItems)), ruleName);
                    return false;
                }
                if (m_central.UserInput != null)
                    m_central.UserInput.IncrementRulesRun();
                exec.ExecCodeInOtherDomain(domain, assemName);
                return true;
            }
            catch (Exception ex)
            {
                m_central.Addin.ShowException(ex, ruleName);
                return false;
            }
        }
    }
}
