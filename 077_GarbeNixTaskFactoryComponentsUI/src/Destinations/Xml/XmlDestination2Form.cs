#region Using Directives

using System;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

using GarbeNix.TaskFactory.Components.ColumnComparers;
using GarbeNix.TaskFactory.Components.Destinations.Xml;

#endregion

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Xml
{
    /// <summary>
    /// Editor of the XML output destination: the file connection, the mapped XSD template (its
    /// "#lineage" values name the input columns written) and the writer settings.
    /// </summary>
    public partial class XmlDestination2Form : BaseForm
    {
        private readonly Connections _connections;
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly CManagedComponentWrapper _designTimeComponent;
        private readonly IServiceProvider _serviceProvider;

        public XmlDestination2Form(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            InitializeComponent();

            _connections = connections;
            _metaData = metaData;
            _serviceProvider = serviceProvider;
            _designTimeComponent = _metaData.Instantiate();

            LoadEnumIntoComboBox(OutputEncodingComboBox, typeof(XmlDestination2.OutputEncoding));
            LoadEnumIntoComboBox(GuidSortAlgorithmComboBox, typeof(GuidColumnComparer.GuidSortAlgorithm));
            LoadEnumIntoComboBox(NewLineHandlingComboBox, typeof(XmlNewLineHandling));

            LoadInputColumns(InputColumnsListBox, _metaData);
            LoadCustomProperties();
        }

        /// <summary>Lists each input's columns as the XSD maps them: "#" and the lineage ID, then the column.</summary>
        internal static void LoadInputColumns(ListBoxControl listBox, IDTSComponentMetaData100 metaData)
        {
            foreach (IDTSInput100 input in metaData.InputCollection)
            {
                foreach (IDTSVirtualInputColumn100 column in input.GetVirtualInput().VirtualInputColumnCollection)
                {
                    listBox.Items.Add(string.Format("#{0} {1}.{2}", column.LineageID, input.Name, column.Name));
                }
            }
        }

        internal static void LoadEnumIntoComboBox(ComboBoxEdit comboBox, Type enumType)
        {
            comboBox.Properties.TextEditStyle = TextEditStyles.DisableTextEditor;
            comboBox.Properties.Items.AddRange(Enum.GetValues(enumType));
            comboBox.Tag = enumType;
        }

        /// <summary>Enum properties may hold the enum or its number (as from a saved package).</summary>
        internal static object EnumValue(ComboBoxEdit comboBox, IDTSComponentMetaData100 metaData, string propertyName)
        {
            return Enum.ToObject((Type)comboBox.Tag, Convert.ToInt32(metaData.CustomPropertyCollection[propertyName].Value));
        }

        private void LoadCustomProperties()
        {
            string connectionManagerId = GetConnectionManagerID(_metaData, "XMLFILECONNECTION");
            var connectionManager = _connections.Cast<ConnectionManager>().FirstOrDefault(c => c.ID == connectionManagerId);
            LoadFileConnectionManagers(ConnectionComboBox, _connections, connectionManager != null ? connectionManager.Name : string.Empty, false);

            XsdMemoEdit.Text = Convert.ToString(_metaData.CustomPropertyCollection["XSD"].Value);
            OutputEncodingComboBox.SelectedItem = EnumValue(OutputEncodingComboBox, _metaData, "Output Encoding");
            GuidSortAlgorithmComboBox.SelectedItem = EnumValue(GuidSortAlgorithmComboBox, _metaData, "Guid Sort Algorithm");
            NewLineHandlingComboBox.SelectedItem = EnumValue(NewLineHandlingComboBox, _metaData, "New Line Handling");
            PrettyFormattingCheckEdit.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Use Pretty Formatting"].Value);
            CheckCharactersCheckEdit.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Check Characters"].Value);
            OmitXmlDeclarationCheckEdit.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Omit Xml Declaration"].Value);
            NewLineOnAttributesCheckEdit.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["New Line On Attributes"].Value);
        }

        /// <summary>
        /// The chosen file connection; the create entry asks the designer for a new FILE connection.
        /// </summary>
        private ConnectionManager GetFileConnectionManager()
        {
            string selected = Convert.ToString(ConnectionComboBox.SelectedItem);
            if (selected == CreateLocalFileConnectionManager)
            {
                var connectionService = (IDtsConnectionService)_serviceProvider.GetService(typeof(IDtsConnectionService));
                var created = connectionService.CreateConnection("FILE");
                return created != null && created.Count > 0 ? (ConnectionManager)created[0] : null;
            }
            return string.IsNullOrEmpty(selected) || selected == SelectConnectionManager ? null : GetConnectionManagerByName(selected, _connections);
        }

        private string ValidateFormSettings()
        {
            string returnError = string.Empty;
            if (Convert.ToString(ConnectionComboBox.SelectedItem) == SelectConnectionManager)
            {
                returnError += "Select the file connection of the XML document.\n\n";
            }
            if (XsdMemoEdit.Text.Trim().Length == 0)
            {
                returnError += "Enter the XSD to use as a template for the XML document.\n\n";
            }
            return returnError;
        }

        private void OKButton_Click(object sender, EventArgs e)
        {
            try
            {
                string validationErrorMessage = ValidateFormSettings();
                if (!string.IsNullOrEmpty(validationErrorMessage))
                {
                    MessageBox.Show(validationErrorMessage);
                    return;
                }

                var connectionManager = GetFileConnectionManager();
                if (connectionManager == null)
                {
                    return;
                }
                SaveConnectionManager(connectionManager, "XMLFILECONNECTION", _metaData);

                _metaData.CustomPropertyCollection["XSD"].Value = XsdMemoEdit.Text;
                _metaData.CustomPropertyCollection["Output Encoding"].Value = OutputEncodingComboBox.SelectedItem;
                _metaData.CustomPropertyCollection["Guid Sort Algorithm"].Value = GuidSortAlgorithmComboBox.SelectedItem;
                _metaData.CustomPropertyCollection["New Line Handling"].Value = NewLineHandlingComboBox.SelectedItem;
                _metaData.CustomPropertyCollection["Use Pretty Formatting"].Value = PrettyFormattingCheckEdit.Checked;
                _metaData.CustomPropertyCollection["Check Characters"].Value = CheckCharactersCheckEdit.Checked;
                _metaData.CustomPropertyCollection["Omit Xml Declaration"].Value = OmitXmlDeclarationCheckEdit.Checked;
                _metaData.CustomPropertyCollection["New Line On Attributes"].Value = NewLineOnAttributesCheckEdit.Checked;

                SetMappedColumnsAsInputs(_metaData, _designTimeComponent, XsdMemoEdit.Text);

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
        internal static void SetMappedColumnsAsInputs(IDTSComponentMetaData100 metaData, CManagedComponentWrapper designTimeComponent, string xsd)
        {
            var mapped = Regex.Matches(xsd, "#([0-9]+)").Cast<Match>().Select(m => Convert.ToInt32(m.Groups[1].Value)).ToList();
            foreach (IDTSInput100 input in metaData.InputCollection)
            {
                var virtualInput = input.GetVirtualInput();
                var inputLineageIds = input.InputColumnCollection.Cast<IDTSInputColumn100>().Select(c => c.LineageID).ToList();
                foreach (IDTSVirtualInputColumn100 column in virtualInput.VirtualInputColumnCollection)
                {
                    bool isMapped = mapped.Contains(column.LineageID);
                    if (isMapped != inputLineageIds.Contains(column.LineageID))
                    {
                        designTimeComponent.SetUsageType(input.ID, virtualInput, column.LineageID, isMapped ? DTSUsageType.UT_READONLY : DTSUsageType.UT_IGNORED);
                    }
                }
            }
        }

        private void XmlDestination2Form_Load(object sender, EventArgs e)
        {
            TaskNameLabel.Text = "XML Output Destination";
            TaskDescriptionLabel.Text = "Configure the properties below to write the input data into an XML document";
        }
    }
}
