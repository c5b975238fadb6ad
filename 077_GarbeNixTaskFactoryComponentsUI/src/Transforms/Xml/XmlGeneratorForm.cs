#region Using Directives

using System;
using System.Linq;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

using GarbeNix.TaskFactory.Components.Destinations.Xml;
using GarbeNix.TaskFactory.Components.Transforms.Xml;
using GarbeNix.TaskFactory.Components.UI.Destinations.Xml;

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

            XmlDestination2Form.LoadEnumIntoComboBox(OutputEncodingComboBox, typeof(XmlTransform.OutputEncoding));
            XmlDestination2Form.LoadEnumIntoComboBox(NewLineHandlingComboBox, typeof(XmlNewLineHandling));

            XmlDestination2Form.LoadInputColumns(InputColumnsListBox, _metaData);
            LoadCustomProperties();
        }

        private void LoadCustomProperties()
        {
            RootElementTextEdit.Text = Convert.ToString(_metaData.CustomPropertyCollection["RootElementName"].Value);
            XsdMemoEdit.Text = Convert.ToString(_metaData.CustomPropertyCollection["XSD"].Value);
            OutputEncodingComboBox.SelectedItem = XmlDestination2Form.EnumValue(OutputEncodingComboBox, _metaData, "Output Encoding");
            NewLineHandlingComboBox.SelectedItem = XmlDestination2Form.EnumValue(NewLineHandlingComboBox, _metaData, "New Line Handling");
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

                XmlDestination2Form.SetMappedColumnsAsInputs(_metaData, _designTimeComponent, XsdMemoEdit.Text);

                DialogResult = DialogResult.OK;
                Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
        }

        private void XmlGeneratorForm_Load(object sender, EventArgs e)
        {
            TaskNameLabel.Text = "XML Generator Transform";
            TaskDescriptionLabel.Text = "Configure the properties below to build an XML document from the input data";
        }
    }
}
