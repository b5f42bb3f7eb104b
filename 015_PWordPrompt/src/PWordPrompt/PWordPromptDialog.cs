/*
 * Reads a tab-separated configuration file into a list of PWord entries and builds one row per
 * entry inside panel2, showing a label, a "P<index>" variable name, an override marker and an
 * input control. Each control starts from the post PWord attribute, read from the active document
 * in global mode or from one selected operation otherwise. User edits pass through
 * PWordInput_ValueChanged into each PWord's value, hasChanged and isOverride fields. Ok hands
 * those fields to setPWords, which writes changed words to every selected operation or to the
 * document, while Reset All, Load Default Values and Cancel only change the controls and in-memory
 * state. The constructor order matters: PWords must be filled before the values are read and the
 * rows are built, and the rows set the isOverrideLabel and control references that later methods
 * use.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.IO;


using FeatureCAM;

namespace PWordPrompt
{

    public partial class PWordPromptDialog : System.Windows.Forms.Form
    {
        /// <summary>
        /// Static, so every dialog instance shares one application reference and each constructor
        /// call overwrites it.
        /// </summary>
        private static FeatureCAM.Application app;
        /// <summary>
        /// One entry per configuration line, in file order; a word's list position is its row
        /// number, which is stored in its control's Tag so the change handler can find it again.
        /// </summary>
        private List<PWord> PWords;
        private bool global = false;//true when editing the machining attributes instead of the selected operations
        /// <summary>
        /// Gate for PWordInput_ValueChanged: while false, setting Text, Checked or SelectedIndex in
        /// code is not recorded as a user edit.
        /// </summary>
        private bool checkValueChanged;

        /// <summary>
        /// Exposes the designer's NewConfig button to callers; this form itself only gives it a
        /// tooltip.
        /// </summary>
        public Button newConfigButton
        {
            get { return NewConfig; }
        }



        /// <summary>
        /// If filename cannot be opened, ImportParameters asks the user to pick a file instead, and
        /// cancelling that leaves the dialog with headers only.
        /// </summary>
        public PWordPromptDialog(System.String filename, FeatureCAM.Application _app, bool _global)
        {
            InitializeComponent();

            app = _app;
            global = _global;

            PWords = new List<PWord>();
            checkValueChanged = false;

            // Must run before initValues and the row builders, since all of them loop over PWords.
            ImportParameters(filename);
            MinimizeBox = false;

            if (global)
            {
                Text = "Machining Attributes PWord Prompt";
            }
            else
            {
                Text = "Operation PWord Prompt";
            }
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;

            // Delays are in milliseconds: 1.2 s before a tooltip first shows, and 5 s before it
            // hides again.
            toolTip1.AutoPopDelay = 5000;
            toolTip1.InitialDelay = 1200;
            toolTip1.ReshowDelay = 700;
            toolTip1.ShowAlways = true;


            toolTip1.SetToolTip(newConfigButton, "Select a new configuration file.\nThis will reconfigure the form.");

            // initValues fills each value before AddInputAndValues copies it into the controls;
            // AddValueChangedLabel must run before AddInputAndValues because checkOverride writes
            // to isOverrideLabel.
            initValues();
            AddHeaders();
            AddLabels();
            AddValueChangedLabel();
            AddInputAndValues();

            // Turned on only after every control holds its starting value, so from here on every
            // change counts as a user edit.
            checkValueChanged = true;
        }



        /// <summary>
        /// This method here handles the input from the PWord Prompt Configuration file. Basically assigns all the input files into our PWord class.
        /// </summary>
        /// <param name="filename"></param>
        private void ImportParameters(string filename)
        {
            // Stays null when the open fails, which is the signal to fall back to a file picker.
            System.IO.StreamReader file = null;
            try
            {
                file = System.IO.File.OpenText(filename);
            }
            catch (Exception e)
            {
                Console.WriteLine(e.StackTrace);
            }


            //the configuration file could not be opened, so let the user pick one
            if (file == null)
            {
                OpenFileDialog ofD = new OpenFileDialog();
                ofD.Filter = ("Text Files (*.txt)|*.txt");
                if (ofD.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    // The chosen path is saved as the only content of RecentConfig.txt under the
                    // user's ApplicationData folder; Directory.Create does nothing when the folder
                    // already exists.
                    file = System.IO.File.OpenText(ofD.FileName);

                    FileInfo newFile = new FileInfo(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\FMPostWordPrompt\RecentConfig.txt");
                    newFile.Directory.Create();
                    File.WriteAllText(newFile.FullName, ofD.FileName);


                }
                else
                {
                    // A cancelled picker leaves PWords empty, so the form shows its headers and no
                    // rows.
                    return;
                }
            }



            string line;
            // Column layout per line: label, index, default value, description, input type, and
            // from column five on the options of a dropdown or checkbox.
            while ((line = file.ReadLine()) != null)
            {
                // String.Split always returns at least one element, so a blank line yields a
                // single empty label.
                string[] values = line.Split('\t');


                //defaults
                string label = "P0";
                // These starting values stay in place for any column the line does not supply.
                int index = 0;
                string defaultValue = "";
                string inputType = "textbox";
                List<string> inputParameters = new List<string>();
                string description = "";


                //If the config file has an issue, use the default values
                if (values.Length != 0)
                {
                    // Because Split never returns an empty array, this always takes column 0, even
                    // when it is empty.
                    label = values[0];
                }
                try
                {
                    // A missing or non-numeric index throws and is only logged, leaving index at
                    // 0; for example a line holding just "Coolant" becomes word P0.
                    index = Convert.ToInt32(values[1]);
                }
                catch (Exception e)
                {
                    Console.WriteLine(e.StackTrace);
                }
                if (values.Length >= 3)
                {
                    defaultValue = values[2];
                }

                if (values.Length >= 4)
                {
                    description = values[3];
                }

                // Lower-casing and removing spaces lets "Drop Down" or "CheckBox" match the
                // literal types compared in AddInputAndValues.
                if (values.Length >= 5)
                {
                    //convert to the commandline formating
                    inputType = values[4].ToLower().Replace(" ", string.Empty);
                }
                // The leading blank item is option 0, which resetPWords and loadDefaultValues
                // treat as "no selection".
                if (inputType.Equals("dropdown"))
                {
                    //if dropdown, a blank line is need to signify nothing was selected
                    inputParameters.Add("");
                }
                // Empty cells are skipped, so trailing tabs do not add blank options; for a
                // checkbox, option 0 is the value resetPWords compares against.
                for (int i = 5; i < values.Length; i++)
                {
                    if (!values[i].Equals(""))
                    {
                        inputParameters.Add(values[i]);
                    }
                }




                //If the config name is empty, use defaults
                if (label.Equals(""))
                {
                    // An empty label falls back to the variable name, e.g. index 12 gives "P12".
                    label = "P" + index.ToString();
                }

                // Reached only when column 4 holds nothing but spaces.
                if (inputType.Equals(""))
                {
                    inputType = "textbox";
                }

                if (defaultValue.Equals(""))
                {
                    // Null rather than "" marks a word with no default value.
                    defaultValue = null;
                }
                // Inserts a line break after every full run of 75 characters, so a 160-character
                // description becomes lines of 75, 75 and 10.
                description = System.Text.RegularExpressions.Regex.Replace(description, "(.{75})", "$1" + System.Environment.NewLine);
                PWords.Add(new PWord(label, index, defaultValue, inputType, inputParameters, description));
            }
        }

        /// <summary>
        /// Loads the default values into the PWords that have one.
        /// </summary>
        private void loadDefaultValues()
        {
            // Tracks whether any word received a value, so the user can be told when nothing was
            // applied.
            bool isChanged = false;


            foreach (PWord p in PWords)
            {
                // First case: the word has no current attribute value but does have a default.
                if (p.value == null && p.defaultValue != null)
                {
                    isChanged = true;
                    // A "Checked" default on a checkbox is stored as "1", the same value the
                    // checkbox handler writes.
                    if (p.defaultValue.Equals("Checked") && p.control is CheckBox)
                    {
                        p.value = "1";
                        (p.control as CheckBox).Checked = true;
                    }
                    else
                    {
                        // For a dropdown, a default that is not one of the options gives IndexOf
                        // -1, which clears the selection.
                        p.value = p.defaultValue;
                        if (p.control is ComboBox)
                        {
                            (p.control as ComboBox).SelectedIndex = p.inputParams.IndexOf(p.value);
                        }
                        else if (p.control is TextBox)
                        {
                            (p.control as TextBox).Text = p.value;
                        }
                    }


                    // Setting the control above also fires PWordInput_ValueChanged, because
                    // checkValueChanged is already true; marking hasChanged here makes Ok write
                    // the default.
                    p.hasChanged = true;
                    // Only operation mode shows override markers, so a default applied to an
                    // operation is flagged with "*".
                    if (!global)
                    {
                        p.isOverride = true;
                        p.isOverrideLabel.Text = "*";
                    }

                }
                else if (p.control is TextBox && (p.control as TextBox).Text.Equals("") && p.defaultValue != null)
                {
                    isChanged = true;
                    p.value = p.defaultValue;
                    (p.control as TextBox).Text = p.value;
                }
                else if (p.control is ComboBox && (p.control as ComboBox).SelectedIndex == 0 && p.defaultValue != null)
                {
                    // Third case: the dropdown sits on the blank option 0.
                    isChanged = true;
                    p.value = p.defaultValue;
                    (p.control as ComboBox).SelectedIndex = p.inputParams.IndexOf(p.value);
                }
                else if (p.control is CheckBox && !(p.control as CheckBox).Checked && p.defaultValue != null)
                {
                    // Any default checks an unchecked checkbox, and the CheckedChanged handler
                    // that fires then replaces this value with "1".
                    isChanged = true;
                    p.value = p.defaultValue;
                    (p.control as CheckBox).Checked = true;
                }


            }


            // The message appears only when not one word matched any of the four cases.
            if (!isChanged)
            {
                MessageBox.Show("Default values could not be applied. Either they do not exist or they correspond to post variables that have already been set.");
            }
        }

        /// <summary>
        /// Set the values for PWords based on the attributes in FeatureCAM. Stores it in a list
        /// </summary>
        private void initValues()
        {
            // Seeds each word's value from the attribute at its index; later code treats null as
            // "not set".
            foreach (PWord p in PWords)
            {
                if (global)
                {
                    p.value = app.ActiveDocument[tagFMAttributeId.eAID_PostPword, p.index];
                }
                else
                {
                    // Reads only SelectedOperations.Item(1), so with several operations selected
                    // the dialog shows that one operation's values.
                    p.value = app.ActiveDocument.SelectedOperations.Item(1)[tagFMAttributeId.eAID_PostPword, p.index];
                }
            }
        }

        /// <summary>
        /// sets the Global PWord (for the whole part) and sets the operations PWords
        /// </summary>
        private void setPWords(IFMOperation oper)
        {
            // Decides per word whether its value is written; it is set back to true at the end of
            // every iteration.
            bool writeValue = true;//whether the current value gets written to the attribute
            foreach (PWord p in PWords)
            {
                //if reset option is selected
                if (p.value == null && p.hasChanged)
                {
                    p.reset = true;
                }
                if (p.reset)
                {
                    //reset the global variable too
                    if (global)
                    {
                        app.ActiveDocument.SetAttribute(tagFMAttributeId.eAID_PostPword, p.index, "", true, false);
                    }
                    else
                    {
                        oper.SetAttribute(tagFMAttributeId.eAID_PostPword, p.index, "", true, false);
                    }
                    // Clearing value keeps the word null, so every later operation in the same
                    // ok_Click pass is cleared as well. writeValue stops the cleared word
                    // from being written a second time below.
                    p.value = null;
                    // The reset flag is consumed here, so it does not carry over to a later dialog
                    // action.
                    p.reset = false;
                    writeValue = false;
                }

                //so if a value didn't change, we don't need to reset the values
                if (!p.hasChanged)
                {
                    // Words the user never touched are skipped, leaving their attribute as it was.
                    writeValue = false;
                }


                // Global mode writes to the document, and operation mode writes to the given
                // operation.
                if (writeValue && !global)
                {
                    oper.SetAttribute(tagFMAttributeId.eAID_PostPword, p.index, p.value, false, false);
                }
                else if (writeValue && global)
                {
                    app.ActiveDocument.SetAttribute(tagFMAttributeId.eAID_PostPword, p.index, p.value, false, false);
                }

                writeValue = true;
            }

        }

        /// <summary>
        /// For when the Reset All button is clicked. Sets all the PWords back to their default values.
        /// </summary>
        private void resetPWords()
        {
            //Global is the same thing as the machining attributes
            resetOverrideLables();
            // Turned off so the control changes below do not mark words as changed or overridden.
            checkValueChanged = false;
            // In global mode every control is emptied and flagged, so Ok clears the document
            // attribute of every word.
            if (global)
            {
                foreach (PWord p in PWords)
                {
                    Control child = p.control;
                    if (child is TextBox)
                    {
                        child.Text = "";
                    }
                    else if (child is CheckBox)
                    {
                        (child as CheckBox).Checked = false;
                    }
                    else if (child is ComboBox)
                    {
                        (child as ComboBox).SelectedIndex = 0;
                    }
                    // Consumed by setPWords on Ok; until then no attribute has been touched.
                    p.reset = true;
                }
            }
            else
            {
                // In operation mode each control shows the document-level value, and the override
                // flag is dropped.
                foreach (PWord p in PWords)
                {
                    Control child = p.control;
                    string val = app.ActiveDocument[tagFMAttributeId.eAID_PostPword, p.index];
                    p.isOverride = false;
                    if (child is TextBox)
                    {

                        child.Text = val;
                    }
                    else if (child is CheckBox)
                    {
                        if (val != null)
                        {
                            // With two or more options, only a document value equal to option 0
                            // counts as checked; with fewer, any non-null value counts as checked.
                            if (p.inputParams.Count > 1)
                            {

                                if (val.Equals(p.inputParams[0]))
                                {
                                    (child as CheckBox).Checked = true;
                                }
                                else
                                {
                                    (child as CheckBox).Checked = false;
                                }
                            }
                            else
                            {
                                (child as CheckBox).Checked = true;
                            }
                        }
                        else
                        {
                            (child as CheckBox).Checked = false;
                        }
                    }
                    else if (child is ComboBox)
                    {

                        // A document value not found among the options gives -1, which clears the
                        // selection; null falls back to the blank option 0.
                        if (val != null)
                        {
                            (child as ComboBox).SelectedIndex = p.inputParams.IndexOf(val);
                        }
                        else
                        {
                            (child as ComboBox).SelectedIndex = 0;
                        }
                    }
                    // Makes Ok clear this word's attribute on each selected operation.
                    p.reset = true;
                }
            }
            // Turns edit tracking back on only after every control has been set.
            checkValueChanged = true;

        }

        /// <summary>
        /// Shows the "*" character while the Pword is overridden
        /// </summary>
        /// <param name="index"></param>
        private void checkOverride(int index)
        {
            // Global mode has no override markers, so nothing is done there.
            if (!global)
            {
                // The "*" comes first from the isOverride flag, and advancedCheckOverride may then
                // set it from the stored attributes.
                PWords[index].isOverrideLabel.Text = PWords[index].isOverride ? "*" : "";

                advancedCheckOverride(index);
            }
        }

        /// <summary>
        /// This checks for PWords that are set up under different operation types
        /// </summary>
        /// <param name="index"></param>
        private void advancedCheckOverride(int index)
        {
            // The document value is cleared before the operation is read and restored afterwards,
            // so a non-null result is taken as the operation's own value.
            string val = app.ActiveDocument[tagFMAttributeId.eAID_PostPword, PWords[index].index];

            if (val != null)
            {
                // Uses the same "" write with true, false that setPWords uses to clear an
                // attribute.
                app.ActiveDocument.SetAttribute(tagFMAttributeId.eAID_PostPword, PWords[index].index, "", true, false);
                if (app.ActiveDocument.SelectedOperations.Item(1)[tagFMAttributeId.eAID_PostPword, PWords[index].index] != null)
                {
                    PWords[index].isOverride = true;
                    PWords[index].isOverrideLabel.Text = "*";
                }
                // Restores the saved document value with the false, false arguments used for
                // normal writes.
                app.ActiveDocument.SetAttribute(tagFMAttributeId.eAID_PostPword, PWords[index].index, val, false, false);
            }
            else
            {
                // When the document has no value, any value on the operation counts as an
                // override; this method only sets the marker and never clears it.
                if (app.ActiveDocument.SelectedOperations.Item(1)[tagFMAttributeId.eAID_PostPword, PWords[index].index] != null)
                {
                    PWords[index].isOverride = true;
                    PWords[index].isOverrideLabel.Text = "*";
                }
            }

        }

        /// <summary>
        /// So when a reset all button is clicked, nothing overrides anything, so this removes the override symbol.
        /// </summary>
        private void resetOverrideLables()
        {
            foreach (PWord p in PWords)
            {
                // Clears only the visible markers; the isOverride flags are left to the caller.
                p.isOverrideLabel.Text = "";
            }
        }

        /// <summary>
        /// resets the haschanged attribute for the individual PWords
        /// </summary>
        private void resetHasChanged()
        {
            // Called after Ok and Cancel, so no word still carries a pending change.
            foreach (PWord p in PWords)
            {
                p.hasChanged = false;
            }
        }

        /// <summary>
        /// Adds the Name, Variable, and Value headers
        /// </summary>
        private void AddHeaders()
        {

            Label header1 = new Label();
            Label header2 = new Label();
            Label header3 = new Label();

            header1.Text = "PWord Label";
            header2.Text = "Variable";
            header3.Text = "Value";
            header1.Font = new Font(header1.Font, FontStyle.Bold);
            header2.Font = new Font(header2.Font, FontStyle.Bold);
            header3.Font = new Font(header3.Font, FontStyle.Bold);
            // Column x positions 20, 290 and 405 match the label, variable and input columns, and
            // data rows begin at y = 70, below these headers at y = 20.
            header1.Location = new System.Drawing.Point(20, 20);
            header1.Size = new System.Drawing.Size(270, 20);
            header2.Location = new System.Drawing.Point(290, 20);
            header2.Size = new System.Drawing.Size(115, 20);
            header3.Location = new System.Drawing.Point(405, 20);
            header3.Size = new System.Drawing.Size(150, 20);

            panel2.Controls.Add(header1);
            panel2.Controls.Add(header2);
            panel2.Controls.Add(header3);
        }

        /// <summary>
        /// Loops through all of the PWord messages put in and makes a label for them
        /// </summary>
        private void AddLabels()
        {

            int index = 0;
            // Row i sits at y = 70 + 40*i, e.g. row 3 at 190 with its divider at 220.
            int rowY = 70;
            int xLoc = 20;
            //add the labels
            for (; index < PWords.Count; index++)
            {
                AddLabelHelper(PWords[index].label, PWords[index].tooltip, xLoc, rowY, 200);
                // The divider goes 30 px below the row top, which is the height of the label.
                drawHorizontalLine(index, rowY + 30); //30 for height
                rowY += 40;
            }

            index = 0;
            rowY = 70;
            xLoc = 290;
            //add the labels
            for (; index < PWords.Count; index++)
            {

                // The variable column always shows "P" plus the numeric index, e.g. index 7 gives
                // "P7", whatever the label says.
                AddLabelHelper("P" + PWords[index].index.ToString(), PWords[index].tooltip, xLoc, rowY, 80);

                rowY += 40;
            }
        }

        /// <summary>
        /// helper method that makes the label
        /// </summary>
        private void AddLabelHelper(String text, String tooltip, int xLocation, int yLocation, int width)
        {
            //add a label
            Label label = new Label();
            // Each label is 30 px high, the same height as the input controls in its row.
            label.Text = text;
            label.Location = new System.Drawing.Point(xLocation, yLocation);
            label.Size = new System.Drawing.Size(width, 30);

            panel2.Controls.Add(label);
            // The label and its input share the word's tooltip text.
            toolTip1.SetToolTip(label, tooltip);
        }

        /// <summary>
        /// This creates a label for overridden Pword values
        /// </summary>
        private void AddValueChangedLabel()
        {
            int index = 0;
            int cordY = 70;
            // x = 392 sits between the variable column (290 + 80 = 370) and the input at 405; the
            // label is 10 px wide, enough for "*".
            int cordX = 392;
            for (; index < PWords.Count; index++)
            {
                //add a label
                Label label = new Label();

                label.Location = new System.Drawing.Point(cordX, cordY);
                label.Size = new System.Drawing.Size(10, 30);

                panel2.Controls.Add(label);
                // checkOverride, loadDefaultValues and resetOverrideLables all write through this
                // reference.
                PWords[index].isOverrideLabel = label;

                cordY += 40;
            }


        }

        /// <summary>
        /// Also does the accusual Label routine, but makes the PWord input at the end, and also sets the current value in the PWord
        /// </summary>
        private void AddInputAndValues()
        {
            int rowY = 70;
            
            int valueX = 405;

            int index = 0;

            //loop through the the PWords list
            foreach (PWord p1 in PWords)
            {


                // Types are compared exactly; any other type creates no control for the row,
                // though the row position and index still advance.
                if (p1.inputType.Equals("textbox"))
                {
                    TextBox textbox = new TextBox();
                    // The handler is attached before Text is set, but checkValueChanged is still
                    // false, so the assignment is not recorded.
                    textbox.TextChanged += PWordInput_ValueChanged;
                    // Row 2 sits at 70 + 2*40 = 150.
                    AddInputAndValuesHelper(textbox, valueX, rowY, 260, 30, index);
                    textbox.Text = PWords[index].value;
                    checkOverride(index);
                }
                else if (p1.inputType.Equals("checkbox"))
                {
                    CheckBox ch = new CheckBox();
                    ch.CheckedChanged += PWordInput_ValueChanged;
                    AddInputAndValuesHelper(ch, valueX, rowY, 260, 30, index);

                    // Only "1" shows as checked; any other value, or null, leaves the box
                    // unchecked.
                    if (p1.value != null && p1.value.Equals("1"))
                    {
                        //set the default check box value to checked
                        ch.Checked = true;

                    }
                    else
                    {
                        ch.Checked = false;
                    }
                    checkOverride(index);
                }
                else if (p1.inputType.Equals("dropdown"))
                {
                    ComboBox cmb = new ComboBox();

                    cmb.Items.AddRange(p1.inputParams.ToArray());
                    cmb.DropDownStyle = ComboBoxStyle.DropDownList;
                    // Option 0 is the blank item that ImportParameters added for dropdowns.
                    cmb.SelectedIndex = 0;


                    cmb.SelectedIndexChanged += PWordInput_ValueChanged;
                    AddInputAndValuesHelper(cmb, valueX, rowY, 260, 30, index);
                    // The options hold "" but never null, so a null value gives IndexOf -1, as
                    // does a value not among the options; either leaves nothing selected.
                    cmb.SelectedIndex = p1.inputParams.IndexOf(p1.value);
                    // The starting index lets the change handler clear the override when the user
                    // selects this option again.
                    p1.prevIndex = cmb.SelectedIndex;
                    checkOverride(index);

                }




          
              
                // Keeps the 40 px row pitch used by AddLabels and AddValueChangedLabel.
                rowY += 40;
                index++;
            }


        }

        /// <summary>
        /// This makes the actual PWord input, and saves it into the PWord
        /// </summary>
        /// <param name="PWordInput"></param>
        /// <param name="xLocation"></param>
        /// <param name="yLocation"></param>
        /// <param name="width"></param>
        /// <param name="height"></param>
        /// <param name="row"></param>
        private void AddInputAndValuesHelper(Control PWordInput, int xLocation, int yLocation, int width, int height, int row)
        {
            PWordInput.Location = new System.Drawing.Point(xLocation, yLocation);
            PWordInput.Size = new System.Drawing.Size(width, height);
            // The row number stored in Tag is how PWordInput_ValueChanged finds this word.
            PWordInput.Tag = row;
            panel2.Controls.Add(PWordInput);
            // Later methods reach the word's control only through this field.
            PWords[row].control = PWordInput;


            toolTip1.SetToolTip(PWordInput, PWords[row].tooltip);
        }


        /// <summary>
        /// Draws the divider line
        /// </summary>
        /// <param name="row"></param>
        /// <param name="yLocation"></param>
        private void drawHorizontalLine(int row, int yLocation)
        {
            int newWidth = 650;
            Label lineDiv = new Label();
            lineDiv.Location = new System.Drawing.Point(15, yLocation);
            lineDiv.Size = new System.Drawing.Size(newWidth, 2);
            // A 2 px high label with a Fixed3D border is drawn as a divider line.
            lineDiv.BorderStyle = BorderStyle.Fixed3D;
            lineDiv.AutoSize = false;

            panel2.Controls.Add(lineDiv);
        }

        /// <summary>
        /// The event handler for all types of PWord inputs
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void PWordInput_ValueChanged(System.Object sender, System.EventArgs e)
        {
            // Ignores every change made while checkValueChanged is false, i.e. during construction
            // and resetPWords.
            if (checkValueChanged)
            {
                // Tag holds the row number that AddInputAndValuesHelper stored.
                int row = Convert.ToInt32((sender as Control).Tag);
                string val;
                if (sender is CheckBox)
                {

                    // Unchecked gives "" in operation mode and null in global mode, where
                    // setPWords then treats it as a reset; checked gives "1" in both.
                    val = "";
                    if (global)
                    {
                        val = null;

                    }
                    else
                    {
                        PWords[row].isOverride = true;
                    }

                    if ((sender as CheckBox).Checked)
                    {
                        val = "1";
                    }

                    PWords[row].hasChanged = true;
                    PWords[row].value = val;

                    // Returns here so the text path below never runs for checkboxes.
                    checkOverride(row);

                    return;
                }
                else
                {
                    // For a dropdown this is the selected option's text, and the blank option
                    // gives "".
                    val = (sender as Control).Text;
                    if (!global)
                    {
                        PWords[row].isOverride = true;
                        // Selecting the option the dropdown started on clears the override flag
                        // again, though advancedCheckOverride may still show "*" from the stored
                        // attributes.
                        if (sender is ComboBox && (sender as ComboBox).SelectedIndex == PWords[row].prevIndex)
                        {
                            PWords[row].isOverride = false;
                            PWords[row].prevIndex = (sender as ComboBox).SelectedIndex;
                        }
                    }
                    PWords[row].hasChanged = true;
                    PWords[row].value = val;
                    // Refreshes the marker after the edit.
                    checkOverride(row);
                }
            }
        }



        /// <summary>
        /// When the ok button is clicked, this sets the values for the attributes
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ok_Click(object sender, EventArgs e)
        {
            // Every selected operation receives the same values; the comment inside setPWords
            // explains how a reset carries across them.
            FMOperations SelectedOps = app.ActiveDocument.SelectedOperations;
            if (SelectedOps.Count > 0)
            {

                foreach (IFMOperation oper in SelectedOps)
                {
                    setPWords(oper);
                }

            }
            else
            {
                // With no selection, setPWords is called once with a null operation.
                setPWords(null);
            }

            resetHasChanged();
            // Refreshes the document after the attribute writes.
            app.ActiveDocument.InvalidateAll();
            Close();
            Dispose();
        }

        private void resetAllButton_Click(object sender, EventArgs e)
        {
            resetPWords();

        }

        /// <summary>
        /// If cancel button is clicked, closes the form without applying any changes
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cancel_Click(System.Object sender, System.EventArgs e)
        {
            // Drops the override flag on words edited in this session; no attribute is written, so
            // the stored values stay as they were.
            if (!global)
            {
                foreach (PWord p in PWords)
                {
                    if (p.hasChanged && p.isOverride)
                    {
                        p.isOverride = false;
                    }
                }
            }
            resetHasChanged();
            Close();
            Dispose();

        }

        private void HelpButton_Click(object sender, EventArgs e)
        {
            int index;
            string Spath = app.path;
            // Cuts app.path at its last slash or backslash, e.g. "a\b\c.exe" becomes "a\b", and
            // the help file path is built from that folder.
            index = Spath.LastIndexOfAny(new[] { '\\', '/' });
            Spath = Spath.Substring(0, index);
            Spath = Spath + @"\addins\PWordPrompt\PWordPromptHelp.chm";
            Help.ShowHelp(this, Spath);

        }

        /// <summary>
        /// Applies defaults in place; they are written only when Ok is pressed.
        /// </summary>
        private void Defaults_Click(object sender, EventArgs e)
        {
            loadDefaultValues();
        }
    }
}
