namespace GarbeNix.UI.Sql.Dialog
{
    partial class ConnectToDatabase
    {
        private System.ComponentModel.IContainer components;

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
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(ConnectToDatabase));
            this.databaseConnector1 = new GarbeNix.UI.Sql.Controls.DatabaseConnector();
            this.cancelBtn = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            this.connectButton = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            this.SuspendLayout();
            // 
            // databaseConnector1
            // 
            this.databaseConnector1.AllowServerOnly = false;
            this.databaseConnector1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.databaseConnector1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.databaseConnector1.BackColor = System.Drawing.Color.Transparent;
            this.databaseConnector1.DatabaseMode = true;
            this.databaseConnector1.Location = new System.Drawing.Point(11, 11);
            this.databaseConnector1.Margin = new System.Windows.Forms.Padding(2);
            this.databaseConnector1.Name = "databaseConnector1";
            this.databaseConnector1.Size = new System.Drawing.Size(554, 260);
            this.databaseConnector1.TabIndex = 0;
            // 
            // cancelBtn
            // 
            this.cancelBtn.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.cancelBtn.AutoWidthAdjust = false;
            this.cancelBtn.BackColor = System.Drawing.Color.Transparent;
            this.cancelBtn.DisabledGlyph = null;
            this.cancelBtn.FocusRectColor = null;
            this.cancelBtn.FocusRectForced = false;
            this.cancelBtn.FocusRectInhibited = false;
            this.cancelBtn.ForceDesaturatedGlyph = false;
            this.cancelBtn.Glyph = GarbeNix.UI.Sql.Properties.Images.Cancel32;
            this.cancelBtn.GlyphOffset = new System.Drawing.Point(0, 0);
            this.cancelBtn.HotGlyph = null;
            this.cancelBtn.Location = new System.Drawing.Point(456, 322);
            this.cancelBtn.Name = "CancelBtn";
            this.cancelBtn.Size = new System.Drawing.Size(109, 52);
            this.cancelBtn.SubInstruction = null;
            this.cancelBtn.TabIndex = 2;
            this.cancelBtn.Text = GarbeNix.UI.Sql.Properties.Strings.Global_Cancel;
            this.cancelBtn.Click += new System.EventHandler(this.CancelBtnClick);
            // 
            // connectButton
            // 
            this.connectButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.connectButton.AutoWidthAdjust = false;
            this.connectButton.BackColor = System.Drawing.Color.Transparent;
            this.connectButton.DisabledGlyph = null;
            this.connectButton.FocusRectColor = null;
            this.connectButton.FocusRectForced = false;
            this.connectButton.FocusRectInhibited = false;
            this.connectButton.ForceDesaturatedGlyph = false;
            this.connectButton.Glyph = GarbeNix.UI.Sql.Properties.Images.OK32;
            this.connectButton.GlyphOffset = new System.Drawing.Point(0, 0);
            this.connectButton.HotGlyph = null;
            this.connectButton.Location = new System.Drawing.Point(328, 322);
            this.connectButton.Name = "ConnectButton";
            this.connectButton.Size = new System.Drawing.Size(122, 52);
            this.connectButton.SubInstruction = null;
            this.connectButton.TabIndex = 1;
            this.connectButton.Text = GarbeNix.UI.Sql.Properties.Strings.Global_OK;
            this.connectButton.Click += new System.EventHandler(this.ConnectButtonClick);
            // 
            // ConnectToDatabase
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(578, 387);
            this.Controls.Add(this.databaseConnector1);
            this.Controls.Add(this.cancelBtn);
            this.Controls.Add(this.connectButton);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
            this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ConnectToDatabase";
            this.Text = GarbeNix.UI.Sql.Properties.Strings.Global_ConnectToDatabase;
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private GarbeNix.UI.Sql.Controls.DatabaseConnector databaseConnector1;
        private GarbeNix.UI.CommandLinks.CommandLinkControl cancelBtn;
        private GarbeNix.UI.CommandLinks.CommandLinkControl connectButton;
    }
}
