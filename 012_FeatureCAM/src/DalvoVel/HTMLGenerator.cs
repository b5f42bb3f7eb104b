/*
 * Fills an HTML setup-sheet template read from disk with values from the active FeatureCAM
 * document and writes the result to another file. GenerateSetupSheet first replaces header keys
 * across the whole text, then expands the tool loop, the use-order tool loop and the setup loop,
 * and each setup copy expands its own operation loop. Each loop works the same way: the text
 * between the first opening tag and the last closing tag is copied once per item, the item's keys
 * are applied to that copy, brace placeholders left over are removed, and the whole tagged block
 * is replaced by the joined copies. Last, multi-turret blocks are stripped when there is no
 * turning setup.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using FeatureCAM;

namespace DalvoVel
{
    class HTMLGenerator
    {
        #region attributes

        /// <summary>
        /// Supplies the key-to-value maps for the header, tools, setups and operations; it is
        /// shared by every replacement step.
        /// </summary>
        private SSDictionaries dictionaries;

        #endregion
        #region constructors

        public HTMLGenerator()
        {
            this.dictionaries = new SSDictionaries();
        }

        #endregion
        #region methods

        public void GenerateSetupSheet(String templatePath, String outputPath)
        {
            // The whole template is held in memory as one string and rewritten step by step.
            String output = File.ReadAllText(templatePath);
            // replace header tags
            Dictionary<string, string> headerDict = this.dictionaries.GetHeaderDictionary();
            foreach (KeyValuePair<string, string> kv in headerDict)
            {
                // Each key is used as a regex pattern and each value as a replacement string, so
                // every match of the key is replaced.
                output = Regex.Replace(output, kv.Key, kv.Value);
            }

            ReplaceToolTags(ref output);
            ReplaceUseOrderToolTags(ref output);
            ReplaceSetupTags(ref output);
            // Runs after the loops are expanded, so multi-turret blocks copied into loop items are
            // removed too.
            CheckMultipleTurrets(ref output);

            // Writes the finished text to outputPath, overwriting any existing file there.
            File.WriteAllText(outputPath, output);
        }

        private void ReplaceToolTags(ref String template)
        {
            //replace all tags
            int toolLoopStart = template.IndexOf("<tool_loop>") + "<tool_loop>".Length;
            // Only the absence of the closing tag ends the method early; the block is then left as
            // it is.
            int toolLoopEnd = template.LastIndexOf("</tool_loop>");
            if (toolLoopEnd < 0)
                return;
            string toolLoop = template.Substring(toolLoopStart, toolLoopEnd - toolLoopStart);
            string newToolLoop = "";
            List<Dictionary<string, string>> toolDictList = this.dictionaries.GetToolsDictionaryList();
            for(int i = 0; i< toolDictList.Count; i++)
            {
                Dictionary<string, string> toolDict = toolDictList[i];
                // Each tool gets a fresh copy of the loop body, and the copies are concatenated in
                // list order.
                string newTool = string.Copy(toolLoop);
                foreach (KeyValuePair<string, string> kv in toolDict)
                {
                    newTool = Regex.Replace(newTool, kv.Key, kv.Value);
                }

                newToolLoop = newToolLoop + newTool;
            }
            //If there are not tools. Remove the placeholder
            newToolLoop = Regex.Replace(newToolLoop, "{.*}", "");

            // The greedy pattern with Singleline spans from the first opening tag to the last
            // closing tag, the same range the substring was taken from.
            template = Regex.Replace(template, "<tool_loop>.*</tool_loop>", newToolLoop, RegexOptions.Singleline);
        }

        private void ReplaceUseOrderToolTags(ref String template)
        {
            //replace all tags
            int toolLoopStart = template.IndexOf("<use_order_tool_loop>") + "<use_order_tool_loop>".Length;
            int toolLoopEnd = template.LastIndexOf("</use_order_tool_loop>");
            if (toolLoopEnd < 0)
                return;
            string toolLoop = template.Substring(toolLoopStart, toolLoopEnd - toolLoopStart);
            string newToolLoop = "";

            // The order of this list sets the order of the copies, while the values still come
            // from the shared tool dictionaries.
            List<IFMTool> useOrderToolList = SSUtil.GetUseOrderToolList();

            for(int i = 0; i< useOrderToolList.Count;i++)
            {
                IFMTool tool = useOrderToolList[i];
                List<Dictionary<string, string>> toolDictList = this.dictionaries.GetToolsDictionaryList();
                Dictionary<string, string> toolDict = new Dictionary<string, string>();
                for(int j = 0; j<toolDictList.Count;j++)
                {
                    Dictionary<string, string> testToolDict = toolDictList[j];
                    // Matches by name; if no dictionary matches, toolDict stays empty and the copy
                    // keeps its placeholders until the brace cleanup below.
                    if (testToolDict["{tool.name}"].Equals(tool.Name))
                    {
                        toolDict = testToolDict;
                        break;
                    }
                }

                string newTool = string.Copy(toolLoop);
                foreach (KeyValuePair<string, string> kv in toolDict)
                {
                    var rgx = new Regex("tool");
                    // Only the first "tool" is rewritten, so the key "{tool.name}" becomes
                    // "{use_order_tool.name}" and matches this loop's own placeholders.
                    String key = rgx.Replace(kv.Key, "use_order_tool",1);
                    newTool = Regex.Replace(newTool, key, kv.Value);
                }

                newToolLoop = newToolLoop + newTool;
            }
            //If there are not tools. Remove the placeholder
            newToolLoop = Regex.Replace(newToolLoop, "{.*}", "");

            template = Regex.Replace(template, "<use_order_tool_loop>.*</use_order_tool_loop>", newToolLoop, RegexOptions.Singleline);
        }

        private void ReplaceSetupTags(ref String template)
        {
            //replace all tags
            int setupLoopStart = template.IndexOf("<setup_loop>") + "<setup_loop>".Length;
            int setupLoopEnd = template.LastIndexOf("</setup_loop>");
            if (setupLoopEnd < 0)
                return;
            string setupLoop = template.Substring(setupLoopStart, setupLoopEnd - setupLoopStart);
            string newSetupLoop = "";
            FMSetups setups = SSUtil.fc.ActiveDocument.Setups;
            List<Setup> setupDictList = this.dictionaries.GetSetupsDictionaryList();
            // Starts at -1 so the first enabled setup reads dictionary entry 0.
            int enabledSetupIndex = -1;
            for (int i=0; i < setups.Count; i++)
            {
                // The collection is one-based. With setup 1 disabled and setup 2 enabled, i is 1
                // and enabledSetupIndex becomes 0.
                if (setups.Item(i + 1).Enabled)
                {
                    enabledSetupIndex++;
                    Dictionary<string, string> setupDict = setupDictList[enabledSetupIndex].mappings;
                    string newSetup = string.Copy(setupLoop);
                    foreach (KeyValuePair<string, string> kv in setupDict)
                    {
                        newSetup = Regex.Replace(newSetup, kv.Key, kv.Value);
                    }
                    // i is the position among all setups and picks the document setup; enabledSetupIndex
                    // counts enabled setups only and picks the dictionary entry, so the two differ
                    // once a setup is disabled.
                    ReplaceOperationTags(ref newSetup, i, enabledSetupIndex);
                    newSetupLoop = newSetupLoop + newSetup;
                }
            }
            //If there are not setups. Remove the placeholder
            newSetupLoop = Regex.Replace(newSetupLoop, "{.*}", "");

            template = Regex.Replace(template, "<setup_loop>.*</setup_loop>", newSetupLoop, RegexOptions.Singleline);
        }

        private void ReplaceOperationTags(ref String setupHTML, int FcSetupIndex, int setupIndex)
        {
            //replace all tags
            int operationLoopStart = setupHTML.IndexOf("<operation_loop>") + "<operation_loop>".Length;
            int operationLoopEnd = setupHTML.LastIndexOf("</operation_loop>");
            if (operationLoopEnd < 0)
                return;
            string operationLoop = setupHTML.Substring(operationLoopStart, operationLoopEnd - operationLoopStart);
            string newOperationLoop = "";

            List<Setup> setupDictList = this.dictionaries.GetSetupsDictionaryList();

            // Not reset between features, so the operations of every feature in the setup share
            // one running count.
            int operationIndex = 0;

            // FcSetupIndex is zero-based, so one is added for the one-based collection.
            FMFeatures features = SSUtil.fc.ActiveDocument.Setups.Item(FcSetupIndex + 1).Features;

            for(int i = 0; i < features.Count; i++)
            {
                FMOperations operations = features.Item(i + 1).Operations;
                for(int j = 0; j< operations.Count;j++)
                {
                    setupDictList[setupIndex].operations.Add(new Operation());
                    // An empty Operation is appended for every operation visited, and the
                    // dictionary read is the one at operationIndex, so the index counts
                    // operations across all features of the setup, not per feature.
                    Dictionary<string, string> operationDict = setupDictList[setupIndex].operations[operationIndex].mappings;
                    operationIndex++;

                    string newOperation = string.Copy(operationLoop);
                    foreach (KeyValuePair<string,string> kv in operationDict)
                    {
                        newOperation = Regex.Replace(newOperation, kv.Key, kv.Value);
                    }

                    newOperationLoop = newOperationLoop + newOperation;
                }
            }
            //If there are not operations. Remove the placeholder
            newOperationLoop = Regex.Replace(newOperationLoop, "{.*}", "");

            // Replaces the operation block only inside this setup copy, so each setup lists its
            // own operations.
            setupHTML = Regex.Replace(setupHTML, "<operation_loop>.*</operation_loop>", newOperationLoop, RegexOptions.Singleline);
        }

        private void CheckMultipleTurrets(ref String template)
        {
            if(!SSUtil.HasTurningSetup())
            {
                // The lazy pattern removes each block on its own, keeping the text between
                // separate blocks; when a turning setup exists, the blocks and their tags stay in
                // the output unchanged.
                template = Regex.Replace(template, @"<if_multi_turret>.*?</if_multi_turret>", "", RegexOptions.Singleline);
            }
        }

        #endregion
    }

}
