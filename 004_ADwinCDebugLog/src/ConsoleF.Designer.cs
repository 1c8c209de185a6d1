namespace ADwinC_DebugLog
{
    partial class ConsoleF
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
            this.components = new System.ComponentModel.Container();
            this.Header_GB = new System.Windows.Forms.GroupBox();
            this.PrintTimeCB = new System.Windows.Forms.CheckBox();
            this.PrintProcCB = new System.Windows.Forms.CheckBox();
            this.ClearLogsB = new System.Windows.Forms.Button();
            this.EditNumToString = new System.Windows.Forms.Button();
            this.PrintToLog_CB = new System.Windows.Forms.CheckBox();
            this.PrintToFile_CB = new System.Windows.Forms.CheckBox();
            this.DeviceNumber_CB = new System.Windows.Forms.ComboBox();
            this.DeviceNumber_L = new System.Windows.Forms.Label();
            this.Ui_T = new System.Windows.Forms.Timer(this.components);
            this.ReadData_BW = new System.ComponentModel.BackgroundWorker();
            this.InterpretData_BW = new System.ComponentModel.BackgroundWorker();
            this.PrintFile_SFD = new System.Windows.Forms.SaveFileDialog();
            this.CheckConnection_BW = new System.ComponentModel.BackgroundWorker();
            this.DynamicTBP = new System.Windows.Forms.Panel();
            this.ReadParams_BW = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorker1 = new System.ComponentModel.BackgroundWorker();
            this.Header_GB.SuspendLayout();
            this.SuspendLayout();
            // 
            // Header_GB
            // 
            this.Header_GB.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.Header_GB.Controls.Add(this.PrintTimeCB);
            this.Header_GB.Controls.Add(this.PrintProcCB);
            this.Header_GB.Controls.Add(this.ClearLogsB);
            this.Header_GB.Controls.Add(this.EditNumToString);
            this.Header_GB.Controls.Add(this.PrintToLog_CB);
            this.Header_GB.Controls.Add(this.PrintToFile_CB);
            this.Header_GB.Controls.Add(this.DeviceNumber_CB);
            this.Header_GB.Controls.Add(this.DeviceNumber_L);
            this.Header_GB.Location = new System.Drawing.Point(1, 0);
            this.Header_GB.Name = "Header_GB";
            this.Header_GB.Size = new System.Drawing.Size(604, 75);
            this.Header_GB.TabIndex = 0;
            this.Header_GB.TabStop = false;
            // 
            // PrintTimeCB
            // 
            this.PrintTimeCB.AutoSize = true;
            this.PrintTimeCB.Location = new System.Drawing.Point(307, 15);
            this.PrintTimeCB.Name = "PrintTimeCB";
            this.PrintTimeCB.Size = new System.Drawing.Size(73, 17);
            this.PrintTimeCB.TabIndex = 3;
            this.PrintTimeCB.Text = "Print Time";
            this.PrintTimeCB.UseVisualStyleBackColor = true;
            this.PrintTimeCB.CheckedChanged += new System.EventHandler(this.PrintTimeCB_CheckedChanged);
            // 
            // PrintProcCB
            // 
            this.PrintProcCB.AutoSize = true;
            this.PrintProcCB.Location = new System.Drawing.Point(307, 33);
            this.PrintProcCB.Name = "PrintProcCB";
            this.PrintProcCB.Size = new System.Drawing.Size(88, 17);
            this.PrintProcCB.TabIndex = 9;
            this.PrintProcCB.Text = "Print Process";
            this.PrintProcCB.UseVisualStyleBackColor = true;
            this.PrintProcCB.CheckedChanged += new System.EventHandler(this.PrintProcCB_CheckedChanged);
            // 
            // ClearLogsB
            // 
            this.ClearLogsB.Location = new System.Drawing.Point(138, 29);
            this.ClearLogsB.Name = "ClearLogsB";
            this.ClearLogsB.Size = new System.Drawing.Size(75, 23);
            this.ClearLogsB.TabIndex = 8;
            this.ClearLogsB.Text = "Clear";
            this.ClearLogsB.UseVisualStyleBackColor = true;
            this.ClearLogsB.Click += new System.EventHandler(this.ClearLogsB_Click);
            // 
            // EditNumToString
            // 
            this.EditNumToString.Location = new System.Drawing.Point(138, 8);
            this.EditNumToString.Name = "EditNumToString";
            this.EditNumToString.Size = new System.Drawing.Size(75, 20);
            this.EditNumToString.TabIndex = 6;
            this.EditNumToString.Text = "Options";
            this.EditNumToString.UseVisualStyleBackColor = true;
            this.EditNumToString.Click += new System.EventHandler(this.EditNumToString_Click);
            // 
            // PrintToLog_CB
            // 
            this.PrintToLog_CB.AutoSize = true;
            this.PrintToLog_CB.Location = new System.Drawing.Point(219, 14);
            this.PrintToLog_CB.Name = "PrintToLog_CB";
            this.PrintToLog_CB.Size = new System.Drawing.Size(84, 17);
            this.PrintToLog_CB.TabIndex = 4;
            this.PrintToLog_CB.Text = "Print To Log";
            this.PrintToLog_CB.UseVisualStyleBackColor = true;
            this.PrintToLog_CB.CheckedChanged += new System.EventHandler(this.PrintToLog_CB_CheckedChanged);
            // 
            // PrintToFile_CB
            // 
            this.PrintToFile_CB.AutoSize = true;
            this.PrintToFile_CB.Location = new System.Drawing.Point(219, 33);
            this.PrintToFile_CB.Name = "PrintToFile_CB";
            this.PrintToFile_CB.Size = new System.Drawing.Size(82, 17);
            this.PrintToFile_CB.TabIndex = 4;
            this.PrintToFile_CB.Text = "Print To File";
            this.PrintToFile_CB.UseVisualStyleBackColor = true;
            this.PrintToFile_CB.CheckedChanged += new System.EventHandler(this.PrintToFile_CB_CheckedChanged);
            // 
            // DeviceNumber_CB
            // 
            this.DeviceNumber_CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.DeviceNumber_CB.FormattingEnabled = true;
            this.DeviceNumber_CB.Location = new System.Drawing.Point(11, 31);
            this.DeviceNumber_CB.Name = "DeviceNumber_CB";
            this.DeviceNumber_CB.Size = new System.Drawing.Size(121, 21);
            this.DeviceNumber_CB.TabIndex = 1;
            this.DeviceNumber_CB.SelectedValueChanged += new System.EventHandler(this.DeviceNumber_CB_SelectedValueChanged);
            this.DeviceNumber_CB.Click += new System.EventHandler(this.DeviceNumber_CB_Click);
            // 
            // DeviceNumber_L
            // 
            this.DeviceNumber_L.AutoSize = true;
            this.DeviceNumber_L.Location = new System.Drawing.Point(8, 15);
            this.DeviceNumber_L.Name = "DeviceNumber_L";
            this.DeviceNumber_L.Size = new System.Drawing.Size(81, 13);
            this.DeviceNumber_L.TabIndex = 0;
            this.DeviceNumber_L.Text = "Device Number";
            // 
            // Ui_T
            // 
            this.Ui_T.Tick += new System.EventHandler(this.Ui_T_Tick);
            // 
            // ReadData_BW
            // 
            this.ReadData_BW.DoWork += new System.ComponentModel.DoWorkEventHandler(this.ReadData_BW_DoWork);
            this.ReadData_BW.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.ReadData_BW_RunWorkerCompleted);
            // 
            // InterpretData_BW
            // 
            this.InterpretData_BW.DoWork += new System.ComponentModel.DoWorkEventHandler(this.InterpretData_BW_DoWork);
            this.InterpretData_BW.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.InterpretData_BW_RunWorkerCompleted);
            // 
            // PrintFile_SFD
            // 
            this.PrintFile_SFD.Filter = "Text File (*.txt) | *.txt";
            // 
            // CheckConnection_BW
            // 
            this.CheckConnection_BW.DoWork += new System.ComponentModel.DoWorkEventHandler(this.CheckConnection_BW_DoWork);
            this.CheckConnection_BW.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.CheckConnection_BW_RunWorkerCompleted);
            // 
            // DynamicTBP
            // 
            this.DynamicTBP.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.DynamicTBP.Location = new System.Drawing.Point(1, 58);
            this.DynamicTBP.Name = "DynamicTBP";
            this.DynamicTBP.Size = new System.Drawing.Size(604, 285);
            this.DynamicTBP.TabIndex = 2;
            // 
            // ReadParams_BW
            // 
            this.ReadParams_BW.DoWork += new System.ComponentModel.DoWorkEventHandler(this.ReadParams_BW_DoWork);
            this.ReadParams_BW.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.ReadParams_BW_RunWorkerCompleted);
            // 
            // ConsoleF
            // 
            this.ClientSize = new System.Drawing.Size(605, 339);
            this.Controls.Add(this.DynamicTBP);
            this.Controls.Add(this.Header_GB);
            this.Name = "ConsoleF";
            this.Text = "Debug Console";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.ConsoleF_FormClosed);
            this.Load += new System.EventHandler(this.ConsoleF_Load);
            this.SizeChanged += new System.EventHandler(this.ConsoleF_SizeChanged);
            this.Header_GB.ResumeLayout(false);
            this.Header_GB.PerformLayout();
            this.ResumeLayout(false);

        }

		#endregion

		private System.Windows.Forms.GroupBox Header_GB;
        private System.Windows.Forms.Label DeviceNumber_L;
        private System.Windows.Forms.ComboBox DeviceNumber_CB;
        private System.Windows.Forms.Timer Ui_T;
        private System.ComponentModel.BackgroundWorker ReadData_BW;
        private System.ComponentModel.BackgroundWorker InterpretData_BW;
        private System.Windows.Forms.CheckBox PrintToFile_CB;
        private System.Windows.Forms.CheckBox PrintToLog_CB;
        private System.Windows.Forms.SaveFileDialog PrintFile_SFD;
        private System.ComponentModel.BackgroundWorker CheckConnection_BW;
        private System.Windows.Forms.Button EditNumToString;
        private System.Windows.Forms.Button ClearLogsB;
        private System.Windows.Forms.Panel DynamicTBP;
        private System.Windows.Forms.CheckBox PrintTimeCB;
        private System.Windows.Forms.CheckBox PrintProcCB;
        private System.ComponentModel.BackgroundWorker ReadParams_BW;
        private System.ComponentModel.BackgroundWorker backgroundWorker1;
	}
}
