namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels
{
    #region Namespaces

    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;
    using GarbeNix.TaskFactory.Models;
    using GarbeNix.TaskFactory.Components.Transforms.PackData;
    using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Messages;
    using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.TemplateGenerators;
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Forms;
    using System.Windows.Input;

    #endregion

    /// <summary>
    /// View model for the pack-data dialog. It reads the inputs, mappings, packed column and
    /// template from the component metadata when it is built, and writes them back only in Save.
    /// </summary>
    public class PackDataTransformViewModel : TfViewModelBase
    {
        #region Constructor

        /// <summary>
        /// The metadata must be non-null, because it is used right away to instantiate the
        /// design-time component. Only templateChanged is checked up front.
        /// </summary>
        public PackDataTransformViewModel(IDTSComponentMetaData100 metaData, ITfDialogService dialogService, DtsSurfaceMappingControlViewModel surfaceViewModel, TemplateChanged templateChanged)
        {
            if (templateChanged == null)
            {
                throw new ArgumentNullException("templateChanged");
            }

            _metaData = metaData;
            _dialogService = dialogService;
            _surfaceViewModel = surfaceViewModel;
            _templateChanged = templateChanged;
            // All usage-type changes in SaveInputMappings go through this design-time wrapper, so
            // they follow the component's own rules for input columns.
            _designTimeComponent = metaData.Instantiate();

            // Allow events
            Messenger.Default.Register<TemplateCreateOptionsDefinedMessage>(this, OnTemplateOptionsDefined);

            SaveCommand = new RelayCommand(Save);
            AddMappingCommand = new RelayCommand(AddMapping);
            // The remove command is enabled only after MappingItemChanged has recorded a
            // selection.
            RemoveMappingCommand = new RelayCommand<object>(RemoveMapping, x => CurrentlySelectedMapping != null);
            TestTemplateCommand = new RelayCommand(ExecuteTestTemplate);
            GenerateTemplateCommand = new RelayCommand(GenerateTemplate);

            // Build from metadata Inputs list
            _inputs = BuildInputsList();

            // Now that inputs have been build, get Main Input
            _mainInput = GetMainInput();

            // Packed column
            var pc = GetPackedColumn();
            _packedColumnName = pc.Name;
            _packedColumnDataType = pc.DataType;

            _addMappingContent = "Add Mapping";

            // Saved template
            _template = MetadataHelpers.GetCustomPropertyValueInCollection(metaData.CustomPropertyCollection, "Pack Data Template", string.Empty);
            // The format is stored as a number and cast straight to the enum. A missing property
            // gives 0, the first enum value.
            _templateType = (PackDataTransform.TemplateTypeEnum)MetadataHelpers.GetCustomPropertyValueInCollection(metaData.CustomPropertyCollection, "Pack Data Template Format", 0);

            // Get mappings
            _mappings = BuildInputMappingsFromMetadata();
        }

        // Build InputMapping list from metadata xml
        private ObservableCollection<InputMapping> BuildInputMappingsFromMetadata()
        {
            var result = new ObservableCollection<InputMapping>();

            foreach (IDTSInput100 input in _metaData.InputCollection)
            {
                foreach (IDTSInputColumn100 inputColumn in input.InputColumnCollection)
                {
                    // Look through all the custom properties for the line item
                    // Notice that all input columns that have a ParentColumn property are the child, all other are the parent. 
                    var cp = MetadataHelpers.GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "ParentColumn");

                    // Only child columns carry ParentColumn. Parent columns and main-input columns
                    // are skipped here.
                    if (cp == null || string.IsNullOrEmpty(cp.Value.ToString()))
                        continue;

                    // The value has the form "InputName.#LineageId", as written by
                    // SaveInputMappings. For example, "Orders.#123" gives the parent input
                    // "Orders" and lineage id 123. An input name containing a '.' would split in
                    // the wrong place.
                    var values = cp.Value.ToString().Split(new[] { '.' });
                    var parentInputName = values[0];

                    // Convert.ToInt32 throws if the part after the dot is not a number. Nothing
                    // here catches that, so the constructor fails.
                    var inputColumnLineageId = Convert.ToInt32(values[1].Replace("#", string.Empty));

                    // Find Parent input object
                    var parentInput = GetInputByName(parentInputName);

                    if (parentInput == null)
                        continue;

                    // This will either be an existing input mapping object OR it will be a new input mapping object 
                    var itemWasAdded = false;
                    // Child columns from the same parent/child pair of inputs are grouped into a
                    // single InputMapping.
                    var mappingObject = result.FirstOrDefault(x => x.Parent != null && x.Child != null && x.Parent.ID == parentInput.ID && x.Child.ID == input.ID);

                    if (mappingObject == null)
                    {

                        // These can be null when an input is detached, because _inputs holds only
                        // attached inputs.
                        var parentInputObject = _inputs.FirstOrDefault(x => x.Name == parentInput.Name);
                        var childInputObject = _inputs.FirstOrDefault(x => x.Name == input.Name);

                        mappingObject = new InputMapping(parentInputObject, childInputObject, new ObservableCollection<InputColumnMapping>());
                        itemWasAdded = true;
                    }


                    IDTSInputColumn100 parentInputColumn = null;

                    try
                    {
                        // A lineage id that no longer exists on the parent input is swallowed
                        // here. The column then drops out of the mappings instead of breaking the
                        // dialog.
                        parentInputColumn = parentInput.InputColumnCollection.GetInputColumnByLineageID(inputColumnLineageId);
                    }
                    catch
                    {
                    }

                    // This happens after the mapping object is created, so a new object whose
                    // first column is missing is never added to the result.
                    if (parentInputColumn == null)
                        continue;

                    var list = mappingObject.MappingsList ?? new ObservableCollection<InputColumnMapping>();

                    var mapping = new InputColumnMapping(new InputColumn(parentInputColumn), new InputColumn(inputColumn));
                    list.Add(mapping);
                    mappingObject.MappingsList = list;

                    if (itemWasAdded)
                    {
                        // The object is added only once, on the first column that creates it.
                        // Later columns reach it through the lookup above, which searches this
                        // result.
                        result.Add(mappingObject);
                    }
                }
            }

            return result;
        }

        // This is the message in the text box to the right or below the mapping surface
        // that says "Add Mapping" and when a mapping item is selected, it changes to "Update Mapping"
        public string AddMappingContent
        {
            get { return _addMappingContent; }
            set { _addMappingContent = value; RaisePropertyChanged("AddMappingContent"); }
        }

        #endregion

        #region Mappings

        private void RemoveMapping(object mapping)
        {
            // Type of mapping item could be a child column mapping object (if one mapping was selected) OR a parent/child mapping object (if all mappings are being requested to be removed)
            var columnMapping = mapping as InputColumnMapping;
            if (columnMapping == null)
            {
                var inputMapping = mapping as InputMapping;
                if (inputMapping == null)
                    return;

                // Removing an InputMapping drops every column mapping for that parent/child pair
                // in one step.
                if (_dialogService.ShowMessage("Are you sure you want to delete all column mappings for these inputs?", "Are you sure?", MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    _mappings.Remove(inputMapping);
                }

            }
            else
            {
                if (_dialogService.ShowMessage("Are you sure you want to delete this column mapping?", "Are you sure?", MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    // Reference equality finds the InputMapping that owns the selected column
                    // mapping.
                    var m = _mappings.FirstOrDefault(x => x.MappingsList.Any(y => y == mapping));
                    if (m != null)
                    {
                        m.MappingsList.Remove(columnMapping);
                    }
                }
            }

            // Reassigning the same collection raises PropertyChanged, so the bound view refreshes.
            InputMappings = _mappings;
        }

        private void AddMapping()
        {
            // Surface can only have two inputs at a time and these must be passed in parent then child order

            // Get parent and child 

            if (_childInput == null)
            {
                // The checks run in order: child, then parent, then self-reference. The user sees
                // only the first problem found.
                _dialogService.ShowMessage("Please select a child input.", "Child input missing");
                return;
            }

            if (_parentInput == null)
            {
                _dialogService.ShowMessage("Please select a parent input.", "Parent input missing");
                return;
            }

            if (_parentInput == _childInput)
            {
                _dialogService.ShowMessage("You have chosen the same input for the parent and child. You cannot have a self-referencing relationship", "Child and Parent are the same");
                return;
            }

            // Now transform from view model types to model types
            var mappings = ConvertToInputColumnMappings(_surfaceViewModel.GetMappingList());

            if (mappings == null)
                return;

            // Determine if the InputMapping object exists for the parent / child 
            var mappingObject = FindInputColumnMappingObject(_parentInput.ID, _childInput.ID);

            // An existing mapping for the same pair is removed and added again with the new
            // columns. This replaces its contents instead of merging them, and moves it to the end
            // of the list.
            if (mappingObject == null)
            {
                // Create a new mapping object
                mappingObject = new InputMapping(_childInput, _parentInput, mappings);
            }
            else
            {
                // Remove existing column mappings
                _mappings.Remove(mappingObject);
            }

            // Update the model on the edit or new mapping
            mappingObject.Child = _childInput;
            mappingObject.Parent = _parentInput;
            mappingObject.MappingsList = mappings;

            // Add the new mapping object 
            _mappings.Add(mappingObject);

            InputMappings = _mappings;

            // After an add, the button switches to update mode until the surface is refreshed for
            // a new pair.
            AddMappingContent = "Update";
        }

        // Convert from view model INputColumnMapping list to model INputColumnMappin glist
        private ObservableCollection<InputColumnMapping> ConvertToInputColumnMappings(ZENMEFEN.TaskFactory.DimensionMerge.DtsMappingSurfaceControlWrapper.MappingList getMappingList)
        {
            // FirstColumnInformation is the parent side and SecondColumnInformation is the child
            // side. SaveInputMappings reads FirstColumn as parent and SecondColumn as child.
            return new ObservableCollection<InputColumnMapping>(getMappingList.Select(mapping => new InputColumnMapping(new InputColumn
            {
                DataType = mapping.FirstColumnInformation.DataType,
                Name = mapping.FirstColumnInformation.Name,
                LineageID = mapping.FirstColumnInformation.LineageID
            }, new InputColumn
            {
                DataType = mapping.SecondColumnInformation.DataType,
                Name = mapping.SecondColumnInformation.Name,
                LineageID = mapping.SecondColumnInformation.LineageID
            })).ToList());
        }

        // Does a mapping of this parent child id set exist? The parent is the one used for looking up the value and the child is the one being looked up.
        private InputMapping FindInputColumnMappingObject(int parentId, int childId)
        {
            // The pair is directional. (A, B) and (B, A) are different mappings.
            return _mappings.Where(a => a.Parent.ID == parentId && a.Child.ID == childId).FirstOrDefault();
        }

        #endregion

        #region Save 

        private void Save()
        {
            try
            {
                // Validate 
                var result = Validate();
                // Nothing is written to metadata unless validation passes.
                if (!string.IsNullOrEmpty(result))
                {
                    _dialogService.ShowMessage(result, "Validation Failed");
                    return;
                }

                // Get current main input. 
                var currentMainInput = _metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Any(y => y.Name == "Is Main Input"));

                // Clear properties from last saved run 
                ClearInputProperties();

                // Set Packed Data Column
                var input = GetInputByName(MainInput.Name);

                // The user is changing the main input so remove outputs, save the main input and add new outputs based on the new main input. Current outputs at this stage will be based the 
                // cached list of columns we have since we clear all lineage ids later in this flow.

                // We never delete output columns so there will likely be a column that exists on the data flow the user no longer has (and is removed).
                if (currentMainInput != null && currentMainInput.Name != input.Name)
                {
                    // Cleanup outputs. 
                    _metaData.OutputCollection[0].OutputColumnCollection.RemoveAll();

                    // Create new outputs from the new main input.
                    CreateOutputColumnsFromInput(input);
                }

                // The marker is found by name alone. Its value is not read by GetMainInput or by
                // the search above.
                MetadataHelpers.CreateCustomPropertyInCollection(input.CustomPropertyCollection, "Is Main Input", "Is the main input for packed column", true, string.Empty, true);

                // Handle packed output column. 
                SetPackedOutputColumn();

                // Process inputs mapping - the code below resets the lineage ids on input columns
                SaveInputMappings();

                // Save template 
                _metaData.CustomPropertyCollection["Pack Data Template"].Value = Template;
                // Direct indexing assumes both template properties already exist on the component.
                // A missing one throws into the catch below.
                _metaData.CustomPropertyCollection["Pack Data Template Format"].Value = TemplateFormat;

                // Unregister event
                Messenger.Default.Unregister<TemplateCreateOptionsDefinedMessage>(this, OnTemplateOptionsDefined);

                // close the user interface - there is a listener for this event
                RequestClose(this, EventArgs.Empty);
            }
            catch (Exception ex)
            {
                // Any failure after ClearInputProperties leaves the metadata partly rewritten. The
                // dialog stays open with the error shown.
                _dialogService.ShowErrorMessage(ex.Message, "Error Occurred");
            }
        }

        // Set Output Colunn that is the packed Column. This column contains the data.
        private void SetPackedOutputColumn()
        {
            // The packed column is recognised by the presence of the "Is Packed Data Column"
            // property, not by its name.
            var packedOutputColumn = FindPackedOutputColumn();

            if (packedOutputColumn != null)
            {
                // Existing column - update 
                packedOutputColumn.Name = PackedColumnName;

                var length = 0;
                var codePage = 0;

                // Length and code page depend on the type. DT_WSTR gets 4000, DT_STR gets 8000,
                // DT_TEXT gets code page 1252, and DT_NTEXT keeps 0 and 0.
                switch (PackedColumnDataType)
                {
                    case DataType.DT_WSTR:
                        length = 4000;
                        break;
                    case DataType.DT_STR:
                        length = 8000;
                        break;
                    case DataType.DT_TEXT:
                        codePage = 1252;
                        break;
                }

                packedOutputColumn.SetDataTypeProperties(PackedColumnDataType, length, 0, 0, codePage);
                return;
            }

            // Create the packed column
            CreatePackedOutputColumn(_metaData.OutputCollection[0]);
            SetPackedOutputColumn();
        }

        // Loop over mappings and add them as custom props.
        private void SaveInputMappings()
        {
            if (_mappings == null)
            {
                return;
            }

            foreach (var mapping in _mappings)
            {
                // Find parent and child inputs 

                // Parent
                var uiParentInput = GetInputByName(mapping.Parent.Name);
                // GetInputByName returns null for a name no longer in the metadata, which would
                // throw here.
                var uiParentVirtualInput = uiParentInput.GetVirtualInput();

                // Child 
                var uiChildInput = GetInputByName(mapping.Child.Name);
                var uiChildVirtualInput = uiChildInput.GetVirtualInput();

                foreach (var m in mapping.MappingsList)
                {
                    // The lineage ids come from the mapping surface, so they have to be visible as
                    // virtual columns on these inputs.
                    var vcpp = uiChildVirtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(m.SecondColumn.LineageID);
                    var vpp = uiParentVirtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(m.FirstColumn.LineageID);

                    // Marking both columns read-only makes them input columns, so their lineage
                    // ids are available at run time.
                    var cp = _designTimeComponent.SetUsageType(uiChildInput.ID, uiChildVirtualInput, vcpp.LineageID, DTSUsageType.UT_READONLY);
                    var pp = _designTimeComponent.SetUsageType(uiParentInput.ID, uiParentVirtualInput, vpp.LineageID, DTSUsageType.UT_READONLY);

                    // Now build output columns based on UI inputs
                    var p = MetadataHelpers.CreateCustomPropertyInCollection(cp.CustomPropertyCollection
                        , "ParentColumn", "The related parent column for this column."
                        , string.Format("{0}.#{1}", uiParentInput.Name, pp.LineageID), string.Empty, true);

                    // With ContainsID set, the "#id" reference is kept up to date by the pipeline
                    // when lineage ids change.
                    p.ContainsID = true;
                    p.Value = string.Format("{0}.#{1}", uiParentInput.Name, pp.LineageID);
                }
            }
        }

        #region Create Columns

        // Copies columns from input to the component's output collection. Adds an extra packed column to output.
        private void CreateOutputColumnsFromInput(IDTSInput100 input)
        {
            var output = _metaData.OutputCollection[0];

            // each output column should have attached metadata. 

            // copy input columns to output columns
            foreach (IDTSInputColumn100 column in input.InputColumnCollection)
            {
                // Output columns copy name and type properties from the main input's columns. Each
                // one records its source lineage id.
                var outputColumn = output.OutputColumnCollection.New();
                outputColumn.Name = column.Name;
                outputColumn.SetDataTypeProperties(column.DataType, column.Length, column.Precision, column.Scale, column.CodePage);

                // custom mapping property 
                var mapProp = MetadataHelpers.CreateCustomPropertyInCollection(outputColumn.CustomPropertyCollection, "Input Column Lineage Id", string.Empty,
                    string.Format(CultureInfo.InvariantCulture, "#{0}", column.LineageID), string.Empty, false);

                // The value is set again after creation, together with ContainsID, so the "#id"
                // reference is tracked.
                mapProp.Value = string.Format(CultureInfo.InvariantCulture, "#{0}", column.LineageID);
                mapProp.ContainsID = true;
            }

            // create packed output column as well
            CreatePackedOutputColumn(output);
        }

        private void CreatePackedOutputColumn(IDTSOutput100 output)
        {
            var outputColumn = output.OutputColumnCollection.New();
            outputColumn.Name = "PackedColumn";
            // DT_NTEXT needs length, precision, scale and code page all set to 0.
            outputColumn.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);

            var newCustomPropertyCollection = outputColumn.CustomPropertyCollection.New();
            newCustomPropertyCollection.Name = "Is Packed Data Column";
            newCustomPropertyCollection.Value = true;
        }

        // Find output column that is the packed column with data 
        private IDTSOutputColumn100 FindPackedOutputColumn()
        {
            return _metaData.OutputCollection[0].OutputColumnCollection.OfType<IDTSOutputColumn100>()
                .FirstOrDefault(
                    x => x.CustomPropertyCollection.OfType<IDTSCustomProperty100>()
                        .Any(y => y.Name == "Is Packed Data Column"));
        }

        #endregion

        #region Clear Properties

        /// <summary>
        /// Every input is cleared, including detached ones, not only those shown in _inputs.
        /// </summary>
        private void ClearInputProperties()
        {
            foreach (IDTSInput100 input in _metaData.InputCollection)
            {
                input.CustomPropertyCollection.RemoveAll();
                ClearInputColumnProperties(input);
            }
        }

        private void ClearInputColumnProperties(IDTSInput100 input)
        {
            foreach (IDTSInputColumn100 column in input.InputColumnCollection)
            {
                column.CustomPropertyCollection.RemoveAll();
            }
        }

        #endregion

        #endregion

        #region Validation

        private string Validate()
        {
            var strValidate = string.Empty;

            // Is a main input set?
            if (MainInput == null)
            {
                // This returns early, because the checks below use MainInput.
                strValidate += "Main input is not set. Set the Main Input in the Template tab." + '\n';
                return strValidate;
            }

            // Check template 
            if (string.IsNullOrEmpty(Template))
            {
                strValidate += "A template hasn't been defined. Create a template for packed data in the Template tab." + '\n';
            }

            // Packed column 
            if (string.IsNullOrEmpty(PackedColumnName))
            {
                strValidate += "The Packed Column name has not been defined. Please enter a name for the Packed Column in the Template tab." + '\n';
            }

            // There are more than one attached inputs and no mappings
            if (_metaData.InputCollection.OfType<IDTSInput100>().Count(x => x.IsAttached) > 1)
            {
                if (_mappings == null || _mappings.Count == 0)
                {
                    strValidate += "There are no Relationships defined. You must define at least one parent to child relationship in the Relationship tab." + '\n';
                    return strValidate;
                }
            }

            // Check if main input is also defined as a child input. This is not allowed
            if (_mappings.Any(mapping => mapping.Child == MainInput))
            {
                strValidate += string.Format("Input '{0}' is defined as the Main Input and is defined as a Child input in the Relationship tab. The Main input cannot be a child input." + '\n', MainInput.Name);
            }

            return strValidate;
        }

        #endregion

        #region Properties

        // Mappings
        private ObservableCollection<InputMapping> _mappings = new ObservableCollection<InputMapping>();
        public ObservableCollection<InputMapping> InputMappings
        {
            get { return _mappings; }
            private set
            {
                _mappings = value;
                RaisePropertyChanged<ObservableCollection<InputMapping>>(() => InputMappings);
            }
        }

        // The template to render the packed data string
        private string _template = string.Empty;
        public string Template
        {
            get { return _template; }
            set
            {
                _template = value;
                RaisePropertyChanged<string>(() => Template);
            }
        }

        // Column name for packed column
        private string _packedColumnName = string.Empty;
        public string PackedColumnName
        {
            get { return _packedColumnName; }
            set
            {
                _packedColumnName = value;
                RaisePropertyChanged<string>(() => PackedColumnName);
            }
        }

        // Currently selected mapping item
        private object CurrentlySelectedMapping
        {
            get;
            set;
        }


        // Parses and returns output column of packed column
        private GarbeNix.TaskFactory.Models.OutputColumn GetPackedColumn()
        {
            // Find output column 
            var output = _metaData.OutputCollection[0].OutputColumnCollection.OfType<IDTSOutputColumn100>()
                .FirstOrDefault(
                    x => x.CustomPropertyCollection.OfType<IDTSCustomProperty100>()
                        .Any(y => y.Name == "Is Packed Data Column"));

            if (output != null)
            {
                return new GarbeNix.TaskFactory.Models.OutputColumn { Name = output.Name, LineageID = output.LineageID, Length = output.Length, DataType = output.DataType };
            }

            // These defaults match what CreatePackedOutputColumn will produce when the column does
            // not exist yet.
            return new GarbeNix.TaskFactory.Models.OutputColumn { Name = "PackedColumn", LineageID = 0, Length = 0, DataType = DataType.DT_NTEXT };
        }

        // Parses inputns found in collection and sets the main input to the one with the IsMainInput property
        private Input GetMainInput()
        {
            // The above code loads the Inputs collection with all columns and the main input. Set the MainInput object to the one
            // in this collection. 
            return _inputs.FirstOrDefault(x => x.Properties.Any(y => y.Name == "Is Main Input"));
        }

        // Parent column property. This is a property not a method!
        private Input _parentInput;
        public Input ParentInput
        {
            get { return _parentInput; }
            set
            {
                _parentInput = value;
                RaisePropertyChanged<Input>(() => ParentInput);

                // Refresh the mapping surface
                RefreshMappingSurface();
            }
        }

        // Get input from MetaData  object
        private IDTSInput100 GetInputByName(string name)
        {
            return _metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.Name == name);
        }

        /// <summary>
        /// When set, RefreshMappingSurface is skipped. This stops the ParentInput and ChildInput
        /// setters from wiping a surface that MappingItemChanged has just filled.
        /// </summary>
        private bool _dontRefresh;

        // Refresh mapping surface based on new parent and child input selections
        // Use metadata as the only visible source of truth. 
        private void RefreshMappingSurface()
        {
            if (_dontRefresh) return;

            if (_parentInput == null || _childInput == null)
                return;

            var uiParentInput = GetInputByName(_parentInput.Name);
            var uiChildInput = GetInputByName(_childInput.Name);

            // Always clear the mappings. 
            _surfaceViewModel.InitializeView(_parentInput.Name
                    , new ZENMEFEN.TaskFactory.DimensionMerge.ColumnInformationList(uiParentInput.GetVirtualInput().VirtualInputColumnCollection)
                    , _childInput.Name
                    , new ZENMEFEN.TaskFactory.DimensionMerge.ColumnInformationList(uiChildInput.GetVirtualInput().VirtualInputColumnCollection)
                    , new ZENMEFEN.TaskFactory.DimensionMerge.DtsMappingSurfaceControlWrapper.MappingList()); // Always pass a new empty list of mappings

            AddMappingContent = "Add Mapping";
        }

        // Child input property. This is a property not a method!
        private Input _childInput;
        public Input ChildInput
        {
            get { return _childInput; }
            set
            {
                _childInput = value;
                RaisePropertyChanged<Input>(() => ChildInput);
                // Refresh the mapping surface
                RefreshMappingSurface();
            }
        }

        public DataType PackedColumnDataType
        {
            get { return _packedColumnDataType; }
            set
            {
                _packedColumnDataType = value;
                RaisePropertyChanged(() => PackedColumnDataType);
            }
        }

        // Text to test the Template after it is modified using the code option
        private string _textText = string.Empty;
        public string TestText
        {
            get { return _textText; }
            set
            {
                _textText = value;
                RaisePropertyChanged<string>(() => TestText);
            }
        }

        // Enum values for the template type
        private List<ListItem> _templateTypes;
        public List<ListItem> TemplateTypes
        {
            get
            {
                if (_templateTypes == null)
                    _templateTypes = GetListOfItemsFromEnum(typeof(PackDataTransform.TemplateTypeEnum), null);

                return _templateTypes;
            }
        }

        // Selected template type
        private PackDataTransform.TemplateTypeEnum _templateType;
        public PackDataTransform.TemplateTypeEnum TemplateFormat
        {
            get { return _templateType; }
            set
            {
                _templateType = value;
                RaisePropertyChanged<PackDataTransform.TemplateTypeEnum>(() => TemplateFormat);
            }
        }

        // Handle the message when the user chooses to generate a set of templates
        private void OnTemplateOptionsDefined(TemplateCreateOptionsDefinedMessage message)
        {
            var generator = TemplateGeneratorFactory.GetTemplateGenerator(message.Type, message.Options);
            // The generator receives a copy of the mappings list, so it cannot change the bound
            // collection.
            _template = generator.GenerateTemplate(_metaData, MainInput, new List<InputMapping>(InputMappings));

            // The backing field is written directly, so no PropertyChanged is raised for Template.
            // The callback is how the view learns about the new text.
            _templateChanged(_template);
        }

        // Create template generator using the given type and options and generate a template
        public void GenerateTemplate(PackDataTransform.TemplateTypeEnum type, Dictionary<string, object> options)
        {
            var generator = TemplateGeneratorFactory.GetTemplateGenerator(type, options);
            _template = generator.GenerateTemplate(_metaData, MainInput, new List<InputMapping>(InputMappings));

            _templateChanged(_template);
        }

        #region DataTypes combobox

        public List<DataType> PackedColumnDataTypes
        {
            get
            {
                // Only these two types are offered, even though SetPackedOutputColumn also handles
                // DT_WSTR and DT_STR.
                var result = new List<DataType>
                {
                    DataType.DT_NTEXT,
                    DataType.DT_TEXT
                };

                return result;
            }
        }

        #endregion

        #region Inputs Combobox

        // Build the InputList collection
        private ObservableCollection<Input> BuildInputsList()
        {
            _inputs = new ObservableCollection<Input>();

            // Detached inputs are left out. They cannot be chosen as main, parent or child input.
            var metadataInputs = _metaData.InputCollection.OfType<IDTSInput100>().Where(x => x.IsAttached);
            foreach (var item in metadataInputs)
            {
                var i = new Input
                {
                    Name = item.Name,
                    ID = item.ID,
                    IsSorted = item.IsSorted
                };

                foreach (IDTSCustomProperty100 itemProp in item.CustomPropertyCollection)
                {
                    i.Properties.Add(new CustomProperty
                    {
                        Name = itemProp.Name,
                        Value = itemProp.Value
                    });
                }

                foreach (IDTSInputColumn100 itemCol in item.InputColumnCollection)
                {
                    var c = new InputColumn
                    {
                        Name = itemCol.Name,
                        LineageID = itemCol.LineageID,
                        DataType = itemCol.DataType,
                        Length = itemCol.Length,
                        SortKeyPosition = itemCol.SortKeyPosition,
                        ParentInput = i
                    };

                    i.InputColumns.Add(c);
                }
                _inputs.Add(i);
            }


            return _inputs;
        }

        // The main input
        private Input _mainInput;
        public Input MainInput
        {
            get { return _mainInput; }
            set
            {
                _mainInput = value;
                RaisePropertyChanged<Input>(() => MainInput);
            }
        }

        // Whether the main input is set
        public bool IsMainInputSet
        {
            get { return _mainInput != null; }
        }

        private ObservableCollection<Input> _inputs;
        public ObservableCollection<Input> Inputs
        {
            get { return _inputs; }
        }

        #endregion

        #region Test Template

        public RelayCommand TestTemplateCommand { get; private set; }

        // Perform work to test the string template.
        private void ExecuteTestTemplate()
        {
            try
            {
                // Do not allow testing until a template is created
                if (string.IsNullOrEmpty(Template))
                {
                    _dialogService.ShowMessage("You must create a template.", "Create Template");
                    return;
                }

                // The rule is the same as in Validate. With a single input, testing needs no
                // relationships.
                if (InputMappings.Any() == false && Inputs.Count() > 1)
                {
                    _dialogService.ShowMessage("You must create relationships before testing the template.", "Create Relationships");
                    return;
                }

                var test = new TemplateTester(Inputs, InputMappings);
                TestText = test.BuildTestTemplate(Template);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format("An error occurred while processing the template. Error was '{0}", ex.Message), "Error");
            }

        }

        #endregion

        #region Create Template

        public RelayCommand GenerateTemplateCommand { get; private set; }

        private void GenerateTemplate()
        {
            // The template is generated only after a listener replies with
            // TemplateCreateOptionsDefinedMessage, which OnTemplateOptionsDefined handles.
            Messenger.Default.Send(new TemplateCreateRequestMessage(TemplateFormat));
        }

        #endregion

        #region Commands

        public RelayCommand SaveCommand { get; private set; }

        // The mapping can be an InputColumnMapping object or an InputMapping object
        internal void MappingItemChanged(object mapping)
        {
            if (mapping == null)
            {
                return;
            }

            // This is always true when we get to this code
            CurrentlySelectedMapping = mapping;

            InputMapping incomingMapping;

            var incomingColumnMapping = mapping as InputColumnMapping;

            if (incomingColumnMapping == null)
            {
                //List box selection is the parent object (InputMapping)

                incomingMapping = mapping as InputMapping;

                if (incomingMapping == null)
                {
                    return;
                }
            }
            else
            {
                //List box is the edit table (InputColumnMapping)
                //NOTE: the controls list is the edit table for the user to see and edit; where as the viewmodel holds
                //the actual data (ie. the mappings list object)

                incomingMapping = _mappings.FirstOrDefault(x => x.MappingsList.Any(y => y == incomingColumnMapping));

                if (incomingMapping == null)
                {
                    return;
                }
            }

            // This is the surface viewmodel (it contains several controls of its own)
            _surfaceViewModel.RefreshMappingSurface(incomingMapping);

            AddMappingContent = "Update Mapping";

            // The inputs are set with refresh suppressed. Otherwise the setters would reset the
            // surface that was just loaded to an empty mapping list.
            _dontRefresh = true;

            ParentInput = incomingMapping.Parent;
            ChildInput = incomingMapping.Child;

            _dontRefresh = false;
        }

        public RelayCommand AddMappingCommand { get; private set; }

        public RelayCommand<object> RemoveMappingCommand { get; private set; }

        public ICommand CloseCommand
        {
            get
            {
                return _closeCommand ??
                       (_closeCommand = new RelayCommand(() => Close(), () => CanClose()));
            }
        }

        #endregion

        #region View Opertions

        public event EventHandler RequestClose;

        public virtual void Close()
        {
            // With no RequestClose listener the call does nothing, and the messenger registration
            // is kept.
            if (RequestClose != null)
            {
                // Unregister event
                Messenger.Default.Unregister<TemplateCreateOptionsDefinedMessage>(this, OnTemplateOptionsDefined);

                RequestClose(this, EventArgs.Empty);
            }
        }

        public virtual bool CanClose()
        {
            return true;
        }

        #endregion

        #region Atttributes

        private readonly IDTSComponentMetaData100 _metaData;
        private readonly ITfDialogService _dialogService;
        private readonly DtsSurfaceMappingControlViewModel _surfaceViewModel;
        private readonly TemplateChanged _templateChanged;
        private readonly CManagedComponentWrapper _designTimeComponent;
        private RelayCommand _closeCommand;
        private DataType _packedColumnDataType;
        private string _addMappingContent = string.Empty;

        #endregion

        #endregion

        public delegate void TemplateChanged(string template);
    }
}
