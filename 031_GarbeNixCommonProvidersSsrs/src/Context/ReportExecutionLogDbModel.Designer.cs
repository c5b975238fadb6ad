namespace GarbeNix.Common.Providers.Ssrs.Context
{
    #region Entities

    /// <summary>
    /// No Metadata Documentation available.
    /// </summary>
    [global::System.Serializable()]
    [global::System.Data.Objects.DataClasses.EdmEntityTypeAttribute(NamespaceName="ReportServerDbModel", Name="ExecutionLog2")]
    [global::System.Runtime.Serialization.DataContractAttribute(IsReference=true)]
    public partial class ExecutionLog2 : global::System.Data.Objects.DataClasses.EntityObject
    {
        #region Factory Method
        
        /// <summary>
        /// Create a new ExecutionLog2 object.
        /// </summary>
        /// <param name="instanceName">Initial value of the InstanceName property.</param>
        /// <param name="requestType">Initial value of the RequestType property.</param>
        /// <param name="reportAction">Initial value of the ReportAction property.</param>
        /// <param name="timeStart">Initial value of the TimeStart property.</param>
        /// <param name="timeEnd">Initial value of the TimeEnd property.</param>
        /// <param name="timeDataRetrieval">Initial value of the TimeDataRetrieval property.</param>
        /// <param name="timeProcessing">Initial value of the TimeProcessing property.</param>
        /// <param name="timeRendering">Initial value of the TimeRendering property.</param>
        /// <param name="source">Initial value of the Source property.</param>
        /// <param name="status">Initial value of the Status property.</param>
        /// <param name="byteCount">Initial value of the ByteCount property.</param>
        /// <param name="rowCount">Initial value of the RowCount property.</param>
        public static ExecutionLog2 CreateExecutionLog2(global::System.String instanceName, global::System.String requestType, global::System.String reportAction, global::System.DateTime timeStart, global::System.DateTime timeEnd, global::System.Int32 timeDataRetrieval, global::System.Int32 timeProcessing, global::System.Int32 timeRendering, global::System.String source, global::System.String status, global::System.Int64 byteCount, global::System.Int64 rowCount)
        {
            ExecutionLog2 executionLog2 = new ExecutionLog2();
            executionLog2.InstanceName = instanceName;
            executionLog2.RequestType = requestType;
            executionLog2.ReportAction = reportAction;
            executionLog2.TimeStart = timeStart;
            executionLog2.TimeEnd = timeEnd;
            executionLog2.TimeDataRetrieval = timeDataRetrieval;
            executionLog2.TimeProcessing = timeProcessing;
            executionLog2.TimeRendering = timeRendering;
            executionLog2.Source = source;
            executionLog2.Status = status;
            executionLog2.ByteCount = byteCount;
            executionLog2.RowCount = rowCount;
            return executionLog2;
        }
        #endregion
        #region Primitive Properties
        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String InstanceName
        {
            get
            {
                return _InstanceName;
            }
            set
            {
                if (_InstanceName != value)
                {
                    OnInstanceNameChanging(value);
                    ReportPropertyChanging("InstanceName");
                    _InstanceName = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, false);
                    ReportPropertyChanged("InstanceName");
                    OnInstanceNameChanged();
                }
            }
        }
        private global::System.String _InstanceName;
        partial void OnInstanceNameChanging(global::System.String value);
        partial void OnInstanceNameChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String ReportPath
        {
            get
            {
                return _ReportPath;
            }
            set
            {
                OnReportPathChanging(value);
                ReportPropertyChanging("ReportPath");
                _ReportPath = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("ReportPath");
                OnReportPathChanged();
            }
        }
        private global::System.String _ReportPath;
        partial void OnReportPathChanging(global::System.String value);
        partial void OnReportPathChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String UserName
        {
            get
            {
                return _UserName;
            }
            set
            {
                OnUserNameChanging(value);
                ReportPropertyChanging("UserName");
                _UserName = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("UserName");
                OnUserNameChanged();
            }
        }
        private global::System.String _UserName;
        partial void OnUserNameChanging(global::System.String value);
        partial void OnUserNameChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String ExecutionId
        {
            get
            {
                return _ExecutionId;
            }
            set
            {
                OnExecutionIdChanging(value);
                ReportPropertyChanging("ExecutionId");
                _ExecutionId = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("ExecutionId");
                OnExecutionIdChanged();
            }
        }
        private global::System.String _ExecutionId;
        partial void OnExecutionIdChanging(global::System.String value);
        partial void OnExecutionIdChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String RequestType
        {
            get
            {
                return _RequestType;
            }
            set
            {
                if (_RequestType != value)
                {
                    OnRequestTypeChanging(value);
                    ReportPropertyChanging("RequestType");
                    _RequestType = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, false);
                    ReportPropertyChanged("RequestType");
                    OnRequestTypeChanged();
                }
            }
        }
        private global::System.String _RequestType;
        partial void OnRequestTypeChanging(global::System.String value);
        partial void OnRequestTypeChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String Format
        {
            get
            {
                return _Format;
            }
            set
            {
                OnFormatChanging(value);
                ReportPropertyChanging("Format");
                _Format = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("Format");
                OnFormatChanged();
            }
        }
        private global::System.String _Format;
        partial void OnFormatChanging(global::System.String value);
        partial void OnFormatChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String Parameters
        {
            get
            {
                return _Parameters;
            }
            set
            {
                OnParametersChanging(value);
                ReportPropertyChanging("Parameters");
                _Parameters = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("Parameters");
                OnParametersChanged();
            }
        }
        private global::System.String _Parameters;
        partial void OnParametersChanging(global::System.String value);
        partial void OnParametersChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String ReportAction
        {
            get
            {
                return _ReportAction;
            }
            set
            {
                if (_ReportAction != value)
                {
                    OnReportActionChanging(value);
                    ReportPropertyChanging("ReportAction");
                    _ReportAction = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, false);
                    ReportPropertyChanged("ReportAction");
                    OnReportActionChanged();
                }
            }
        }
        private global::System.String _ReportAction;
        partial void OnReportActionChanging(global::System.String value);
        partial void OnReportActionChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.DateTime TimeStart
        {
            get
            {
                return _TimeStart;
            }
            set
            {
                if (_TimeStart != value)
                {
                    OnTimeStartChanging(value);
                    ReportPropertyChanging("TimeStart");
                    _TimeStart = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeStart");
                    OnTimeStartChanged();
                }
            }
        }
        private global::System.DateTime _TimeStart;
        partial void OnTimeStartChanging(global::System.DateTime value);
        partial void OnTimeStartChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.DateTime TimeEnd
        {
            get
            {
                return _TimeEnd;
            }
            set
            {
                if (_TimeEnd != value)
                {
                    OnTimeEndChanging(value);
                    ReportPropertyChanging("TimeEnd");
                    _TimeEnd = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeEnd");
                    OnTimeEndChanged();
                }
            }
        }
        private global::System.DateTime _TimeEnd;
        partial void OnTimeEndChanging(global::System.DateTime value);
        partial void OnTimeEndChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.Int32 TimeDataRetrieval
        {
            get
            {
                return _TimeDataRetrieval;
            }
            set
            {
                if (_TimeDataRetrieval != value)
                {
                    OnTimeDataRetrievalChanging(value);
                    ReportPropertyChanging("TimeDataRetrieval");
                    _TimeDataRetrieval = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeDataRetrieval");
                    OnTimeDataRetrievalChanged();
                }
            }
        }
        private global::System.Int32 _TimeDataRetrieval;
        partial void OnTimeDataRetrievalChanging(global::System.Int32 value);
        partial void OnTimeDataRetrievalChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.Int32 TimeProcessing
        {
            get
            {
                return _TimeProcessing;
            }
            set
            {
                if (_TimeProcessing != value)
                {
                    OnTimeProcessingChanging(value);
                    ReportPropertyChanging("TimeProcessing");
                    _TimeProcessing = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeProcessing");
                    OnTimeProcessingChanged();
                }
            }
        }
        private global::System.Int32 _TimeProcessing;
        partial void OnTimeProcessingChanging(global::System.Int32 value);
        partial void OnTimeProcessingChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.Int32 TimeRendering
        {
            get
            {
                return _TimeRendering;
            }
            set
            {
                if (_TimeRendering != value)
                {
                    OnTimeRenderingChanging(value);
                    ReportPropertyChanging("TimeRendering");
                    _TimeRendering = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeRendering");
                    OnTimeRenderingChanged();
                }
            }
        }
        private global::System.Int32 _TimeRendering;
        partial void OnTimeRenderingChanging(global::System.Int32 value);
        partial void OnTimeRenderingChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String Source
        {
            get
            {
                return _Source;
            }
            set
            {
                if (_Source != value)
                {
                    OnSourceChanging(value);
                    ReportPropertyChanging("Source");
                    _Source = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, false);
                    ReportPropertyChanged("Source");
                    OnSourceChanged();
                }
            }
        }
        private global::System.String _Source;
        partial void OnSourceChanging(global::System.String value);
        partial void OnSourceChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String Status
        {
            get
            {
                return _Status;
            }
            set
            {
                if (_Status != value)
                {
                    OnStatusChanging(value);
                    ReportPropertyChanging("Status");
                    _Status = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, false);
                    ReportPropertyChanged("Status");
                    OnStatusChanged();
                }
            }
        }
        private global::System.String _Status;
        partial void OnStatusChanging(global::System.String value);
        partial void OnStatusChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.Int64 ByteCount
        {
            get
            {
                return _ByteCount;
            }
            set
            {
                if (_ByteCount != value)
                {
                    OnByteCountChanging(value);
                    ReportPropertyChanging("ByteCount");
                    _ByteCount = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("ByteCount");
                    OnByteCountChanged();
                }
            }
        }
        private global::System.Int64 _ByteCount;
        partial void OnByteCountChanging(global::System.Int64 value);
        partial void OnByteCountChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.Int64 RowCount
        {
            get
            {
                return _RowCount;
            }
            set
            {
                if (_RowCount != value)
                {
                    OnRowCountChanging(value);
                    ReportPropertyChanging("RowCount");
                    _RowCount = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("RowCount");
                    OnRowCountChanged();
                }
            }
        }
        private global::System.Int64 _RowCount;
        partial void OnRowCountChanging(global::System.Int64 value);
        partial void OnRowCountChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String AdditionalInfo
        {
            get
            {
                return _AdditionalInfo;
            }
            set
            {
                OnAdditionalInfoChanging(value);
                ReportPropertyChanging("AdditionalInfo");
                _AdditionalInfo = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("AdditionalInfo");
                OnAdditionalInfoChanged();
            }
        }
        private global::System.String _AdditionalInfo;
        partial void OnAdditionalInfoChanging(global::System.String value);
        partial void OnAdditionalInfoChanged();
    
        #endregion
    
    }

    /// <summary>
    /// No Metadata Documentation available.
    /// </summary>
    [global::System.Serializable()]
    [global::System.Data.Objects.DataClasses.EdmEntityTypeAttribute(NamespaceName="ReportServerDbModel", Name="ExecutionLog3")]
    [global::System.Runtime.Serialization.DataContractAttribute(IsReference=true)]
    public partial class ExecutionLog3 : global::System.Data.Objects.DataClasses.EntityObject
    {
        #region Factory Method
        
        /// <summary>
        /// Create a new ExecutionLog3 object.
        /// </summary>
        /// <param name="instanceName">Initial value of the InstanceName property.</param>
        /// <param name="requestType">Initial value of the RequestType property.</param>
        /// <param name="itemAction">Initial value of the ItemAction property.</param>
        /// <param name="timeStart">Initial value of the TimeStart property.</param>
        /// <param name="timeEnd">Initial value of the TimeEnd property.</param>
        /// <param name="timeDataRetrieval">Initial value of the TimeDataRetrieval property.</param>
        /// <param name="timeProcessing">Initial value of the TimeProcessing property.</param>
        /// <param name="timeRendering">Initial value of the TimeRendering property.</param>
        /// <param name="source">Initial value of the Source property.</param>
        /// <param name="status">Initial value of the Status property.</param>
        /// <param name="byteCount">Initial value of the ByteCount property.</param>
        /// <param name="rowCount">Initial value of the RowCount property.</param>
        public static ExecutionLog3 CreateExecutionLog3(global::System.String instanceName, global::System.String requestType, global::System.String itemAction, global::System.DateTime timeStart, global::System.DateTime timeEnd, global::System.Int32 timeDataRetrieval, global::System.Int32 timeProcessing, global::System.Int32 timeRendering, global::System.String source, global::System.String status, global::System.Int64 byteCount, global::System.Int64 rowCount)
        {
            ExecutionLog3 executionLog3 = new ExecutionLog3();
            executionLog3.InstanceName = instanceName;
            executionLog3.RequestType = requestType;
            executionLog3.ItemAction = itemAction;
            executionLog3.TimeStart = timeStart;
            executionLog3.TimeEnd = timeEnd;
            executionLog3.TimeDataRetrieval = timeDataRetrieval;
            executionLog3.TimeProcessing = timeProcessing;
            executionLog3.TimeRendering = timeRendering;
            executionLog3.Source = source;
            executionLog3.Status = status;
            executionLog3.ByteCount = byteCount;
            executionLog3.RowCount = rowCount;
            return executionLog3;
        }
        #endregion
        #region Primitive Properties
        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String InstanceName
        {
            get
            {
                return _InstanceName;
            }
            set
            {
                if (_InstanceName != value)
                {
                    OnInstanceNameChanging(value);
                    ReportPropertyChanging("InstanceName");
                    _InstanceName = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, false);
                    ReportPropertyChanged("InstanceName");
                    OnInstanceNameChanged();
                }
            }
        }
        private global::System.String _InstanceName;
        partial void OnInstanceNameChanging(global::System.String value);
        partial void OnInstanceNameChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String ItemPath
        {
            get
            {
                return _ItemPath;
            }
            set
            {
                OnItemPathChanging(value);
                ReportPropertyChanging("ItemPath");
                _ItemPath = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("ItemPath");
                OnItemPathChanged();
            }
        }
        private global::System.String _ItemPath;
        partial void OnItemPathChanging(global::System.String value);
        partial void OnItemPathChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String UserName
        {
            get
            {
                return _UserName;
            }
            set
            {
                OnUserNameChanging(value);
                ReportPropertyChanging("UserName");
                _UserName = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("UserName");
                OnUserNameChanged();
            }
        }
        private global::System.String _UserName;
        partial void OnUserNameChanging(global::System.String value);
        partial void OnUserNameChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String ExecutionId
        {
            get
            {
                return _ExecutionId;
            }
            set
            {
                OnExecutionIdChanging(value);
                ReportPropertyChanging("ExecutionId");
                _ExecutionId = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("ExecutionId");
                OnExecutionIdChanged();
            }
        }
        private global::System.String _ExecutionId;
        partial void OnExecutionIdChanging(global::System.String value);
        partial void OnExecutionIdChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String RequestType
        {
            get
            {
                return _RequestType;
            }
            set
            {
                if (_RequestType != value)
                {
                    OnRequestTypeChanging(value);
                    ReportPropertyChanging("RequestType");
                    _RequestType = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, false);
                    ReportPropertyChanged("RequestType");
                    OnRequestTypeChanged();
                }
            }
        }
        private global::System.String _RequestType;
        partial void OnRequestTypeChanging(global::System.String value);
        partial void OnRequestTypeChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String Format
        {
            get
            {
                return _Format;
            }
            set
            {
                OnFormatChanging(value);
                ReportPropertyChanging("Format");
                _Format = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("Format");
                OnFormatChanged();
            }
        }
        private global::System.String _Format;
        partial void OnFormatChanging(global::System.String value);
        partial void OnFormatChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String Parameters
        {
            get
            {
                return _Parameters;
            }
            set
            {
                OnParametersChanging(value);
                ReportPropertyChanging("Parameters");
                _Parameters = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("Parameters");
                OnParametersChanged();
            }
        }
        private global::System.String _Parameters;
        partial void OnParametersChanging(global::System.String value);
        partial void OnParametersChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String ItemAction
        {
            get
            {
                return _ItemAction;
            }
            set
            {
                if (_ItemAction != value)
                {
                    OnItemActionChanging(value);
                    ReportPropertyChanging("ItemAction");
                    _ItemAction = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, false);
                    ReportPropertyChanged("ItemAction");
                    OnItemActionChanged();
                }
            }
        }
        private global::System.String _ItemAction;
        partial void OnItemActionChanging(global::System.String value);
        partial void OnItemActionChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.DateTime TimeStart
        {
            get
            {
                return _TimeStart;
            }
            set
            {
                if (_TimeStart != value)
                {
                    OnTimeStartChanging(value);
                    ReportPropertyChanging("TimeStart");
                    _TimeStart = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeStart");
                    OnTimeStartChanged();
                }
            }
        }
        private global::System.DateTime _TimeStart;
        partial void OnTimeStartChanging(global::System.DateTime value);
        partial void OnTimeStartChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.DateTime TimeEnd
        {
            get
            {
                return _TimeEnd;
            }
            set
            {
                if (_TimeEnd != value)
                {
                    OnTimeEndChanging(value);
                    ReportPropertyChanging("TimeEnd");
                    _TimeEnd = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeEnd");
                    OnTimeEndChanged();
                }
            }
        }
        private global::System.DateTime _TimeEnd;
        partial void OnTimeEndChanging(global::System.DateTime value);
        partial void OnTimeEndChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.Int32 TimeDataRetrieval
        {
            get
            {
                return _TimeDataRetrieval;
            }
            set
            {
                if (_TimeDataRetrieval != value)
                {
                    OnTimeDataRetrievalChanging(value);
                    ReportPropertyChanging("TimeDataRetrieval");
                    _TimeDataRetrieval = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeDataRetrieval");
                    OnTimeDataRetrievalChanged();
                }
            }
        }
        private global::System.Int32 _TimeDataRetrieval;
        partial void OnTimeDataRetrievalChanging(global::System.Int32 value);
        partial void OnTimeDataRetrievalChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.Int32 TimeProcessing
        {
            get
            {
                return _TimeProcessing;
            }
            set
            {
                if (_TimeProcessing != value)
                {
                    OnTimeProcessingChanging(value);
                    ReportPropertyChanging("TimeProcessing");
                    _TimeProcessing = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeProcessing");
                    OnTimeProcessingChanged();
                }
            }
        }
        private global::System.Int32 _TimeProcessing;
        partial void OnTimeProcessingChanging(global::System.Int32 value);
        partial void OnTimeProcessingChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.Int32 TimeRendering
        {
            get
            {
                return _TimeRendering;
            }
            set
            {
                if (_TimeRendering != value)
                {
                    OnTimeRenderingChanging(value);
                    ReportPropertyChanging("TimeRendering");
                    _TimeRendering = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeRendering");
                    OnTimeRenderingChanged();
                }
            }
        }
        private global::System.Int32 _TimeRendering;
        partial void OnTimeRenderingChanging(global::System.Int32 value);
        partial void OnTimeRenderingChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String Source
        {
            get
            {
                return _Source;
            }
            set
            {
                if (_Source != value)
                {
                    OnSourceChanging(value);
                    ReportPropertyChanging("Source");
                    _Source = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, false);
                    ReportPropertyChanged("Source");
                    OnSourceChanged();
                }
            }
        }
        private global::System.String _Source;
        partial void OnSourceChanging(global::System.String value);
        partial void OnSourceChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String Status
        {
            get
            {
                return _Status;
            }
            set
            {
                if (_Status != value)
                {
                    OnStatusChanging(value);
                    ReportPropertyChanging("Status");
                    _Status = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, false);
                    ReportPropertyChanged("Status");
                    OnStatusChanged();
                }
            }
        }
        private global::System.String _Status;
        partial void OnStatusChanging(global::System.String value);
        partial void OnStatusChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.Int64 ByteCount
        {
            get
            {
                return _ByteCount;
            }
            set
            {
                if (_ByteCount != value)
                {
                    OnByteCountChanging(value);
                    ReportPropertyChanging("ByteCount");
                    _ByteCount = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("ByteCount");
                    OnByteCountChanged();
                }
            }
        }
        private global::System.Int64 _ByteCount;
        partial void OnByteCountChanging(global::System.Int64 value);
        partial void OnByteCountChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.Int64 RowCount
        {
            get
            {
                return _RowCount;
            }
            set
            {
                if (_RowCount != value)
                {
                    OnRowCountChanging(value);
                    ReportPropertyChanging("RowCount");
                    _RowCount = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("RowCount");
                    OnRowCountChanged();
                }
            }
        }
        private global::System.Int64 _RowCount;
        partial void OnRowCountChanging(global::System.Int64 value);
        partial void OnRowCountChanged();

        /// <summary>
        /// No Metadata Documentation available.
        /// </summary>
        [global::System.Data.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public global::System.String AdditionalInfo
        {
            get
            {
                return _AdditionalInfo;
            }
            set
            {
                OnAdditionalInfoChanging(value);
                ReportPropertyChanging("AdditionalInfo");
                _AdditionalInfo = global::System.Data.Objects.DataClasses.StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("AdditionalInfo");
                OnAdditionalInfoChanged();
            }
        }
        private global::System.String _AdditionalInfo;
        partial void OnAdditionalInfoChanging(global::System.String value);
        partial void OnAdditionalInfoChanged();
    
        #endregion
    
    }

    #endregion

}
