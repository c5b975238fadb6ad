/*
 * An invisible Windows Forms form that closes itself with an OK result as soon as it is activated.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh
{
    public class BlankUIForm : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;

        public BlankUIForm()
        {
            InitializeComponent();
        }

        private void BlankUIForm_Activated(object sender, EventArgs e)
        {
            // Opacity is zero in InitializeComponent, so when shown as a dialog it returns OK
            // almost at once without ever appearing.
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // BlankUIForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(284, 261);
            this.Name = "BlankUIForm";
            this.Opacity = 0;
            this.Text = "BlankUIForm";
            this.Activated += new System.EventHandler(this.BlankUIForm_Activated);
            this.ResumeLayout(false);

        }


    }
}
