/*
 * Holds the iLogic settings the plugin hands to iLogicCentral. Rules on events are enabled by
 * default, and the default external rule extension comes from ExternalRuleFinder. Each list
 * property keeps its own private list and copies incoming items into it, so the caller's
 * collection is not kept.
 */
using System;
using System.Collections.Generic;
using Autodesk.iLogic.Core;
using iLogic;

namespace Autodesk.iLogic.Plugin
{
    internal class PluginSettings : CommonSettings
    {
        internal PluginSettings()
        {
            RulesOnEventsEnabled = true;
            ExternalRuleDefaultExtension = ExternalRuleFinder.DefaultExtension;
        }

        public string AddinPath { get; set; }

        /// <summary>
        /// Assigning a value replaces the list contents: the list is cleared, the items are copied,
        /// and ExternalRuleDirsChanged is raised even for null, which leaves the list empty.
        /// Changes made through the returned list raise no event.
        /// </summary>
        public IList<string> ExternalRuleDirs
        {
            get { return externalRuleDirs; }
            set
            {
                externalRuleDirs.Clear();
                if (value != null)
                {
                    foreach (var path in value)
                    {
                        externalRuleDirs.Add(path);
                    }
                }
                OnExternalRuleDirsChanged();
            }
        }
        private readonly List<string> externalRuleDirs = new List<string>();

        public event EventHandler ExternalRuleDirsChanged;
        public void OnExternalRuleDirsChanged() => ExternalRuleDirsChanged?.Invoke(this, EventArgs.Empty);

        /// <summary>
        /// Unlike ExternalRuleDirs, setting this raises no event; assigning null just leaves the
        /// list empty.
        /// </summary>
        public IList<string> ExternalRuleFilenames
        {
            get { return externalRuleFilenames; }
            set
            {
                externalRuleFilenames.Clear();
                if (value == null)
                {
                    return;
                }
                foreach (var path in value)
                {
                    externalRuleFilenames.Add(path);
                }
            }
        }
        private readonly List<string> externalRuleFilenames = new List<string>();

        public string ExternalRuleCurrentDir { get; set; }
        public string ExternalRuleDefaultExtension { get; set; }
        public bool RulesOnEventsEnabled { get; set; }
        public RulesOnEventsFilter RulesOnEventsFilter { get; set; }
        public bool RuleInspectionEnabled { get; set; }
    }
}
