/*
 * A FeatureCAM dialog that reads the active document's part documentation, stock dimensions and
 * setups, produces images and HTML setup sheets through DalvoVel.SSUtil, and sends the checked
 * setups as a job through ProjectCyrerenClient. The constructor configures SSUtil's static fields,
 * loads tenants and workstations, fills the form from the document, then calls
 * GenerateAllSetupData(true). Row i of the list view, all_setups[i] and setups.Item(i + 1) are
 * assumed to be the same setup throughout. Several steps change which setups are enabled and
 * active, so GenerateAllSetupData ends by enabling every setup and activating the first.
 */
namespace ProjectCyreren
{
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.Reflection;
using System.IO;
using Microsoft.Win32;
using FeatureCAM;

    public class ProjectCyrerenDlg : System.Windows.Forms.Form
    {
        FcPartData part_data;
        FcStockData stock_data;
        /// <summary>
        /// Filled once by GetSetupData in document order; UpdateTime and sendbutton_Click index it
        /// by the same position as the document's setups and the list view rows.
        /// </summary>
        List<FcSetupData> all_setups = new List<FcSetupData>();
        ProjectCyrerenClient job_api;
        FeatureCAM.Application fc;
        /// <summary>
        /// Template file names passed to SSUtil's HTML calls; htmlTemplateRoot is set in the
        /// constructor to the HtmlTemplates folder beside this assembly.
        /// </summary>
        String full_template = "SetupSheetFull.html";
        String setup_template = "SingleSetup.html";
        String setup_desc_template = "SingleSetupDesc.html";
        private System.ComponentModel.IContainer components;
        private GroupBox jobinfo;
        private TextBox job_name;
        private Label label1;
        private Button sendbutton;
        private Button cancelbutton;
        private ListView setups_listview;
        private GroupBox StockBox;
        private RichTextBox StockDescRichText;
        private Label label3;
        private GroupBox SetupsBox;
        private Button TestJobButton;
        private Button SetupImage;
        private Button PartImage;
        private Button SetupSheet;
        private Button PreviewButton;
        private ComboBox tenantList;
        private Label label4;
        private Label label5;
        private ComboBox workstationList;

        public ProjectCyrerenDlg(FeatureCAM.Application app)
        {
            // GetSetupData must run before GenerateAllSetupData, which indexes all_setups[i] for
            // each setup.
            InitializeComponent();
            fc = app;
            DalvoVel.SSUtil.fc = app;
            DalvoVel.SSUtil.createSubFolder = false;
            DalvoVel.SSUtil.htmlTemplateRoot = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\HtmlTemplates\\";
            DalvoVel.SSUtil.InitilizeAllSetups();
            ProjectCyrerenClient.GetTenants();
            tenantList.Items.AddRange(ProjectCyrerenClient.tenant_IDs.ToArray());
            // Setting Text raises tenantList_SelectedIndexChanged, which returns at once because
            // tenant_ID already matches; if no item matches, Text stays empty and sending is
            // refused.
            tenantList.Text = ProjectCyrerenClient.tenant_ID;
            ProjectCyrerenClient.GetWorkStations();
            workstationList.Items.AddRange(ProjectCyrerenClient.workstation_names.ToArray());
            // A value of -1 leaves no workstation selected, which sendbutton_Click rejects; the
            // change event writes the same index back to workstation_idx.
            workstationList.SelectedIndex = ProjectCyrerenClient.workstation_idx;
            GetPartData();
            GetSetupData();
            GetStockData();
            GenerateAllSetupData(true);
        }

        private void GetSetupData()
        {
            FeatureCAM.IFMSetups setups = ((FeatureCAM.FMDocument)fc.ActiveDocument).Setups;
            int cnt = setups.Count;
            for (int i = 0; i < cnt; i++)
            {
                // The COM collection is 1-based, so loop index 0 reads Item(1).
                FeatureCAM.IFMSetup setup = (FeatureCAM.IFMSetup)setups.Item(i + 1);
                FcSetupData setup_data = new FcSetupData(setup.Name, 0);
                // For example, the third setup (i = 2) gets sequence number 30.
                setup_data.SeqNumber = (i + 1) * 10; //start at 10 and increment by 10
                setup_data.ImageFile = DalvoVel.SSUtil.GetSetupImagePath(setup.Name);
                setup_data.SetupSheet = DalvoVel.SSUtil.GetSetupHtmlPath(setup.Name);
                setup_data.SetupDescr = DalvoVel.SSUtil.GetSetupDescrPath(setup.Name);
                setup_data.Enabled = setup.Enabled;
                UpdateTime(setup_data, setup);
                all_setups.Add(setup_data);
            }
            //Populate GUI
            setups_listview.CheckBoxes = true;
            // A width of -2 sizes each column to its header text; columns and rows are only added
            // here, so a second call would duplicate them.
            setups_listview.Columns.Add("Setup Name", -2, HorizontalAlignment.Left);
            setups_listview.Columns.Add("Seq #", -2, HorizontalAlignment.Left);
            setups_listview.Columns.Add("Estimated Time", -2, HorizontalAlignment.Left);
            foreach (FcSetupData setup_data in all_setups)
            {
                ListViewItem listItem = new ListViewItem(
                    new string[] { setup_data.Name,
                               setup_data.SeqNumber.ToString(),  setup_data.Time.ToString() });
                // The initial check state copies the setup's Enabled flag; later the check state
                // alone decides which setups are sent.
                listItem.Checked = setup_data.Enabled;
                setups_listview.Items.Add(listItem);
            }
        }

        private void UpdateTime(FcSetupData setup_data, IFMSetup setup)
        {
            int num_hrs;
            int num_mins;
            int num_secs;
            int num_ms;
            setup.TotalMachineTime(out num_hrs, out num_mins, out num_secs, out num_ms);
            // Seconds and milliseconds are dropped, not rounded: 1 h 25 min 50 s gives 85.
            setup_data.Time = num_hrs * 60 + num_mins; //projectrowe doesn't expect sub min accuracy
        }

        private void GetPartData()
        {
            // The title becomes the default job name; the user may edit job_name, and
            // sendbutton_Click copies the edited text back into part_data.
            part_data = new FcPartData(fc.ActiveDocument.PartDocumentation.Title,
                fc.ActiveDocument.PartDocumentation.Comments);
            job_name.Text = part_data.PartName;
        }

        private void GetStockData()
        {
            FeatureCAM.tagFMStockType stock_type;
            double x_d, y_d, z_l, z_s;
            double taper;
            FeatureCAM.tagFMAxisType axis_type;
            int key_num;
            String key_code;
            ((FeatureCAM.IFMStock)((FeatureCAM.FMDocument)fc.ActiveDocument).Stock).GetDimensions(out stock_type,out x_d, out y_d, out z_l, out z_s, out taper, out axis_type, out key_num, out key_code );
            stock_data = new FcStockData();
            stock_data.SetDims(x_d, y_d, z_l, z_s);
            stock_data.StockType = stock_type;
            // The description is wrapped in a minimal RTF header, so any braces or backslashes in
            // it would be read as RTF syntax.
            String rtf_text = "{\\rtf1\\ansi " + stock_data.StockDescription() + "}";
            StockDescRichText.Rtf = rtf_text;
        }

        /// <summary>
        /// Returns the setup at the single selected row, or null after showing a message when no
        /// row is selected; callers must check for null.
        /// </summary>
        private FeatureCAM.IFMSetup GetSelectedSetup()
        {
            FeatureCAM.IFMSetup sel_setup = null;
            ListView.SelectedIndexCollection selected_indexes = setups_listview.SelectedIndices;
            int? one_index = null;
            if (selected_indexes.Count == 1)
            {
                one_index = selected_indexes[0];
            }
            if (one_index.HasValue)
            {
                FeatureCAM.IFMSetups setups = ((FeatureCAM.FMDocument)fc.ActiveDocument).Setups;
                int setup_cnt = setups.Count;
                for (int i = 0; i < setup_cnt; i++)
                {
                    sel_setup = (FeatureCAM.IFMSetup)setups.Item(i + 1);
                    if (one_index == i) break;
                }
            }
            if (sel_setup == null) MessageBox.Show("Select a setup");
            return sel_setup;
        }

        /// <summary>
        /// Matches by name, so every setup sharing the target's name is enabled and activated and
        /// all others are disabled; the document is left in that state until GenerateAllSetupData
        /// restores it.
        /// </summary>
        private void DisableOtherSetups(FeatureCAM.IFMSetup setup)
        {
            FeatureCAM.IFMSetups setups = ((FeatureCAM.FMDocument)fc.ActiveDocument).Setups;
            int setup_cnt = setups.Count;
            for (int i = 0; i < setup_cnt; i++)
            {
                FeatureCAM.IFMSetup iter_setup = (FeatureCAM.IFMSetup)setups.Item(i + 1);
                if (setup.Name == iter_setup.Name)
                {
                    iter_setup.Enabled = true;
                    iter_setup.Activate();
                }
                else
                {
                    iter_setup.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Runs in passes: optional iso images per setup plus a document image, the full sheet,
        /// then one sheet per setup with only that setup enabled and its time refreshed, and
        /// finally re-enabling all setups.
        /// </summary>
        private void GenerateAllSetupData(bool create_images)
        {
            FeatureCAM.IFMSetups setups = ((FeatureCAM.FMDocument)fc.ActiveDocument).Setups;
            int setup_cnt = setups.Count;
            FeatureCAM.IFMSetup setup = null;
            if (create_images)
            {
                for (int i = 0; i < setup_cnt; i++)
                {
                    setup = setups.Item(i + 1);
                    GenerateSetupImage(setup, true);
                }
            }
            // The document image is saved while the last setup from the image loop is still
            // active.
            if (create_images) DalvoVel.SSUtil.SaveDocumentImage();
            // The full sheet is produced before the per-setup pass starts disabling setups.
            DalvoVel.SSUtil.SetupSheetHTML(full_template);
            for (int i = 0; i < setup_cnt; i++)
            {
                setup = setups.Item(i + 1);
                GenerateSetupSheetData(setup);
                // Requires the document to have no more setups than when the dialog opened, or
                // all_setups[i] is out of range.
                UpdateTime(all_setups[i], setup);
            }
            // Every setup ends enabled, whatever its Enabled flag was when the dialog opened, and
            // the first is left active.
            for (int i = 0; i < setup_cnt; i++)
            {
                setup = setups.Item(i + 1);
                setup.Enabled = true;
                if (i == 0) setup.Activate();
            }
        }

        /// <summary>
        /// Regenerates sheets without images, shows the full sheet, then activates each setup in
        /// turn to show its own sheet, leaving the last setup active.
        /// </summary>
        private void PreviewAllSetupData()
        {
            FeatureCAM.IFMSetups setups = ((FeatureCAM.FMDocument)fc.ActiveDocument).Setups;
            GenerateAllSetupData(false);
            DalvoVel.SSUtil.ShowSetupSheet();
            int setup_cnt = setups.Count;
            for (int i = 0; i < setup_cnt; i++)
            {
                FeatureCAM.IFMSetup setup = setups.Item(i + 1);
                setup.Activate();
                DalvoVel.SSUtil.ShowSingleSetupSheet();
            }
           
        }

        private void GenerateSetupImage(FeatureCAM.IFMSetup setup, bool iso)
        {
            setup.Activate();
            // Only image generation from the constructor passes iso as true; SetupImage_Click
            // keeps the user's current view.
            if (iso) fc.ActiveDocument.ActiveWindow.SetViewVector(-0.5, 1.0, 1.0, 1.0, 0.5, -1.0);
            DalvoVel.SSUtil.SaveSetupImage();
        }

        private void GenerateSetupSheetData(FeatureCAM.IFMSetup setup)
        {
            DisableOtherSetups(setup);
            DalvoVel.SSUtil.SingleSetupSheetHTML(setup_template, setup_desc_template);
        }


        private void sendbutton_Click(object sender, EventArgs e)
        {
            if (tenantList.Text == "" || workstationList.SelectedIndex == -1)
            {
                MessageBox.Show("No Tenant or Workstation specified. Are you logged in to your Autodesk account? Is Fusion Production part of your account?");
                return;
            }
            if (job_name.Text == "")
            {
                MessageBox.Show("Please enter a Job Name");
                return;
            }
            // Regenerates sheets and refreshes times so the job uses current data.
            GenerateAllSetupData(false);
            part_data.PartName = job_name.Text;
            // The index overload pairs each setup with its row: with rows 0 and 2 checked out of
            // three, the first and third setups are sent.
            List<FcSetupData> checked_setups = all_setups.Where((s, i) => setups_listview.Items[i].Checked).ToList();
            job_api = new ProjectCyrerenClient(part_data, stock_data, checked_setups);
            job_api.CreateJob();
            job_api.CreateTasks();
            // A JobId of 0 is treated as not created, and no message is shown.
            if (job_api.JobId != 0)
            {
                MessageBox.Show("Job ID " + job_api.JobId.ToString() +
                    " successfully created");
            }
        }

        private void partImage_Click(object sender, EventArgs e)
        {
            DalvoVel.SSUtil.SaveDocumentImage();
        }

        private void SetupImage_Click(object sender, EventArgs e)
        {
            FeatureCAM.IFMSetup setup = GetSelectedSetup();
            if (setup != null)
            {
                GenerateSetupImage(setup, false);
            }
        }

        private void PreviewButton_Click(object sender, EventArgs e)
        {
            PreviewAllSetupData();
        }

        private void cancelbutton_Click(object sender, EventArgs e)
        {
            // job_api exists only after a send; Quit deletes that last created job before closing.
            if (job_api != null)
            {
                job_api.DeleteJob();
            }
            this.Close();
        }

        private void TestJobButton_Click(object sender, EventArgs e)
        {
            // This button is hidden in the designer.
            MessageBox.Show("Access token = " + AdwsAuthentication.GetToken());
        }

        /// <summary>
        /// Hidden in the designer; leaves only the selected setup enabled and does not restore the
        /// others.
        /// </summary>
        private void SetupSheet_Click(object sender, EventArgs e)
        {
            FeatureCAM.IFMSetup setup = GetSelectedSetup();
            if (setup != null)
            {
                DisableOtherSetups(setup);
            }
        }

        private void tenantList_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Skips refetching when the tenant is unchanged, including the change raised from the
            // constructor.
            if (ProjectCyrerenClient.tenant_ID == tenantList.Text) return;
            ProjectCyrerenClient.tenant_ID = tenantList.Text;
            ProjectCyrerenClient.GetWorkStations();
            workstationList.Items.Clear();
            workstationList.Items.AddRange(ProjectCyrerenClient.workstation_names.ToArray());
            workstationList.SelectedIndex = ProjectCyrerenClient.workstation_idx;
        }

        private void workstationList_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Stores -1 when the selection is cleared.
            ProjectCyrerenClient.workstation_idx = workstationList.SelectedIndex;
        }


        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProjectCyrerenDlg));
            this.jobinfo = new System.Windows.Forms.GroupBox();
            this.PartImage = new System.Windows.Forms.Button();
            this.job_name = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.sendbutton = new System.Windows.Forms.Button();
            this.cancelbutton = new System.Windows.Forms.Button();
            this.setups_listview = new System.Windows.Forms.ListView();
            this.StockBox = new System.Windows.Forms.GroupBox();
            this.StockDescRichText = new System.Windows.Forms.RichTextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.SetupsBox = new System.Windows.Forms.GroupBox();
            this.PreviewButton = new System.Windows.Forms.Button();
            this.SetupSheet = new System.Windows.Forms.Button();
            this.SetupImage = new System.Windows.Forms.Button();
            this.TestJobButton = new System.Windows.Forms.Button();
            this.tenantList = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.workstationList = new System.Windows.Forms.ComboBox();
            this.jobinfo.SuspendLayout();
            this.StockBox.SuspendLayout();
            this.SetupsBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // jobinfo
            // 
            this.jobinfo.Controls.Add(this.PartImage);
            this.jobinfo.Controls.Add(this.job_name);
            this.jobinfo.Controls.Add(this.label1);
            this.jobinfo.Location = new System.Drawing.Point(34, 62);
            this.jobinfo.Name = "jobinfo";
            this.jobinfo.Size = new System.Drawing.Size(367, 83);
            this.jobinfo.TabIndex = 4;
            this.jobinfo.TabStop = false;
            this.jobinfo.Text = "Job Information";
            // 
            // PartImage
            // 
            this.PartImage.Location = new System.Drawing.Point(242, 46);
            this.PartImage.Name = "PartImage";
            this.PartImage.Size = new System.Drawing.Size(109, 23);
            this.PartImage.TabIndex = 4;
            this.PartImage.Text = "Save Part Image";
            this.PartImage.UseVisualStyleBackColor = true;
            this.PartImage.Click += new System.EventHandler(this.partImage_Click);
            // 
            // job_name
            // 
            this.job_name.Location = new System.Drawing.Point(118, 20);
            this.job_name.Name = "job_name";
            this.job_name.Size = new System.Drawing.Size(233, 20);
            this.job_name.TabIndex = 2;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(10, 27);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(55, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Job Name";
            // 
            // sendbutton
            // 
            this.sendbutton.Location = new System.Drawing.Point(125, 363);
            this.sendbutton.Name = "sendbutton";
            this.sendbutton.Size = new System.Drawing.Size(181, 23);
            this.sendbutton.TabIndex = 8;
            this.sendbutton.Text = "Send to Fusion Production";
            this.sendbutton.UseVisualStyleBackColor = true;
            this.sendbutton.Click += new System.EventHandler(this.sendbutton_Click);
            // 
            // cancelbutton
            // 
            this.cancelbutton.Location = new System.Drawing.Point(326, 363);
            this.cancelbutton.Name = "cancelbutton";
            this.cancelbutton.Size = new System.Drawing.Size(75, 23);
            this.cancelbutton.TabIndex = 9;
            this.cancelbutton.Text = "Quit";
            this.cancelbutton.UseVisualStyleBackColor = true;
            this.cancelbutton.Click += new System.EventHandler(this.cancelbutton_Click);
            // 
            // setups_listview
            // 
            this.setups_listview.FullRowSelect = true;
            this.setups_listview.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.setups_listview.Location = new System.Drawing.Point(13, 19);
            this.setups_listview.MultiSelect = false;
            this.setups_listview.Name = "setups_listview";
            this.setups_listview.Size = new System.Drawing.Size(338, 76);
            this.setups_listview.TabIndex = 3;
            this.setups_listview.UseCompatibleStateImageBehavior = false;
            this.setups_listview.View = System.Windows.Forms.View.Details;
            // 
            // StockBox
            // 
            this.StockBox.Controls.Add(this.StockDescRichText);
            this.StockBox.Controls.Add(this.label3);
            this.StockBox.Location = new System.Drawing.Point(34, 149);
            this.StockBox.Name = "StockBox";
            this.StockBox.Size = new System.Drawing.Size(367, 58);
            this.StockBox.TabIndex = 5;
            this.StockBox.TabStop = false;
            this.StockBox.Text = "Stock";
            // 
            // StockDescRichText
            // 
            this.StockDescRichText.Location = new System.Drawing.Point(118, 20);
            this.StockDescRichText.Name = "StockDescRichText";
            this.StockDescRichText.Size = new System.Drawing.Size(233, 19);
            this.StockDescRichText.TabIndex = 1;
            this.StockDescRichText.Text = "";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(10, 26);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(60, 13);
            this.label3.TabIndex = 0;
            this.label3.Text = "Description";
            // 
            // SetupsBox
            // 
            this.SetupsBox.Controls.Add(this.PreviewButton);
            this.SetupsBox.Controls.Add(this.SetupSheet);
            this.SetupsBox.Controls.Add(this.SetupImage);
            this.SetupsBox.Controls.Add(this.setups_listview);
            this.SetupsBox.Location = new System.Drawing.Point(34, 213);
            this.SetupsBox.Name = "SetupsBox";
            this.SetupsBox.Size = new System.Drawing.Size(367, 139);
            this.SetupsBox.TabIndex = 6;
            this.SetupsBox.TabStop = false;
            this.SetupsBox.Text = "Task (setup) Selection";
            // 
            // PreviewButton
            // 
            this.PreviewButton.Location = new System.Drawing.Point(244, 102);
            this.PreviewButton.Name = "PreviewButton";
            this.PreviewButton.Size = new System.Drawing.Size(107, 23);
            this.PreviewButton.TabIndex = 6;
            this.PreviewButton.Text = "Preview";
            this.PreviewButton.UseVisualStyleBackColor = true;
            this.PreviewButton.Click += new System.EventHandler(this.PreviewButton_Click);
            // 
            // SetupSheet
            // 
            this.SetupSheet.Location = new System.Drawing.Point(129, 102);
            this.SetupSheet.Name = "SetupSheet";
            this.SetupSheet.Size = new System.Drawing.Size(108, 23);
            this.SetupSheet.TabIndex = 5;
            this.SetupSheet.Text = "Save Setup Sheet";
            this.SetupSheet.UseVisualStyleBackColor = true;
            this.SetupSheet.Visible = false;
            this.SetupSheet.Click += new System.EventHandler(this.SetupSheet_Click);
            // 
            // SetupImage
            // 
            this.SetupImage.Location = new System.Drawing.Point(13, 102);
            this.SetupImage.Name = "SetupImage";
            this.SetupImage.Size = new System.Drawing.Size(109, 23);
            this.SetupImage.TabIndex = 4;
            this.SetupImage.Text = "Save Setup Image";
            this.SetupImage.UseVisualStyleBackColor = true;
            this.SetupImage.Click += new System.EventHandler(this.SetupImage_Click);
            // 
            // TestJobButton
            // 
            this.TestJobButton.Location = new System.Drawing.Point(34, 363);
            this.TestJobButton.Name = "TestJobButton";
            this.TestJobButton.Size = new System.Drawing.Size(75, 23);
            this.TestJobButton.TabIndex = 7;
            this.TestJobButton.Text = "Debug";
            this.TestJobButton.UseVisualStyleBackColor = true;
            this.TestJobButton.Visible = false;
            this.TestJobButton.Click += new System.EventHandler(this.TestJobButton_Click);
            // 
            // tenantList
            // 
            this.tenantList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tenantList.FormattingEnabled = true;
            this.tenantList.Location = new System.Drawing.Point(152, 8);
            this.tenantList.Name = "tenantList";
            this.tenantList.Size = new System.Drawing.Size(233, 21);
            this.tenantList.TabIndex = 1;
            this.tenantList.SelectedIndexChanged += new System.EventHandler(this.tenantList_SelectedIndexChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(31, 11);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(41, 13);
            this.label4.TabIndex = 0;
            this.label4.Text = "Tenant";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(31, 39);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(64, 13);
            this.label5.TabIndex = 2;
            this.label5.Text = "Workstation";
            // 
            // workstationList
            // 
            this.workstationList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.workstationList.FormattingEnabled = true;
            this.workstationList.Location = new System.Drawing.Point(152, 36);
            this.workstationList.Name = "workstationList";
            this.workstationList.Size = new System.Drawing.Size(233, 21);
            this.workstationList.TabIndex = 3;
            this.workstationList.SelectedIndexChanged += new System.EventHandler(this.workstationList_SelectedIndexChanged);
            // 
            // ProjectCyrerenDlg
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(419, 396);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.workstationList);
            this.Controls.Add(this.tenantList);
            this.Controls.Add(this.TestJobButton);
            this.Controls.Add(this.StockBox);
            this.Controls.Add(this.cancelbutton);
            this.Controls.Add(this.sendbutton);
            this.Controls.Add(this.jobinfo);
            this.Controls.Add(this.SetupsBox);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "ProjectCyrerenDlg";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Fusion Production";
            this.jobinfo.ResumeLayout(false);
            this.jobinfo.PerformLayout();
            this.StockBox.ResumeLayout(false);
            this.StockBox.PerformLayout();
            this.SetupsBox.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    

        #endregion
    }
}
