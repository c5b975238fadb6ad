/*
 * Fills DevExpress lookup editors from enum types for derived forms. A derived form calls
 * LoadEnumIntoLookupEdit with a LookUpEdit and an enum type. Each enum value becomes a ListItem
 * whose Text is shown and whose Value becomes the editor's value. The editor gets a hidden Value
 * column and a captioned Text column.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
    public class BaseForm : XtraForm
    {
        /// <summary>
        /// Container created in InitializeComponent and disposed in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;

        public BaseForm()
        {
            InitializeComponent();
        }

        protected void LoadEnumIntoLookupEdit(LookUpEdit lookupEdit, Type enumType, string caption)
        {
            LoadEnumIntoLookupEdit(lookupEdit, enumType, caption, null);
        }

        /// <summary>
        /// Builds the list only while the editor has no data source, so a second call does nothing
        /// unless resetDataSource is true.
        /// </summary>
        protected void LoadEnumIntoLookupEdit(LookUpEdit lookupEdit, Type enumType, string caption, int[] valuesToExclude, bool resetDataSource = false)
        {
            if (resetDataSource)
            {
                lookupEdit.Properties.DataSource = null;
                lookupEdit.Properties.Columns.Clear();
            }
            if (lookupEdit.Properties.DataSource == null)
            {
                var list = new List<ListItem>();

                foreach (object value in Enum.GetValues(enumType))
                {
                    // Display text prefers the member's Description attribute; otherwise
                    // underscores become spaces, so a member named Not_Set shows as "Not Set".
                    DescriptionAttribute[] attributes = (DescriptionAttribute[])value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
                    string name = string.Empty;
                    if (attributes.Length > 0)
                        name = attributes[0].Description;
                    else
                        name = Enum.GetName(enumType, value).Replace("_", " ");

                    // Exclusion compares each value's int form, so an enum value outside int range
                    // makes Convert.ToInt32 throw.
                    if (valuesToExclude == null || !valuesToExclude.Contains(Convert.ToInt32(value)))
                        list.Add(new ListItem { Value = value, Text = name });
                }
                lookupEdit.Properties.Columns.Add(new DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"));
                // Indexes 0 and 1 address the two new columns only when the column collection
                // started empty; resetDataSource clears it first.
                lookupEdit.Properties.Columns[0].Visible = false;
                lookupEdit.Properties.Columns.Add(new DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"));
                lookupEdit.Properties.Columns[1].Caption = caption;
                lookupEdit.Properties.DisplayMember = "Text";
                lookupEdit.Properties.ValueMember = "Value";
                lookupEdit.Properties.DataSource = list;
            }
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
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Text = "BaseForm";
        }

        #endregion
    }
}
