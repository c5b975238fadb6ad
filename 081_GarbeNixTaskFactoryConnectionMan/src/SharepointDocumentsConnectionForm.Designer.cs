namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
	partial class SharepointDocumentsConnectionForm
	{
		private System.ComponentModel.IContainer components;

		internal new DevExpress.XtraEditors.SimpleButton CancelButton;
		internal DevExpress.XtraEditors.SimpleButton OkButton;
		internal DevExpress.XtraTab.XtraTabControl XtraTabControl1;
		internal DevExpress.XtraTab.XtraTabPage XtraTabPage1;
		internal DevExpress.XtraEditors.LookUpEdit DeploymentTypeLookupEdit;
		internal DevExpress.XtraEditors.LabelControl LabelControl6;
		internal DevExpress.XtraEditors.SimpleButton TestConnection;
		internal DevExpress.XtraEditors.LabelControl LabelControl5;
		internal DevExpress.XtraEditors.LabelControl LabelControl4;
		internal DevExpress.XtraEditors.TextEdit TimeoutTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl3;
		internal DevExpress.XtraEditors.TextEdit PasswordTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl2;
		internal DevExpress.XtraEditors.TextEdit UserNameTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl1;
		internal DevExpress.XtraEditors.TextEdit ServerURLTextbox;
		internal DevExpress.XtraTab.XtraTabPage XtraTabPage2;
		internal DevExpress.XtraEditors.LabelControl LabelControl7;
		internal DevExpress.XtraEditors.GroupControl ProxyGroupControl;
		internal DevExpress.XtraEditors.TextEdit ProxyPasswordTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl10;
		internal DevExpress.XtraEditors.TextEdit ProxyUsernameTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl11;
		internal DevExpress.XtraEditors.TextEdit ProxyPortTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl8;
		internal DevExpress.XtraEditors.TextEdit ProxyHostTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl9;
		internal DevExpress.XtraEditors.CheckEdit UseProxyCheckbox;

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.CancelButton = new DevExpress.XtraEditors.SimpleButton();
			this.OkButton = new DevExpress.XtraEditors.SimpleButton();
			this.XtraTabControl1 = new DevExpress.XtraTab.XtraTabControl();
			this.XtraTabPage1 = new DevExpress.XtraTab.XtraTabPage();
			this.DeploymentTypeLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
			this.LabelControl6 = new DevExpress.XtraEditors.LabelControl();
			this.TestConnection = new DevExpress.XtraEditors.SimpleButton();
			this.LabelControl5 = new DevExpress.XtraEditors.LabelControl();
			this.LabelControl4 = new DevExpress.XtraEditors.LabelControl();
			this.TimeoutTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl3 = new DevExpress.XtraEditors.LabelControl();
			this.PasswordTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl2 = new DevExpress.XtraEditors.LabelControl();
			this.UserNameTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl1 = new DevExpress.XtraEditors.LabelControl();
			this.ServerURLTextbox = new DevExpress.XtraEditors.TextEdit();
			this.XtraTabPage2 = new DevExpress.XtraTab.XtraTabPage();
			this.LabelControl7 = new DevExpress.XtraEditors.LabelControl();
			this.ProxyGroupControl = new DevExpress.XtraEditors.GroupControl();
			this.ProxyPasswordTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl10 = new DevExpress.XtraEditors.LabelControl();
			this.ProxyUsernameTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl11 = new DevExpress.XtraEditors.LabelControl();
			this.ProxyPortTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl8 = new DevExpress.XtraEditors.LabelControl();
			this.ProxyHostTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl9 = new DevExpress.XtraEditors.LabelControl();
			this.UseProxyCheckbox = new DevExpress.XtraEditors.CheckEdit();
			((System.ComponentModel.ISupportInitialize)(this.XtraTabControl1)).BeginInit();
			this.XtraTabControl1.SuspendLayout();
			this.XtraTabPage1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.DeploymentTypeLookupEdit.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.TimeoutTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PasswordTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.UserNameTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ServerURLTextbox.Properties)).BeginInit();
			this.XtraTabPage2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.ProxyGroupControl)).BeginInit();
			this.ProxyGroupControl.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.ProxyPasswordTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyUsernameTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyPortTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyHostTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.UseProxyCheckbox.Properties)).BeginInit();
			this.SuspendLayout();
			// 
			// CancelButton
			// 
			this.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CancelButton.Location = new System.Drawing.Point(354, 199);
			this.CancelButton.Name = "CancelButton";
			this.CancelButton.Size = new System.Drawing.Size(75, 23);
			this.CancelButton.TabIndex = 5;
			this.CancelButton.Text = "&Cancel";
			// 
			// OkButton
			// 
			this.OkButton.Location = new System.Drawing.Point(273, 199);
			this.OkButton.Name = "OkButton";
			this.OkButton.Size = new System.Drawing.Size(75, 23);
			this.OkButton.TabIndex = 4;
			this.OkButton.Text = "&OK";
			this.OkButton.Click += new System.EventHandler(this.OkButton_Click);
			// 
			// XtraTabControl1
			// 
			this.XtraTabControl1.Location = new System.Drawing.Point(12, 12);
			this.XtraTabControl1.Name = "XtraTabControl1";
			this.XtraTabControl1.SelectedTabPage = this.XtraTabPage1;
			this.XtraTabControl1.Size = new System.Drawing.Size(417, 181);
			this.XtraTabControl1.TabIndex = 3;
			this.XtraTabControl1.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] {
			this.XtraTabPage1,
			this.XtraTabPage2});
			// 
			// XtraTabPage1
			// 
			this.XtraTabPage1.Controls.Add(this.DeploymentTypeLookupEdit);
			this.XtraTabPage1.Controls.Add(this.LabelControl6);
			this.XtraTabPage1.Controls.Add(this.TestConnection);
			this.XtraTabPage1.Controls.Add(this.LabelControl5);
			this.XtraTabPage1.Controls.Add(this.LabelControl4);
			this.XtraTabPage1.Controls.Add(this.TimeoutTextbox);
			this.XtraTabPage1.Controls.Add(this.LabelControl3);
			this.XtraTabPage1.Controls.Add(this.PasswordTextbox);
			this.XtraTabPage1.Controls.Add(this.LabelControl2);
			this.XtraTabPage1.Controls.Add(this.UserNameTextbox);
			this.XtraTabPage1.Controls.Add(this.LabelControl1);
			this.XtraTabPage1.Controls.Add(this.ServerURLTextbox);
			this.XtraTabPage1.Name = "XtraTabPage1";
			this.XtraTabPage1.Size = new System.Drawing.Size(410, 153);
			this.XtraTabPage1.Text = "Connection Settings";
			// 
			// DeploymentTypeLookupEdit
			// 
			this.DeploymentTypeLookupEdit.Location = new System.Drawing.Point(80, 29);
			this.DeploymentTypeLookupEdit.Name = "DeploymentTypeLookupEdit";
			this.DeploymentTypeLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
			new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
			this.DeploymentTypeLookupEdit.Properties.NullText = "";
			this.DeploymentTypeLookupEdit.Size = new System.Drawing.Size(327, 20);
			this.DeploymentTypeLookupEdit.TabIndex = 1;
			// 
			// LabelControl6
			// 
			this.LabelControl6.Location = new System.Drawing.Point(3, 32);
			this.LabelControl6.Name = "LabelControl6";
			this.LabelControl6.Size = new System.Drawing.Size(61, 13);
			this.LabelControl6.TabIndex = 10;
			this.LabelControl6.Text = "Deployment:";
			// 
			// TestConnection
			// 
			this.TestConnection.Location = new System.Drawing.Point(159, 108);
			this.TestConnection.Name = "TestConnection";
			this.TestConnection.Size = new System.Drawing.Size(248, 23);
			this.TestConnection.TabIndex = 5;
			this.TestConnection.Text = "&Test Connection";
			this.TestConnection.Click += new System.EventHandler(this.TestConnection_Click);
			// 
			// LabelControl5
			// 
			this.LabelControl5.Location = new System.Drawing.Point(114, 111);
			this.LabelControl5.Name = "LabelControl5";
			this.LabelControl5.Size = new System.Drawing.Size(39, 13);
			this.LabelControl5.TabIndex = 8;
			this.LabelControl5.Text = "seconds";
			// 
			// LabelControl4
			// 
			this.LabelControl4.Location = new System.Drawing.Point(3, 110);
			this.LabelControl4.Name = "LabelControl4";
			this.LabelControl4.Size = new System.Drawing.Size(42, 13);
			this.LabelControl4.TabIndex = 7;
			this.LabelControl4.Text = "Timeout:";
			// 
			// TimeoutTextbox
			// 
			this.TimeoutTextbox.EditValue = "60";
			this.TimeoutTextbox.Location = new System.Drawing.Point(80, 107);
			this.TimeoutTextbox.Name = "TimeoutTextbox";
			this.TimeoutTextbox.Size = new System.Drawing.Size(28, 20);
			this.TimeoutTextbox.TabIndex = 4;
			this.TimeoutTextbox.Validating += new System.ComponentModel.CancelEventHandler(this.TimeoutTextbox_Validating);
			// 
			// LabelControl3
			// 
			this.LabelControl3.Location = new System.Drawing.Point(3, 84);
			this.LabelControl3.Name = "LabelControl3";
			this.LabelControl3.Size = new System.Drawing.Size(50, 13);
			this.LabelControl3.TabIndex = 5;
			this.LabelControl3.Text = "Password:";
			// 
			// PasswordTextbox
			// 
			this.PasswordTextbox.EditValue = "";
			this.PasswordTextbox.Location = new System.Drawing.Point(80, 81);
			this.PasswordTextbox.Name = "PasswordTextbox";
			this.PasswordTextbox.Properties.PasswordChar = '*';
			this.PasswordTextbox.Size = new System.Drawing.Size(327, 20);
			this.PasswordTextbox.TabIndex = 3;
			// 
			// LabelControl2
			// 
			this.LabelControl2.Location = new System.Drawing.Point(3, 58);
			this.LabelControl2.Name = "LabelControl2";
			this.LabelControl2.Size = new System.Drawing.Size(56, 13);
			this.LabelControl2.TabIndex = 3;
			this.LabelControl2.Text = "User Name:";
			// 
			// UserNameTextbox
			// 
			this.UserNameTextbox.EditValue = "";
			this.UserNameTextbox.Location = new System.Drawing.Point(80, 55);
			this.UserNameTextbox.Name = "UserNameTextbox";
			this.UserNameTextbox.Size = new System.Drawing.Size(327, 20);
			this.UserNameTextbox.TabIndex = 2;
			// 
			// LabelControl1
			// 
			this.LabelControl1.Location = new System.Drawing.Point(3, 6);
			this.LabelControl1.Name = "LabelControl1";
			this.LabelControl1.Size = new System.Drawing.Size(58, 13);
			this.LabelControl1.TabIndex = 1;
			this.LabelControl1.Text = "Server URL:";
			// 
			// ServerURLTextbox
			// 
			this.ServerURLTextbox.EditValue = "";
			this.ServerURLTextbox.Location = new System.Drawing.Point(80, 3);
			this.ServerURLTextbox.Name = "ServerURLTextbox";
			this.ServerURLTextbox.Size = new System.Drawing.Size(327, 20);
			this.ServerURLTextbox.TabIndex = 0;
			// 
			// XtraTabPage2
			// 
			this.XtraTabPage2.Controls.Add(this.LabelControl7);
			this.XtraTabPage2.Controls.Add(this.ProxyGroupControl);
			this.XtraTabPage2.Controls.Add(this.UseProxyCheckbox);
			this.XtraTabPage2.Name = "XtraTabPage2";
			this.XtraTabPage2.Size = new System.Drawing.Size(410, 152);
			this.XtraTabPage2.Text = "Proxy Settings";
			// 
			// LabelControl7
			// 
			this.LabelControl7.Location = new System.Drawing.Point(3, 3);
			this.LabelControl7.Name = "LabelControl7";
			this.LabelControl7.Size = new System.Drawing.Size(53, 13);
			this.LabelControl7.TabIndex = 8;
			this.LabelControl7.Text = "Use Proxy:";
			// 
			// ProxyGroupControl
			// 
			this.ProxyGroupControl.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
			this.ProxyGroupControl.Controls.Add(this.ProxyPasswordTextbox);
			this.ProxyGroupControl.Controls.Add(this.LabelControl10);
			this.ProxyGroupControl.Controls.Add(this.ProxyUsernameTextbox);
			this.ProxyGroupControl.Controls.Add(this.LabelControl11);
			this.ProxyGroupControl.Controls.Add(this.ProxyPortTextbox);
			this.ProxyGroupControl.Controls.Add(this.LabelControl8);
			this.ProxyGroupControl.Controls.Add(this.ProxyHostTextbox);
			this.ProxyGroupControl.Controls.Add(this.LabelControl9);
			this.ProxyGroupControl.Enabled = false;
			this.ProxyGroupControl.Location = new System.Drawing.Point(1, 20);
			this.ProxyGroupControl.Name = "ProxyGroupControl";
			this.ProxyGroupControl.Size = new System.Drawing.Size(406, 105);
			this.ProxyGroupControl.TabIndex = 10;
			this.ProxyGroupControl.Text = "Proxy Information";
			// 
			// ProxyPasswordTextbox
			// 
			this.ProxyPasswordTextbox.Location = new System.Drawing.Point(95, 77);
			this.ProxyPasswordTextbox.Name = "ProxyPasswordTextbox";
			this.ProxyPasswordTextbox.Properties.PasswordChar = '*';
			this.ProxyPasswordTextbox.Size = new System.Drawing.Size(225, 20);
			this.ProxyPasswordTextbox.TabIndex = 7;
			// 
			// LabelControl10
			// 
			this.LabelControl10.Location = new System.Drawing.Point(5, 80);
			this.LabelControl10.Name = "LabelControl10";
			this.LabelControl10.Size = new System.Drawing.Size(50, 13);
			this.LabelControl10.TabIndex = 6;
			this.LabelControl10.Text = "Password:";
			// 
			// ProxyUsernameTextbox
			// 
			this.ProxyUsernameTextbox.Location = new System.Drawing.Point(95, 51);
			this.ProxyUsernameTextbox.Name = "ProxyUsernameTextbox";
			this.ProxyUsernameTextbox.Size = new System.Drawing.Size(225, 20);
			this.ProxyUsernameTextbox.TabIndex = 5;
			// 
			// LabelControl11
			// 
			this.LabelControl11.Location = new System.Drawing.Point(5, 54);
			this.LabelControl11.Name = "LabelControl11";
			this.LabelControl11.Size = new System.Drawing.Size(55, 13);
			this.LabelControl11.TabIndex = 4;
			this.LabelControl11.Text = "User name:";
			// 
			// ProxyPortTextbox
			// 
			this.ProxyPortTextbox.Location = new System.Drawing.Point(359, 25);
			this.ProxyPortTextbox.Name = "ProxyPortTextbox";
			this.ProxyPortTextbox.Size = new System.Drawing.Size(39, 20);
			this.ProxyPortTextbox.TabIndex = 19;
			this.ProxyPortTextbox.Validating += new System.ComponentModel.CancelEventHandler(this.ProxyPortTextbox_Validating);
			// 
			// LabelControl8
			// 
			this.LabelControl8.Location = new System.Drawing.Point(326, 28);
			this.LabelControl8.Name = "LabelControl8";
			this.LabelControl8.Size = new System.Drawing.Size(24, 13);
			this.LabelControl8.TabIndex = 18;
			this.LabelControl8.Text = "Port:";
			// 
			// ProxyHostTextbox
			// 
			this.ProxyHostTextbox.Location = new System.Drawing.Point(95, 25);
			this.ProxyHostTextbox.Name = "ProxyHostTextbox";
			this.ProxyHostTextbox.Size = new System.Drawing.Size(225, 20);
			this.ProxyHostTextbox.TabIndex = 3;
			// 
			// LabelControl9
			// 
			this.LabelControl9.Location = new System.Drawing.Point(5, 28);
			this.LabelControl9.Name = "LabelControl9";
			this.LabelControl9.Size = new System.Drawing.Size(26, 13);
			this.LabelControl9.TabIndex = 2;
			this.LabelControl9.Text = "Host:";
			// 
			// UseProxyCheckbox
			// 
			this.UseProxyCheckbox.Location = new System.Drawing.Point(94, 0);
			this.UseProxyCheckbox.Name = "UseProxyCheckbox";
			this.UseProxyCheckbox.Properties.Caption = "";
			this.UseProxyCheckbox.Size = new System.Drawing.Size(75, 18);
			this.UseProxyCheckbox.TabIndex = 9;
			this.UseProxyCheckbox.CheckedChanged += new System.EventHandler(this.UseProxyCheckbox_CheckedChanged);
			// 
			// SharepointDocumentsConnectionForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(437, 232);
			this.Controls.Add(this.CancelButton);
			this.Controls.Add(this.OkButton);
			this.Controls.Add(this.XtraTabControl1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SharepointDocumentsConnectionForm";
			this.Text = "TF Sharepoint Documents Connection Manager";
			this.Load += new System.EventHandler(this.SharepointDocumentsConnection_Load);
			((System.ComponentModel.ISupportInitialize)(this.XtraTabControl1)).EndInit();
			this.XtraTabControl1.ResumeLayout(false);
			this.XtraTabPage1.ResumeLayout(false);
			this.XtraTabPage1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.DeploymentTypeLookupEdit.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.TimeoutTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PasswordTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.UserNameTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ServerURLTextbox.Properties)).EndInit();
			this.XtraTabPage2.ResumeLayout(false);
			this.XtraTabPage2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.ProxyGroupControl)).EndInit();
			this.ProxyGroupControl.ResumeLayout(false);
			this.ProxyGroupControl.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.ProxyPasswordTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyUsernameTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyPortTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyHostTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.UseProxyCheckbox.Properties)).EndInit();
			this.ResumeLayout(false);

		}
	}
}
