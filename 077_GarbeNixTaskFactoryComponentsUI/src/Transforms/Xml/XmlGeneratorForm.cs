#region Using Directives

using System;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

using GarbeNix.TaskFactory.Components.Destinations.Xml;
using GarbeNix.TaskFactory.Components.Transforms.Xml;

#endregion

namespace GarbeNix.TaskFactory.Components.UI.Transforms.Xml
{
    /// <summary>
    /// Editor of the XML generator transform: the root element, the mapped XSD template (its
    /// "#lineage" values name the input columns written), the temporary buffer file and the writer
    /// settings.
    /// </summary>
    public partial class XmlGeneratorForm : BaseForm
    {
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly CManagedComponentWrapper _designTimeComponent;

        public XmlGeneratorForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            InitializeComponent();

            _metaData = metaData;
            _designTimeComponent = _metaData.Instantiate();

            LoadEnumIntoComboBox(OutputEncodingComboBox, typeof(XmlTransform.OutputEncoding));
            LoadEnumIntoComboBox(NewLineHandlingComboBox, typeof(XmlNewLineHandling));

            LoadInputColumns();
            LoadCustomProperties();
        }

        /// <summary>Lists each input's columns as the XSD maps them: "#" and the lineage ID, then the column.</summary>
        private void LoadInputColumns()
        {
            foreach (IDTSInput100 input in _metaData.InputCollection)
            {
                foreach (IDTSVirtualInputColumn100 column in input.GetVirtualInput().VirtualInputColumnCollection)
                {
                    InputColumnsListBox.Items.Add(string.Format("#{0} {1}.{2}", column.LineageID, input.Name, column.Name));
                }
            }
        }

        private static void LoadEnumIntoComboBox(ComboBoxEdit comboBox, Type enumType)
        {
            comboBox.Properties.TextEditStyle = TextEditStyles.DisableTextEditor;
            comboBox.Properties.Items.AddRange(Enum.GetValues(enumType));
            comboBox.Tag = enumType;
        }

        /// <summary>Enum properties may hold the enum or its number (as from a saved package).</summary>
        private object EnumValue(ComboBoxEdit comboBox, string propertyName)
        {
            return Enum.ToObject((Type)comboBox.Tag, Convert.ToInt32(_metaData.CustomPropertyCollection[propertyName].Value));
        }

        private void LoadCustomProperties()
        {
            RootElementTextEdit.Text = Convert.ToString(_metaData.CustomPropertyCollection["RootElementName"].Value);
            XsdMemoEdit.Text = Convert.ToString(_metaData.CustomPropertyCollection["XSD"].Value);
            OutputEncodingComboBox.SelectedItem = EnumValue(OutputEncodingComboBox, "Output Encoding");
            NewLineHandlingComboBox.SelectedItem = EnumValue(NewLineHandlingComboBox, "New Line Handling");
            PrettyFormattingCheckEdit.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Use Pretty Formatting"].Value);
            CheckCharactersCheckEdit.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Check Characters"].Value);
            OmitXmlDeclarationCheckEdit.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Omit Xml Declaration"].Value);
            NewLineOnAttributesCheckEdit.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["New Line On Attributes"].Value);
            UseTemporaryFileCheckEdit.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Use Temporary File"].Value);
            UseVariableCheckEdit.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Use Variable For Temporary File Location"].Value);
            TemporaryFileLocationTextEdit.Text = Convert.ToString(_metaData.CustomPropertyCollection["Temporary File Location"].Value);
        }

        private void OKButton_Click(object sender, EventArgs e)
        {
            try
            {
                if (XsdMemoEdit.Text.Trim().Length == 0)
                {
                    MessageBox.Show("Enter the XSD to use as a template for the XML document.\n\n");
                    return;
                }

                _metaData.CustomPropertyCollection["RootElementName"].Value = RootElementTextEdit.Text;
                _metaData.CustomPropertyCollection["XSD"].Value = XsdMemoEdit.Text;
                _metaData.CustomPropertyCollection["Output Encoding"].Value = OutputEncodingComboBox.SelectedItem;
                _metaData.CustomPropertyCollection["New Line Handling"].Value = NewLineHandlingComboBox.SelectedItem;
                _metaData.CustomPropertyCollection["Use Pretty Formatting"].Value = PrettyFormattingCheckEdit.Checked;
                _metaData.CustomPropertyCollection["Check Characters"].Value = CheckCharactersCheckEdit.Checked;
                _metaData.CustomPropertyCollection["Omit Xml Declaration"].Value = OmitXmlDeclarationCheckEdit.Checked;
                _metaData.CustomPropertyCollection["New Line On Attributes"].Value = NewLineOnAttributesCheckEdit.Checked;
                _metaData.CustomPropertyCollection["Use Temporary File"].Value = UseTemporaryFileCheckEdit.Checked;
                _metaData.CustomPropertyCollection["Use Variable For Temporary File Location"].Value = UseVariableCheckEdit.Checked;
                _metaData.CustomPropertyCollection["Temporary File Location"].Value = TemporaryFileLocationTextEdit.Text;

                SetMappedColumnsAsInputs(XsdMemoEdit.Text);

                DialogResult = DialogResult.OK;
                Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// The columns the XSD maps ("#" and the lineage ID, as the writer reads them) become read-only
        /// columns of the input that has them; the inputs' other columns are dropped.
        /// </summary>
        private void SetMappedColumnsAsInputs(string xsd)
        {
            var mapped = Regex.Matches(xsd, "#([0-9]+)").Cast<Match>().Select(m => Convert.ToInt32(m.Groups[1].Value)).ToList();
            foreach (IDTSInput100 input in _metaData.InputCollection)
            {
                var virtualInput = input.GetVirtualInput();
                var inputLineageIds = input.InputColumnCollection.Cast<IDTSInputColumn100>().Select(c => c.LineageID).ToList();
                foreach (IDTSVirtualInputColumn100 column in virtualInput.VirtualInputColumnCollection)
                {
                    bool isMapped = mapped.Contains(column.LineageID);
                    if (isMapped != inputLineageIds.Contains(column.LineageID))
                    {
                        _designTimeComponent.SetUsageType(input.ID, virtualInput, column.LineageID, isMapped ? DTSUsageType.UT_READONLY : DTSUsageType.UT_IGNORED);
                    }
                }
            }
        }

        private void XmlGeneratorForm_Load(object sender, EventArgs e)
        {
            TaskNameLabel.Text = "XML Generator Transform";
            TaskDescriptionLabel.Text = "Configure the properties below to build an XML document from the input data";
        }
    }
}
