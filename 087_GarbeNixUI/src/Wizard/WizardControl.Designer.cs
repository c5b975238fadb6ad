namespace GarbeNix.UI.Wizard
{
    partial class WizardControl
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.Panel bottomPanel_;
        private System.Windows.Forms.Panel bottomHighlightPanel_;
        private ChunkyTabControl chunkyTabs_;
        private GarbeNix.UI.PagedContainers.NotebookControl notebookControl_;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.Button finishBtn_;
        private System.Windows.Forms.Button backBtn_;
        private System.Windows.Forms.Button nextBtn_;
        private System.Windows.Forms.Button cancelBtn_;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if(disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WizardControl));
            this.bottomPanel_ = new System.Windows.Forms.Panel();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.cancelBtn_ = new System.Windows.Forms.Button();
            this.finishBtn_ = new System.Windows.Forms.Button();
            this.nextBtn_ = new System.Windows.Forms.Button();
            this.backBtn_ = new System.Windows.Forms.Button();
            this.bottomHighlightPanel_ = new System.Windows.Forms.Panel();
            this.notebookControl_ = new GarbeNix.UI.PagedContainers.NotebookControl();
            this.chunkyTabs_ = new ChunkyTabControl();
            this.bottomPanel_.SuspendLayout();
            this.flowLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.notebookControl_)).BeginInit();
            this.SuspendLayout();
            // 
            // bottomPanel_
            // 
            resources.ApplyResources(this.bottomPanel_, "bottomPanel_");
            this.bottomPanel_.BackColor = System.Drawing.Color.White;
            this.bottomPanel_.Controls.Add(this.flowLayoutPanel1);
            this.bottomPanel_.Controls.Add(this.bottomHighlightPanel_);
            this.bottomPanel_.Name = "bottomPanel_";
            // 
            // flowLayoutPanel1
            // 
            resources.ApplyResources(this.flowLayoutPanel1, "flowLayoutPanel1");
            this.flowLayoutPanel1.Controls.Add(this.cancelBtn_);
            this.flowLayoutPanel1.Controls.Add(this.finishBtn_);
            this.flowLayoutPanel1.Controls.Add(this.nextBtn_);
            this.flowLayoutPanel1.Controls.Add(this.backBtn_);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Paint += new System.Windows.Forms.PaintEventHandler(this.FlowLayoutPanel1Paint);
            // 
            // cancelBtn_
            // 
            resources.ApplyResources(this.cancelBtn_, "cancelBtn_");
            this.cancelBtn_.Image = global::GarbeNix.UI.Properties.Resources.Cancel16;
            this.cancelBtn_.Name = "cancelBtn_";
            this.cancelBtn_.UseVisualStyleBackColor = true;
            this.cancelBtn_.Click += new System.EventHandler(this.CancelBtnClick);
            // 
            // finishBtn_
            // 
            resources.ApplyResources(this.finishBtn_, "finishBtn_");
            this.finishBtn_.Image = global::GarbeNix.UI.Properties.Resources._16_x_16_x_16m___tick;
            this.finishBtn_.Name = "finishBtn_";
            this.finishBtn_.UseVisualStyleBackColor = true;
            this.finishBtn_.Click += new System.EventHandler(this.FinishBtnClick);
            // 
            // nextBtn_
            // 
            resources.ApplyResources(this.nextBtn_, "nextBtn_");
            this.nextBtn_.Image = global::GarbeNix.UI.Properties.Resources._16_x_16_x_16m___next;
            this.nextBtn_.Name = "nextBtn_";
            this.nextBtn_.UseVisualStyleBackColor = true;
            this.nextBtn_.Click += new System.EventHandler(this.NextBtnClick);
            // 
            // backBtn_
            // 
            resources.ApplyResources(this.backBtn_, "backBtn_");
            this.backBtn_.Image = global::GarbeNix.UI.Properties.Resources._16_x_16_x_16m___previous;
            this.backBtn_.Name = "backBtn_";
            this.backBtn_.UseVisualStyleBackColor = true;
            this.backBtn_.Click += new System.EventHandler(this.BackBtnClick);
            // 
            // bottomHighlightPanel_
            // 
            this.bottomHighlightPanel_.BackColor = System.Drawing.Color.White;
            resources.ApplyResources(this.bottomHighlightPanel_, "bottomHighlightPanel_");
            this.bottomHighlightPanel_.Name = "bottomHighlightPanel_";
            this.bottomHighlightPanel_.Paint += new System.Windows.Forms.PaintEventHandler(this.BottomHighlightPanelPaint);
            // 
            // notebookControl_
            // 
            this.notebookControl_.ActivePageIndex = -1;
            this.notebookControl_.BackColor = System.Drawing.SystemColors.Control;
            resources.ApplyResources(this.notebookControl_, "notebookControl_");
            this.notebookControl_.Name = "notebookControl_";
            // 
            // chunkyTabs_
            // 
            resources.ApplyResources(this.chunkyTabs_, "chunkyTabs_");
            this.chunkyTabs_.ExtraButtonText = "extra button";
            this.chunkyTabs_.ExtraButtonDown = false;
            this.chunkyTabs_.MinimumMode = false;
            this.chunkyTabs_.MinimumModeEnabled = true;
            this.chunkyTabs_.MinTabHeight = 0;
            this.chunkyTabs_.Name = "chunkyTabs_";
            this.chunkyTabs_.SelectedTab = null;
            this.chunkyTabs_.ShowExtraButton = false;
            this.chunkyTabs_.ShowNumbers = true;
            this.chunkyTabs_.ShowTabFadeOut = true;
            this.chunkyTabs_.ShowTrail = false;
            this.chunkyTabs_.TabFadeOutWidth = 12;
            this.chunkyTabs_.TabsAreClickable = true;
            this.chunkyTabs_.TabsFillControl = false;
            this.chunkyTabs_.TabStop = false;
            this.chunkyTabs_.TrailWidth = 8;
            // 
            // WizardControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.notebookControl_);
            this.Controls.Add(this.chunkyTabs_);
            this.Controls.Add(this.bottomPanel_);
            this.Name = "WizardControl";
            this.Resize += new System.EventHandler(this.WizardControlResize);
            this.bottomPanel_.ResumeLayout(false);
            this.bottomPanel_.PerformLayout();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.notebookControl_)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
