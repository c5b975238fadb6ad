#region Using Directives

using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

using GarbeNix.TaskFactory.Components.Transforms.Hash;

using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

#endregion

namespace GarbeNix.TaskFactory.Components.UI.Transforms.Hash
{
    /// <summary>
    /// Editor of the hash transform: the null value and separator characters, padding, and the hash
    /// output columns, each with its algorithm ("HashType") and the input columns it joins, in order
    /// ("InputIDs", e.g. "#12,#15").
    /// </summary>
    public partial class HashTransformForm : BaseForm
    {
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly CManagedComponentWrapper _designTimeComponent;
        private readonly List<OutputColumnDef> _outputColumns = new List<OutputColumnDef>();

        /// <summary>The output column shown on the right; its edits are taken back by CommitCurrent.</summary>
        private OutputColumnDef _current;

        /// <summary>While true, the output list's selection handler does nothing.</summary>
        private bool _isLoading;

        public HashTransformForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            InitializeComponent();

            _metaData = metaData;
            _designTimeComponent = _metaData.Instantiate();

            AlgorithmComboBox.Properties.TextEditStyle = TextEditStyles.DisableTextEditor;
            AlgorithmComboBox.Properties.Items.AddRange(Enum.GetValues(typeof(Hasher.HashType)).Cast<object>()
                .Where(t => (Hasher.HashType)t != Hasher.HashType.None).ToArray());
            OutputColumnsListBox.DisplayMember = "Name";
            AvailableColumnsListBox.DisplayMember = "Name";
            HashedColumnsListBox.DisplayMember = "Name";

            LoadCustomProperties();
        }

        private void LoadCustomProperties()
        {
            NullValueTextEdit.Text = GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Null Value Character", string.Empty);
            SeparatorTextEdit.Text = GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Separator Character", string.Empty);
            EnablePaddingCheckEdit.Checked = GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Enable Padding", false);

            foreach (IDTSOutputColumn100 column in _metaData.OutputCollection[0].OutputColumnCollection)
            {
                var inputIds = GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "InputIDs", string.Empty)
                    .Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                    .Select(id => Convert.ToInt32(id.Replace("#", string.Empty))).ToList();
                _outputColumns.Add(new OutputColumnDef
                {
                    Id = column.ID,
                    Name = column.Name,
                    Algorithm = (Hasher.HashType)GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "HashType", 0),
                    InputColumns = CreateInputColumnDefs(inputIds)
                });
            }

            RefreshOutputColumnsList(_outputColumns.FirstOrDefault());
        }

        /// <summary>
        /// One entry for each column of the upstream output; the selected ones carry their place in the
        /// hashed value as SortOrder.
        /// </summary>
        private List<InputColumnDef> CreateInputColumnDefs(List<int> selectedLineageIds)
        {
            return _metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection.Cast<IDTSVirtualInputColumn100>()
                .Select(v => new InputColumnDef
                {
                    LineageId = v.LineageID,
                    Name = v.Name,
                    IsSelected = selectedLineageIds.Contains(v.LineageID),
                    SortOrder = selectedLineageIds.IndexOf(v.LineageID)
                }).ToList();
        }

        private void RefreshOutputColumnsList(OutputColumnDef selected)
        {
            _isLoading = true;
            try
            {
                OutputColumnsListBox.Items.Clear();
                foreach (var column in _outputColumns.Where(c => !c.IsDeleted))
                {
                    OutputColumnsListBox.Items.Add(column);
                }
                OutputColumnsListBox.SelectedItem = selected;
            }
            finally
            {
                _isLoading = false;
            }
            ShowOutputColumn(selected);
        }

        /// <summary>
        /// Shows one output column: on the left the input columns it does not hash, in upstream order; on the
        /// right those it hashes, in the order they are joined.
        /// </summary>
        private void ShowOutputColumn(OutputColumnDef column)
        {
            _current = column;
            OutputSettingsPanel.Enabled = column != null;
            OutputNameTextEdit.Text = column != null ? column.Name : string.Empty;
            AlgorithmComboBox.SelectedItem = column != null && column.Algorithm != Hasher.HashType.None ? (object)column.Algorithm : null;
            ShowInputColumns();
        }

        private void ShowInputColumns()
        {
            AvailableColumnsListBox.Items.Clear();
            HashedColumnsListBox.Items.Clear();
            if (_current == null)
            {
                return;
            }
            foreach (var input in _current.InputColumns.Where(c => !c.IsSelected))
            {
                AvailableColumnsListBox.Items.Add(input);
            }
            foreach (var input in _current.InputColumns.Where(c => c.IsSelected).OrderBy(c => c.SortOrder))
            {
                HashedColumnsListBox.Items.Add(input);
            }
        }

        /// <summary>Takes the shown output column's name and algorithm back.</summary>
        private void CommitCurrent()
        {
            if (_current == null)
            {
                return;
            }
            _current.Name = OutputNameTextEdit.Text.Trim();
            _current.Algorithm = AlgorithmComboBox.SelectedItem is Hasher.HashType algorithm ? algorithm : Hasher.HashType.None;
        }

        /// <summary>The selected available input column is hashed after those already hashed.</summary>
        private void AddInputButton_Click(object sender, EventArgs e)
        {
            var input = AvailableColumnsListBox.SelectedItem as InputColumnDef;
            if (_current == null || input == null)
            {
                return;
            }
            input.SortOrder = _current.InputColumns.Where(c => c.IsSelected).Select(c => c.SortOrder + 1).DefaultIfEmpty(0).Max();
            input.IsSelected = true;
            ShowInputColumns();
        }

        private void RemoveInputButton_Click(object sender, EventArgs e)
        {
            var input = HashedColumnsListBox.SelectedItem as InputColumnDef;
            if (_current == null || input == null)
            {
                return;
            }
            input.IsSelected = false;
            input.SortOrder = -1;
            ShowInputColumns();
        }

        private void OutputColumnsListBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (_isLoading)
            {
                return;
            }
            CommitCurrent();
            ShowOutputColumn(OutputColumnsListBox.SelectedItem as OutputColumnDef);
        }

        private void AddOutputButton_Click(object sender, EventArgs e)
        {
            CommitCurrent();
            var column = new OutputColumnDef
            {
                Name = "Hash" + (_outputColumns.Count(c => !c.IsDeleted) + 1),
                Algorithm = Hasher.HashType.Md5,
                InputColumns = CreateInputColumnDefs(new List<int>())
            };
            _outputColumns.Add(column);
            RefreshOutputColumnsList(column);
        }

        private void RemoveOutputButton_Click(object sender, EventArgs e)
        {
            if (_current == null)
            {
                return;
            }
            // A column not yet saved is simply dropped; a saved one is removed from the output on OK.
            if (_current.Id == 0)
            {
                _outputColumns.Remove(_current);
            }
            else
            {
                _current.IsDeleted = true;
            }
            _current = null;
            RefreshOutputColumnsList(_outputColumns.FirstOrDefault(c => !c.IsDeleted));
        }

        /// <summary>
        /// Each output column needs a unique name, an algorithm and at least one input column, as the
        /// transform rejects a column without HashType or InputIDs.
        /// </summary>
        private string ValidateFormSettings()
        {
            string returnError = string.Empty;
            var columns = _outputColumns.Where(c => !c.IsDeleted).ToList();
            foreach (var column in columns)
            {
                if (column.Name.Length == 0)
                {
                    returnError += "Enter a name for each output column.\n\n";
                }
                else if (columns.Count(c => c.Name == column.Name) > 1)
                {
                    returnError += string.Format("The output column name '{0}' is used more than once.\n\n", column.Name);
                }
                if (column.Algorithm == Hasher.HashType.None)
                {
                    returnError += string.Format("Select a hash algorithm for the output column '{0}'.\n\n", column.Name);
                }
                if (!column.InputColumns.Any(c => c.IsSelected))
                {
                    returnError += string.Format("Select the input columns to hash for the output column '{0}'.\n\n", column.Name);
                }
            }
            return returnError;
        }

        private void OKButton_Click(object sender, EventArgs e)
        {
            try
            {
                CommitCurrent();
                string validationErrorMessage = ValidateFormSettings();
                if (!string.IsNullOrEmpty(validationErrorMessage))
                {
                    MessageBox.Show(validationErrorMessage);
                    return;
                }

                _metaData.CustomPropertyCollection["Null Value Character"].Value = NullValueTextEdit.Text;
                _metaData.CustomPropertyCollection["Separator Character"].Value = SeparatorTextEdit.Text;
                _metaData.CustomPropertyCollection["Enable Padding"].Value = EnablePaddingCheckEdit.Checked;

                var output = _metaData.OutputCollection[0];
                foreach (var column in _outputColumns.Where(c => c.IsDeleted))
                {
                    output.OutputColumnCollection.RemoveObjectByID(column.Id);
                }

                var lineageIds = new List<int>();
                foreach (var column in _outputColumns.Where(c => !c.IsDeleted))
                {
                    var outputColumn = column.Id != 0 ? output.OutputColumnCollection.GetObjectByID(column.Id) : output.OutputColumnCollection.New();
                    outputColumn.Name = column.Name;
                    // The hash is written as hex text, two characters a byte, so its length is that
                    // of the hash of an empty value.
                    outputColumn.SetDataTypeProperties(DataType.DT_STR, new Hasher(column.Algorithm).CreateHash(new byte[0], 0).Length, 0, 0, 1252);

                    var hashed = column.InputColumns.Where(c => c.IsSelected).OrderBy(c => c.SortOrder).Select(c => c.LineageId).ToList();
                    CreateCustomPropertyInCollection(outputColumn.CustomPropertyCollection, "HashType", "The hash algorithm.", 0, string.Empty, false).Value = (int)column.Algorithm;
                    CreateCustomPropertyInCollection(outputColumn.CustomPropertyCollection, "InputIDs", "The lineage IDs of the hashed input columns, in order.", string.Empty, string.Empty, false).Value =
                        string.Join(",", hashed.Select(id => "#" + id));
                    lineageIds.AddRange(hashed);
                }

                // The hashed columns are read-only inputs; every other input column is dropped.
                var input = _metaData.InputCollection[0];
                var virtualInput = input.GetVirtualInput();
                var inputLineageIds = input.InputColumnCollection.Cast<IDTSInputColumn100>().Select(c => c.LineageID).ToList();
                foreach (var lineageId in lineageIds.Distinct().Where(id => !inputLineageIds.Contains(id)))
                {
                    _designTimeComponent.SetUsageType(input.ID, virtualInput, lineageId, DTSUsageType.UT_READONLY);
                }
                foreach (var lineageId in inputLineageIds.Where(id => !lineageIds.Contains(id)))
                {
                    _designTimeComponent.SetUsageType(input.ID, virtualInput, lineageId, DTSUsageType.UT_IGNORED);
                }

                DialogResult = DialogResult.OK;
                Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
        }

        private void HashTransformForm_Load(object sender, EventArgs e)
        {
            TaskNameLabel.Text = "Hash Transform";
            TaskDescriptionLabel.Text = "Configure the output columns below and the input columns each one hashes";
        }
    }
}
