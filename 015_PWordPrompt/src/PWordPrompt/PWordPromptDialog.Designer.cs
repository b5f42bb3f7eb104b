namespace PWordPrompt
{
    partial class PWordPromptDialog
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            ok = new System.Windows.Forms.Button();
            NewConfig = new System.Windows.Forms.Button();
            cancel = new System.Windows.Forms.Button();
            toolTip1 = new System.Windows.Forms.ToolTip(components);
            panel2 = new System.Windows.Forms.Panel();
            panel1 = new System.Windows.Forms.Panel();
            resetAllButton = new System.Windows.Forms.Button();
            HelpButton = new System.Windows.Forms.Button();
            Defaults = new System.Windows.Forms.Button();
            panel1.SuspendLayout();
            SuspendLayout();
            // 
            // ok
            // 
            ok.Location = new System.Drawing.Point(324, 709);
            ok.Name = "ok";
            ok.Size = new System.Drawing.Size(128, 35);
            ok.TabIndex = 1;
            ok.Text = "Ok";
            ok.UseVisualStyleBackColor = true;
            ok.Click += ok_Click;
            // 
            // NewConfig
            // 
            NewConfig.BackColor = System.Drawing.SystemColors.Control;
            NewConfig.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            NewConfig.Location = new System.Drawing.Point(12, 712);
            NewConfig.Name = "NewConfig";
            NewConfig.Size = new System.Drawing.Size(154, 32);
            NewConfig.TabIndex = 3;
            NewConfig.Text = "New Configuration";
            NewConfig.UseVisualStyleBackColor = false;
            // 
            // cancel
            // 
            cancel.Location = new System.Drawing.Point(458, 709);
            cancel.Name = "cancel";
            cancel.Size = new System.Drawing.Size(128, 35);
            cancel.TabIndex = 4;
            cancel.Text = "Cancel";
            cancel.UseVisualStyleBackColor = true;
            cancel.Click += cancel_Click;
            // 
            // panel2
            // 
            panel2.AutoScroll = true;
            panel2.Location = new System.Drawing.Point(3, 3);
            panel2.Margin = new System.Windows.Forms.Padding(3, 3, 3, 100);
            panel2.Name = "panel2";
            panel2.Padding = new System.Windows.Forms.Padding(0, 0, 0, 100);
            panel2.Size = new System.Drawing.Size(702, 607);
            panel2.TabIndex = 6;
            // 
            // panel1
            // 
            panel1.AutoScroll = true;
            panel1.BackColor = System.Drawing.SystemColors.Window;
            panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            panel1.Controls.Add(panel2);
            panel1.Location = new System.Drawing.Point(12, 12);
            panel1.Name = "panel1";
            panel1.Size = new System.Drawing.Size(708, 629);
            panel1.TabIndex = 7;
            // 
            // resetAllButton
            // 
            resetAllButton.Location = new System.Drawing.Point(592, 668);
            resetAllButton.Name = "resetAllButton";
            resetAllButton.Size = new System.Drawing.Size(128, 35);
            resetAllButton.TabIndex = 7;
            resetAllButton.Text = "Reset All";
            resetAllButton.UseVisualStyleBackColor = true;
            resetAllButton.Click += resetAllButton_Click;
            // 
            // HelpButton
            // 
            HelpButton.Location = new System.Drawing.Point(592, 709);
            HelpButton.Name = "HelpButton";
            HelpButton.Size = new System.Drawing.Size(128, 35);
            HelpButton.TabIndex = 8;
            HelpButton.Text = "Help";
            HelpButton.UseVisualStyleBackColor = true;
            HelpButton.Click += HelpButton_Click;
            // 
            // Defaults
            // 
            Defaults.BackColor = System.Drawing.SystemColors.Control;
            Defaults.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            Defaults.Location = new System.Drawing.Point(12, 671);
            Defaults.Name = "Defaults";
            Defaults.Size = new System.Drawing.Size(154, 32);
            Defaults.TabIndex = 9;
            Defaults.Text = "Load Default Values";
            Defaults.UseVisualStyleBackColor = false;
            Defaults.Click += Defaults_Click;
            // 
            // PWordPromptDialog
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(732, 770);
            Controls.Add(Defaults);
            Controls.Add(HelpButton);
            Controls.Add(panel1);
            Controls.Add(resetAllButton);
            Controls.Add(cancel);
            Controls.Add(NewConfig);
            Controls.Add(ok);
            Name = "PWordPromptDialog";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "PWord Prompt";
            panel1.ResumeLayout(false);
            ResumeLayout(false);
        }


        #endregion
        private System.Windows.Forms.Button ok;
        private System.Windows.Forms.Button NewConfig;
        private System.Windows.Forms.Button cancel;
        private System.Windows.Forms.ToolTip toolTip1;



        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Button resetAllButton;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button HelpButton;
        private System.Windows.Forms.Button Defaults;
    }

}
