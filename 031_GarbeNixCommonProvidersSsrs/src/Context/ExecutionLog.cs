/*
 * Represents one row of the ExecutionLog entity in ReportServerDbModel as an Entity Framework
 * EntityObject, which can also be serialized as a data contract that keeps object references. Ten
 * non-nullable members together form the entity key. ReportID, UserName, RequestType, Format and
 * Parameters are nullable and sit outside the key. Every setter runs the same sequence: a partial
 * Changing hook, ReportPropertyChanging, validation through StructuralObject.SetValidValue,
 * ReportPropertyChanged, then a partial Changed hook. This lets change tracking see the old value
 * before the field is replaced. Key setters skip the whole sequence when the new value equals the
 * stored one, while nullable setters always run it.
 */
namespace GarbeNix.Common.Providers.Ssrs.Context
{
    using System;
    using System.Data.Objects.DataClasses;
    using System.Runtime.Serialization;
    
    [EdmEntityTypeAttribute(NamespaceName="ReportServerDbModel", Name="ExecutionLog")]
    [Serializable()]
    [DataContractAttribute(IsReference=true)]
    public partial class ExecutionLog : EntityObject
    {
        /// <summary>
        /// Create a new ExecutionLog object.
        /// </summary>
        /// <param name="instanceName">Initial value of the InstanceName property.</param>
        /// <param name="timeStart">Initial value of the TimeStart property.</param>
        /// <param name="timeEnd">Initial value of the TimeEnd property.</param>
        /// <param name="timeDataRetrieval">Initial value of the TimeDataRetrieval property.</param>
        /// <param name="timeProcessing">Initial value of the TimeProcessing property.</param>
        /// <param name="timeRendering">Initial value of the TimeRendering property.</param>
        /// <param name="source">Initial value of the Source property.</param>
        /// <param name="status">Initial value of the Status property.</param>
        /// <param name="byteCount">Initial value of the ByteCount property.</param>
        /// <param name="rowCount">Initial value of the RowCount property.</param>
        public static ExecutionLog CreateExecutionLog(string instanceName, global::System.DateTime timeStart, global::System.DateTime timeEnd, int timeDataRetrieval, int timeProcessing, int timeRendering, int source, string status, long byteCount, long rowCount)
        {
            // Values go through the public setters rather than the fields, so validation and
            // change notifications run; the five nullable members stay null. Because key setters
            // compare before writing, an argument equal to the fresh field's default, such as 0
            // for timeProcessing or null for instanceName, is skipped. A null instanceName is
            // therefore stored without the null check in SetValidValue ever running.
            ExecutionLog executionLog = new ExecutionLog();
            executionLog.InstanceName = instanceName;
            executionLog.TimeStart = timeStart;
            executionLog.TimeEnd = timeEnd;
            executionLog.TimeDataRetrieval = timeDataRetrieval;
            executionLog.TimeProcessing = timeProcessing;
            executionLog.TimeRendering = timeRendering;
            executionLog.Source = source;
            executionLog.Status = status;
            executionLog.ByteCount = byteCount;
            executionLog.RowCount = rowCount;
            return executionLog;
        }

		/// <summary>
		/// Backing field for InstanceName; it is private and written only by the setter below, so
		/// every stored change passes through the tracking calls.
		/// </summary>
		private string _InstanceName;

        /// <summary>
        /// EntityKeyProperty=true puts InstanceName in the composite key, and IsNullable=false
        /// matches the false passed to SetValidValue below.
        /// </summary>
        [EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [DataMemberAttribute()]
        public string InstanceName
        {
            get
            {
                return _InstanceName;
            }
            set
            {
                // Equal values return early, so reassigning the same key value raises no
                // notifications and calls no hooks. String inequality here is ordinal, so a value
                // that differs only in letter case counts as a change.
                if (_InstanceName != value)
                {
                    // The Changing hook runs while the field still holds the old value, so an
                    // implementation can compare both; if no part of the class implements it, the
                    // call does nothing.
                    OnInstanceNameChanging(value);
                    ReportPropertyChanging("InstanceName");
                    // Passing false marks the string as non-nullable, so SetValidValue throws on
                    // null instead of storing it.
                    _InstanceName = StructuralObject.SetValidValue(value, false);
                    // Pairs with the ReportPropertyChanging call above: the tracker takes the
                    // original value there and the new one here, so the two calls must bracket the
                    // assignment in this order.
                    ReportPropertyChanged("InstanceName");
                    OnInstanceNameChanged();
                }
            }
        }
        #region Extensibility Method Definitions
        /// <summary>
        /// Declarations only; another part of this partial class may implement them to validate or
        /// react to changes, and such an implementation must match these signatures exactly.
        /// </summary>
        partial void OnInstanceNameChanging(string value);
        partial void OnInstanceNameChanged();
        #endregion

    
		/// <summary>
		/// Nullable Guid outside the key; null is a valid stored value.
		/// </summary>
		private Nullable<global::System.Guid> _ReportID;

        [EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [DataMemberAttribute()]
        public Nullable<global::System.Guid> ReportID
        {
            get
            {
                return _ReportID;
            }
            set
            {
                // Unlike the key setters there is no equality check, so assigning the current
                // value still raises both notifications and calls both hooks.
                OnReportIDChanging(value);
                ReportPropertyChanging("ReportID");
                // The overload for a nullable value type takes null as a valid value and stores
                // it.
                _ReportID = StructuralObject.SetValidValue(value);
                ReportPropertyChanged("ReportID");
                OnReportIDChanged();
            }
        }
        #region Extensibility Method Definitions
        partial void OnReportIDChanging(Nullable<global::System.Guid> value);
        partial void OnReportIDChanged();
        #endregion

    
		private string _UserName;

        [EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [DataMemberAttribute()]
        public string UserName
        {
            get
            {
                return _UserName;
            }
            set
            {
                OnUserNameChanging(value);
                ReportPropertyChanging("UserName");
                // true permits null, matching IsNullable=true on the attribute above.
                _UserName = StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("UserName");
                OnUserNameChanged();
            }
        }
        #region Extensibility Method Definitions
        partial void OnUserNameChanging(string value);
        partial void OnUserNameChanged();
        #endregion

    
		/// <summary>
		/// All three states, true, false and null, pass through the setter and are stored.
		/// </summary>
		private Nullable<bool> _RequestType;

        [EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [DataMemberAttribute()]
        public Nullable<bool> RequestType
        {
            get
            {
                return _RequestType;
            }
            set
            {
                OnRequestTypeChanging(value);
                ReportPropertyChanging("RequestType");
                _RequestType = StructuralObject.SetValidValue(value);
                ReportPropertyChanged("RequestType");
                OnRequestTypeChanged();
            }
        }
        #region Extensibility Method Definitions
        partial void OnRequestTypeChanging(Nullable<bool> value);
        partial void OnRequestTypeChanged();
        #endregion

    
		/// <summary>
		/// Nullable string outside the key; its setter mirrors UserName, including the notification
		/// sequence that always runs.
		/// </summary>
		private string _Format;

        [EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [DataMemberAttribute()]
        public string Format
        {
            get
            {
                return _Format;
            }
            set
            {
                OnFormatChanging(value);
                ReportPropertyChanging("Format");
                _Format = StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("Format");
                OnFormatChanged();
            }
        }
        #region Extensibility Method Definitions
        partial void OnFormatChanging(string value);
        partial void OnFormatChanged();
        #endregion

    
		/// <summary>
		/// Held as one string; this class does not parse or split it.
		/// </summary>
		private string _Parameters;

        [EdmScalarPropertyAttribute(EntityKeyProperty=false, IsNullable=true)]
        [DataMemberAttribute()]
        public string Parameters
        {
            get
            {
                return _Parameters;
            }
            set
            {
                OnParametersChanging(value);
                ReportPropertyChanging("Parameters");
                _Parameters = StructuralObject.SetValidValue(value, true);
                ReportPropertyChanged("Parameters");
                OnParametersChanged();
            }
        }
        #region Extensibility Method Definitions
        partial void OnParametersChanging(string value);
        partial void OnParametersChanged();
        #endregion

    
		/// <summary>
		/// TimeStart and TimeEnd are both key members, so two rows that differ only in one
		/// timestamp are distinct entities.
		/// </summary>
		private global::System.DateTime _TimeStart;

        [EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [DataMemberAttribute()]
        public global::System.DateTime TimeStart
        {
            get
            {
                return _TimeStart;
            }
            set
            {
                // DateTime equality compares ticks only and ignores Kind, so changing a value
                // between local and UTC with the same ticks is treated as no change and skipped.
                if (_TimeStart != value)
                {
                    OnTimeStartChanging(value);
                    ReportPropertyChanging("TimeStart");
                    _TimeStart = StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeStart");
                    OnTimeStartChanged();
                }
            }
        }
        #region Extensibility Method Definitions
        partial void OnTimeStartChanging(global::System.DateTime value);
        partial void OnTimeStartChanged();
        #endregion

    
		private global::System.DateTime _TimeEnd;

        [EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [DataMemberAttribute()]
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
                    _TimeEnd = StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeEnd");
                    OnTimeEndChanged();
                }
            }
        }
        #region Extensibility Method Definitions
        partial void OnTimeEndChanging(global::System.DateTime value);
        partial void OnTimeEndChanged();
        #endregion

    
		/// <summary>
		/// TimeDataRetrieval, TimeProcessing and TimeRendering are int key members, and each
		/// follows the same guarded sequence as TimeStart.
		/// </summary>
		private int _TimeDataRetrieval;

        [EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [DataMemberAttribute()]
        public int TimeDataRetrieval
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
                    _TimeDataRetrieval = StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeDataRetrieval");
                    OnTimeDataRetrievalChanged();
                }
            }
        }
        #region Extensibility Method Definitions
        partial void OnTimeDataRetrievalChanging(int value);
        partial void OnTimeDataRetrievalChanged();
        #endregion

    
		private int _TimeProcessing;

        [EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [DataMemberAttribute()]
        public int TimeProcessing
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
                    _TimeProcessing = StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeProcessing");
                    OnTimeProcessingChanged();
                }
            }
        }
        #region Extensibility Method Definitions
        partial void OnTimeProcessingChanging(int value);
        partial void OnTimeProcessingChanged();
        #endregion

    
		private int _TimeRendering;

        [EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [DataMemberAttribute()]
        public int TimeRendering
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
                    _TimeRendering = StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("TimeRendering");
                    OnTimeRenderingChanged();
                }
            }
        }
        #region Extensibility Method Definitions
        partial void OnTimeRenderingChanging(int value);
        partial void OnTimeRenderingChanged();
        #endregion

    
		/// <summary>
		/// Source is an int key member; the setter treats it as a plain number and checks it
		/// against no list of codes.
		/// </summary>
		private int _Source;

        [EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [DataMemberAttribute()]
        public int Source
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
                    _Source = StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("Source");
                    OnSourceChanged();
                }
            }
        }
        #region Extensibility Method Definitions
        partial void OnSourceChanging(int value);
        partial void OnSourceChanged();
        #endregion

    
		private string _Status;

        [EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [DataMemberAttribute()]
        public string Status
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
                    // Like InstanceName, this is a non-nullable key string, so false makes
                    // SetValidValue throw on null. Because of the equality guard, a null reaches
                    // that check only when the stored value is not null: stored "x" with null
                    // assigned throws, while stored null with null assigned is skipped.
                    _Status = StructuralObject.SetValidValue(value, false);
                    ReportPropertyChanged("Status");
                    OnStatusChanged();
                }
            }
        }
        #region Extensibility Method Definitions
        partial void OnStatusChanging(string value);
        partial void OnStatusChanged();
        #endregion

    
		/// <summary>
		/// ByteCount and RowCount are long, so counts above int.MaxValue (2,147,483,647) are held
		/// without overflow.
		/// </summary>
		private long _ByteCount;

        [EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [DataMemberAttribute()]
        public long ByteCount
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
                    _ByteCount = StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("ByteCount");
                    OnByteCountChanged();
                }
            }
        }
        #region Extensibility Method Definitions
        partial void OnByteCountChanging(long value);
        partial void OnByteCountChanged();
        #endregion

    
		/// <summary>
		/// Last of the ten key members; the factory method assigns exactly these ten and none of
		/// the nullable ones.
		/// </summary>
		private long _RowCount;

        [EdmScalarPropertyAttribute(EntityKeyProperty=true, IsNullable=false)]
        [DataMemberAttribute()]
        public long RowCount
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
                    _RowCount = StructuralObject.SetValidValue(value);
                    ReportPropertyChanged("RowCount");
                    OnRowCountChanged();
                }
            }
        }
        #region Extensibility Method Definitions
        partial void OnRowCountChanging(long value);
        partial void OnRowCountChanged();
        #endregion

    
    }
}
