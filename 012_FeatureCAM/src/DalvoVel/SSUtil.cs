using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using FeatureCAM;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("FusionProduction.Tests")]

namespace DalvoVel
{
    /// <summary>
    /// The setup-sheet helpers the dialog and the dictionaries share: the running application, the
    /// files written for the service (images and sheets), the sheets made from the templates, and
    /// the dictionary helpers.
    /// </summary>
    static class SSUtil
    {
        public static FeatureCAM.Application fc;
        /// <summary>When set, the files go into a subfolder named after the document.</summary>
        public static bool createSubFolder;
        /// <summary>Folder of the HTML templates, ending in a separator.</summary>
        public static string htmlTemplateRoot;

        const int imageWidth = 800;
        const int imageHeight = 600;

        static string OutputFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "FusionProduction");
            if (createSubFolder)
                folder = Path.Combine(folder, FileName(fc.ActiveDocument.Name));
            return folder;
        }

        static string FileName(string name)
        {
            foreach (char c in Path.GetInvalidFileNameChars())
                name = name.Replace(c, '_');
            return name;
        }

        public static string GetSetupImagePath(string setupName) => Path.Combine(OutputFolder(), "setup_" + FileName(setupName) + ".png");
        public static string GetSetupHtmlPath(string setupName) => Path.Combine(OutputFolder(), "setup_" + FileName(setupName) + ".html");
        public static string GetSetupDescrPath(string setupName) => Path.Combine(OutputFolder(), "setup_" + FileName(setupName) + "_desc.html");
        public static string GetDocumentImagePath() => Path.Combine(OutputFolder(), "part.png");
        public static string GetSetupSheetHTMLPath() => Path.Combine(OutputFolder(), "setup_sheet.html");
        public static string GetToolImagePath(string toolName) => Path.Combine(OutputFolder(), "tool_" + FileName(toolName) + ".bmp");

        /// <summary>Makes the folder the images and sheets of the document's setups are written to.</summary>
        public static void InitilizeAllSetups()
        {
            Directory.CreateDirectory(OutputFolder());
        }

        public static void SaveDocumentImage()
        {
            fc.ActiveDocument.ActiveWindow.SaveImage(GetDocumentImagePath(), imageWidth, imageHeight);
        }

        /// <summary>The image of the active setup, in the window's current view.</summary>
        public static void SaveSetupImage()
        {
            fc.ActiveDocument.ActiveWindow.SaveImage(GetSetupImagePath(fc.ActiveDocument.ActiveSetup.Name), imageWidth, imageHeight);
        }

        /// <summary>The full sheet of the enabled setups.</summary>
        public static void SetupSheetHTML(string template)
        {
            new HTMLGenerator().GenerateSetupSheet(htmlTemplateRoot + template, GetSetupSheetHTMLPath());
        }

        /// <summary>The sheet and the task description of the active setup, the only one enabled.</summary>
        public static void SingleSetupSheetHTML(string setupTemplate, string descTemplate)
        {
            string name = fc.ActiveDocument.ActiveSetup.Name;
            HTMLGenerator generator = new HTMLGenerator();
            generator.GenerateSetupSheet(htmlTemplateRoot + setupTemplate, GetSetupHtmlPath(name));
            generator.GenerateSetupSheet(htmlTemplateRoot + descTemplate, GetSetupDescrPath(name));
        }

        public static void ShowSetupSheet()
        {
            Process.Start(GetSetupSheetHTMLPath());
        }

        public static void ShowSingleSetupSheet()
        {
            Process.Start(GetSetupHtmlPath(fc.ActiveDocument.ActiveSetup.Name));
        }

        public static bool HasTurningSetup()
        {
            FMSetups setups = fc.ActiveDocument.Setups;
            for (int i = 0; i < setups.Count; i++)
            {
                FMSetup setup = setups.Item(i + 1);
                if (setup.Enabled && (setup.Type & tagFMSetupType.eST_Turning) != 0)
                    return true;
            }
            return false;
        }

        /// <summary>The tools of the enabled setups' operations, each once, in the order they are first used.</summary>
        public static List<IFMTool> GetUseOrderToolList()
        {
            List<IFMTool> tools = new List<IFMTool>();
            FMSetups setups = fc.ActiveDocument.Setups;
            for (int i = 0; i < setups.Count; i++)
            {
                FMSetup setup = setups.Item(i + 1);
                if (!setup.Enabled) continue;
                FMFeatures features = setup.Features;
                for (int j = 0; j < features.Count; j++)
                {
                    FMOperations operations = features.Item(j + 1).Operations;
                    for (int k = 0; k < operations.Count; k++)
                    {
                        IFMTool tool = operations.Item(k + 1).Tool;
                        if (tool != null && !tools.Exists(t => t.Name == tool.Name))
                            tools.Add(tool);
                    }
                }
            }
            return tools;
        }

        /// <summary>Adds the key or overwrites its value.</summary>
        public static void SetDictValue(Dictionary<string, string> dict, string key, string value)
        {
            dict[key] = value;
        }

        /// <summary>The key's value; an empty string for a missing key.</summary>
        public static string GetDictValue(Dictionary<string, string> dict, string key)
        {
            return GetDictValue<string>(dict, key);
        }

        public static string GetDictValue<T>(Dictionary<T, string> dict, T key)
        {
            string value;
            return dict.TryGetValue(key, out value) && value != null ? value : "";
        }
    }
}
