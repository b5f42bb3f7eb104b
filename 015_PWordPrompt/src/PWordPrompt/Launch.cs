using System;
using System.Linq;
using System.Windows.Forms;
using FeatureCAM;
using Microsoft.Win32;
using System.IO;


namespace PWordPrompt
{
    /// <summary>
    /// All state is static, so only one prompt instance is tracked at a time across both toolbar
    /// commands.
    /// </summary>
    public class Launch
    {

        private static PWordPromptDialog prompt;
        /// <summary>
        /// Each button handler sets this before ShowForm, and openNewPrompt reads it to choose
        /// global or operation mode.
        /// </summary>
        private static bool setGlobal = false;

        private static FeatureCAM.Application fc = null;
        private static IFMDllAddIn ai = null;
        public static FeatureCAM.Application Application
        {
            get { return fc; }
            set { fc = value; }
        }

        public static IFMDllAddIn Addin
        {
            get { return ai; }
            set { ai = value; }
        }

        public static void OnConnect(object obj, tagFMAddInFlags flags)
        {
            // Create toolbar buttons
            fc.CommandBars.CreateButton("Utilities", "OperationPWordPrompt", tagFMMacroButtonFaceId.eMBFID_DwnArrow);
            // OnDisConnect deletes these buttons by the same names, so renaming one means changing
            // both places.
            fc.CommandBars.CreateButton("Utilities", "MachiningAttributesPWordPrompt", tagFMMacroButtonFaceId.eMBFID_UpArrow);

        }

        public static void OnDisConnect(tagFMAddInFlags flags)
        {
            fc.CommandBars.DeleteButton("Utilities", "OperationPWordPrompt");
            fc.CommandBars.DeleteButton("Utilities", "MachiningAttributesPWordPrompt");
        }

        public static void MachiningAttributesPWordPrompt()
        {
            setGlobal = true;
            ShowForm();
        }
        
        public static void OperationPWordPrompt()
        {
            setGlobal = false;
            ShowForm();
        }

        private static void ShowForm()
        {
            // Check if user has a recent config
            string recentConfigPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            // The first line of this file holds the last settings path chosen.
            recentConfigPath = recentConfigPath + @"\FMPostWordPrompt\RecentConfig.txt";

            StreamReader r = null;

            // Any failure opening it, such as a missing file or folder, leaves r null and falls
            // through to the file picker.
            try
            {
                r = File.OpenText(recentConfigPath);
            }
            catch(Exception e)
            {
                Console.WriteLine(e.StackTrace);
            }
            
            
            if (r != null)
            {
                // Only the first line is read. An empty file makes ReadLine return null, and that
                // null is passed on as the path.
                string recentPath = r.ReadLine();
                r.Close();

                openNewPrompt(recentPath);
            }
            else
            {
                OpenFileDialog openFileDialog1 = new OpenFileDialog();
                openFileDialog1.Filter = "Text Files (*.txt)|*.txt";
                if (openFileDialog1.ShowDialog() == DialogResult.OK)
                {
                    // The path is saved before openNewPrompt, whose ShowDialog blocks, so a newer
                    // configuration chosen inside the dialog is not overwritten afterwards. It is
                    // saved even when no dialog opens because nothing was selected.
                    // file doesn't exist
                    FileInfo fileInfo = new FileInfo(recentConfigPath);
                    fileInfo.Directory.Create(); // If the directory already exists, this method does nothing.
                    File.WriteAllText(fileInfo.FullName, openFileDialog1.FileName);

                    openNewPrompt(openFileDialog1.FileName);
                }
            }
        }

        private static void newConfigClicked(object sender, EventArgs e)
        {
            string recentConfigPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            recentConfigPath = recentConfigPath + @"\FMPostWordPrompt\RecentConfig.txt";

            OpenFileDialog openFileDialog1 = new OpenFileDialog();
            openFileDialog1.Filter = "Text Files (*.txt)|*.txt";
            if (openFileDialog1.ShowDialog() == DialogResult.OK)
            {
                // The old dialog is closed and released before the new one opens. CloseForm also
                // clears prompt when FormClosed fires, which Mono does inside Close.
                prompt.Close();
                prompt?.Dispose();
                prompt = null;

                FileInfo fileInfo = new FileInfo(recentConfigPath);
                fileInfo.Directory.Create(); // If the directory already exists, this method does nothing.
                File.WriteAllText(fileInfo.FullName, openFileDialog1.FileName);
                openNewPrompt(openFileDialog1.FileName);
            }
        }

        private static void openNewPrompt(string path)
        {
            //Check that an operation is selected unless editing global attributes
            if (fc.ActiveDocument.SelectedOperations.Count <= 0 && setGlobal == false)
            {
                MessageBox.Show("Please select an operation first.");
                return;
            }

            prompt = new PWordPromptDialog(path, fc, setGlobal);
            prompt.FormClosed += new FormClosedEventHandler(CloseForm);
            prompt.newConfigButton.Click += new EventHandler(newConfigClicked);
            prompt.ShowDialog();
        }

        private static void CloseForm(object sender, FormClosedEventArgs e)
        {
            prompt = null;
        }

    }
}
