/*
 * Implements an SSIS pipeline transform that merges an existing dimension input, a source system
 * input and an optional special members input. It routes rows to separate output buffers for
 * unchanged, new, deleted, SCD1-updated, SCD2-expired, SCD2-new and invalid rows, with auditing
 * and statistics buffers alongside. The design-time overrides delegate almost all work to a shared
 * DimensionMergeSCDConfiguration, which each entry point creates on demand from ComponentMetaData
 * when it is still null. PreExecute then reads the properties, decides the thread count and queue
 * type, resolves each mapped column's buffer index by lineage ID, and prepares the surrogate key
 * factory and audit values. It finishes by wiring the three input caches, the matched-keys queue
 * and the statistics into a MatchKeyThreadManager.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;

using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using SSISUtility;
using ZENMEFEN.TaskFactory.DimensionMerge;
using System.Threading.Tasks;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{

    [Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponent
    (
        CurrentVersion = 14,
        DisplayName = "TF Dimension Merge Slowly Changing Dimension",
        IconResource = "ZENMEFEN.TaskFactory.DimensionMerge.MergeSCD.ico",
        UITypeName = "ZENMEFEN.TaskFactory.DimensionMerge.DimensionMergeSCDInterface,ZENMEFEN.TaskFactory.DimensionMergeSCD120,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
		ComponentType = ComponentType.Transform, SupportsBackPressure=true
    )]
    [System.CLSCompliant(false)]
    public partial class DimensionMergeSCD : Microsoft.SqlServer.Dts.Pipeline.PipelineComponent  // don't use Wrapper version - prevents validation chaniges for some reason   
    {
        /// <summary>
        /// Configuration shared by every override in this class; it persists across calls on the
        /// same component instance, and each entry point builds it from ComponentMetaData when it
        /// is still null.
        /// </summary>
        private DimensionMergeSCDConfiguration _config;

        #region Runtime Variables

        /// <summary>
        /// Result of ValidateIsSortingOptimized(false) in PreExecute; only when this and
        /// MemoryOptimized are both true is the "memory optimized processing" information event
        /// fired.
        /// </summary>
        bool _sortingOptimized;
        /// <summary>
        /// Rebuilt on every PreExecute with each configured input column whose SCD type is not
        /// NotUsed, in configuration order.
        /// </summary>
        DimensionMergeSCDConfiguration.InputColumnDefinitionList _runtimeInputColumnDefinitions;
        /// <summary>
        /// Business key subset of _runtimeInputColumnDefinitions, reordered by sort key position
        /// and given the same GUID-comparison flag as the configuration.
        /// </summary>
        DimensionMergeSCDConfiguration.InputColumnDefinitionList _runtimeSortKeyInputColumnDefinitions;

        bool _runtimeIsScd2Enabled;
        /// <summary>
        /// Each of these four role columns is reset to null at the start of PreExecute and set only
        /// if some used column has that SCD type, so null means the role is absent in this run.
        /// </summary>
        DimensionMergeSCDConfiguration.InputColumnDefinition _runtimeInputColumnScd2EffectiveDate;
        DimensionMergeSCDConfiguration.InputColumnDefinition _runtimeInputColumnScd2ExpiryDate;
        DimensionMergeSCDConfiguration.InputColumnDefinition _runtimeInputColumnScd2Current;
        DimensionMergeSCDConfiguration.InputColumnDefinition _runtimeInputColumnInferredMember;
        Hashtable _optimizedSortingIndexes;

        /// <summary>
        /// Assigned only when a surrogate key column exists and key management is switched on;
        /// otherwise PreExecute does not touch it.
        /// </summary>
        RuntimeSurrogateKeyFactory _skFactory;        
        DateTime _auditStartTime;

        /// <summary>
        /// One cache per input type, all three handed to MatchKeyThreadManager; the existing
        /// dimension and special members caches are also passed by ref to the surrogate key
        /// factory.
        /// </summary>
        RuntimeInputCache _existingDimensionInputCache;
        RuntimeInputCache _specialMembersInputCache;
        RuntimeInputCache _sourceSystemInputCache;

        /// <summary>
        /// Replaced with a new empty queue on every PreExecute and shared with the match manager.
        /// </summary>
        HashQueue< KeyStruct > _matchedKeysQueue;

        int _rowChangeReasonDefinedLength;

        /// <summary>
        /// Each outcome has its own buffer and counter; PreExecute zeroes all seven counters, and
        /// only the new, SCD1-updated, SCD2-expired and SCD2-new outputs carry a row-change-reason
        /// column index.
        /// </summary>
        PipelineBuffer _outputBufferUnchanged;
        ulong _counterOutputUnchanged;

        PipelineBuffer _outputBufferNew;
        int _rowChangeReasonOutputNewBufferIndex;
        ulong _counterOutputNew;

        PipelineBuffer _outputBufferDeleted;
        ulong _counterOutputDeleted;

        PipelineBuffer _outputBufferScd1Updated;
        int _rowChangeReasonOutputScd1UpdatedBufferIndex;
        ulong _counterOutputScd1Update;

        PipelineBuffer _outputBufferScd2Expired;
        int _rowChangeReasonOutputScd2ExpiredBufferIndex;
        ulong _counterOutputScd2Expired;

        PipelineBuffer _outputBufferScd2New;
        int _rowChangeReasonOutputScd2NewBufferIndex;
        ulong _counterOutputScd2New;

        PipelineBuffer _outputBufferInvalidInput;
        ulong _counterOutputInvalid;

        PipelineBuffer _outputBufferAuditing;
        PipelineBuffer _outputBufferStatistics;

        /// <summary>
        /// Audit timing and cache-size figures; PreExecute nulls the first-match and first-output
        /// times and zeroes the cache maximum, average and sort-hit totals.
        /// </summary>
        DateTime? _auditTimeOfFirstMatch;
        ulong _auditCacheSizeOfFirstMatch;
        ulong _auditCacheMaxSize;
        ulong _auditCacheAverageSizeTotal;
        int _auditCacheAverageSizeCount;
        ulong _auditCacheSortOptimizationHits;

        DateTime? _auditTimeOfFirstOutput;
        DateTime? _auditTimeOfLastOutput;
        ulong _auditOutputRateLastTotal;
        DateTime? _auditOutputRateLastTime;
        ulong _auditOutputRateMax;

        StatisticsStruct _statistics;
        Task[] _matchTasks;
        /// <summary>
        /// Worker thread count for this run: the configured value, or the processor core count when
        /// the configuration says 0, and never below 1 once that calculation completes.
        /// </summary>
        int _numRuntimeThreads;
        bool _threadsStarted;
        Thread[] _threadMatchKeys;
        MatchKeyThreadManager _threadMatchKeysManager;
        Thread[] _threadProcessKey;
        Thread _threadCompletionMonitor;
        /// <summary>
        /// Replaced with an empty list on every PreExecute.
        /// </summary>
        List<Exception> _threadExceptions;

        Stopwatch _delayBufferArrival; // Time delay buffers pipelined downstream (waits for background thread to catch up)
        StopwatchThreadsafe _delayPipelineBackPressure; // time method blocked in (i.e. MS framework didn't call) any way possible

        /// <summary>
        /// Holds one queue per attached input; PreExecute picks the plain implementation for a
        /// single thread and the concurrent one otherwise, both ordered by KeyStructComparer.
        /// </summary>
        IQueueSynchonizer<DimensionMergeSCDConfiguration.Input_Type, RowDetail> _inputQueue;

        bool _auditRowCreated;
        #endregion
        
        #region IDTS102 Methods

        /// <summary>
        /// Called when the component is first added: clears all inputs, outputs and custom
        /// properties, stamps the version from the class attribute and then lets the configuration
        /// build the default metadata.
        /// </summary>
        public override void ProvideComponentProperties()
        {
            base.ProvideComponentProperties();
            base.RemoveAllInputsOutputsAndCustomProperties();

            // this is necessary because used to get information via plain attributes passed to system, now we must use dynamic attributes to support inner/outer true.  
            int currentVersion = ((Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute)(System.Attribute.GetCustomAttribute(this.GetType(), typeof(Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute), false))).CurrentVersion;
            // Stamping the attribute's CurrentVersion (14) here means PerformUpgrade later finds
            // the versions equal and does nothing for a freshly added component.
            base.ComponentMetaData.Version = currentVersion;
            
            // No properties are read here, because the inputs, outputs and custom properties were
            // just removed above.
            if( _config == null )
            {
                _config = new DimensionMergeSCDConfiguration( ComponentMetaData );
            }
                        
            if( _config.WantDebugInformationEvents( DimensionMergeSCDConfiguration.DebugMessageType.API ) )
            {
                _config.PostDebugInformation( "ProvideComponentProperties called", DimensionMergeSCDConfiguration.DebugMessageType.API );                
            }

            // The configuration creates the component's actual inputs, outputs and custom
            // properties; the debug events bracket this call only.
            _config.ProvideComponentProperties();
            
            if( _config.WantDebugInformationEvents( DimensionMergeSCDConfiguration.DebugMessageType.API ) )
            {
                _config.PostDebugInformation( "ProvideComponentProperties completed", DimensionMergeSCDConfiguration.DebugMessageType.API );
            }
        }

        /// <summary>
        /// Rebuilds metadata through the configuration; the status is set to needs-new-metadata
        /// first, and any failure is reported as a single error without being rethrown.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            base.ReinitializeMetaData();

            if( _config == null )
            {
                _config = new DimensionMergeSCDConfiguration( this.ComponentMetaData );
                // Properties are read only when the configuration is created here; an existing
                // configuration keeps the values it already holds.
                _config.ReadProperties( this.VariableDispenser );
            }

            if( _config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.API)  )
            {
                _config.PostDebugInformation( "ReinitializeMetaData called", DimensionMergeSCDConfiguration.DebugMessageType.API );
            }
            
            // The status is recorded before the rebuild runs; if the rebuild throws, the catch
            // below posts an error and the method still goes on to the completion debug event.
            _config.ValidationStatusSet(DTSValidationStatus.VS_NEEDSNEWMETADATA);

            try
            {
                _config.ReinitializeMetaData( VariableDispenser );
            }
            catch
            {
                // Only this fixed message reaches the package; the exception's own text is not
                // included.
                Messaging.PostError( base.ComponentMetaData, "Unable to reinitialize meta data." );
            }

            if( _config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.API)  )
            {
                _config.PostDebugInformation( "ReinitializeMetaData completed", DimensionMergeSCDConfiguration.DebugMessageType.API );
            }
        }

        /// <summary>
        /// Attaching an input triggers a full metadata rebuild so the configuration sees the newly
        /// connected upstream columns.
        /// </summary>
        public override void OnInputPathAttached( int inputID )
        {
            base.OnInputPathAttached( inputID );

            ReinitializeMetaData();
        }

        /// <summary>
        /// Only the base behaviour runs on detach; no metadata rebuild happens here.
        /// </summary>
        public override void OnInputPathDetached( int inputID ) // can't think of any reason why something would be done - everything called from ReinitializeMetaData
        {
            base.OnInputPathDetached( inputID );
        }

        /// <summary>
        /// Attaching an output rebuilds metadata and then validates; the status Validate returns is
        /// discarded, but the errors and warnings it posts still reach the package.
        /// </summary>
        public override void OnOutputPathAttached( int outputID )
        {
            base.OnOutputPathAttached( outputID );

            ReinitializeMetaData( );
            Validate( );
        }

        /// <summary>
        /// Compares the version in the class attribute with the version stored in the package
        /// metadata and upgrades only on a mismatch. Example: a component saved at 12 and loaded
        /// with CurrentVersion 14 calls _config.PerformUpgrade(12, ...) and then stores 14; a
        /// component already at 14 is left alone.
        /// </summary>
        public override void PerformUpgrade( int pipelineVersion )
        {
            // this is necessary because used to get information via plain attributes passed to system, now we must use dynamic attributes to support inner/outer true.  
            int currentVersion = ((Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute)(System.Attribute.GetCustomAttribute(this.GetType(), typeof(Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute), false))).CurrentVersion;
            int metadataVersion = base.ComponentMetaData.Version;

            if( currentVersion != metadataVersion )
            {
                if( _config == null )
                {
                    _config = new DimensionMergeSCDConfiguration( base.ComponentMetaData );
                }

                _config.PerformUpgrade( metadataVersion, VariableDispenser );

                // The new version is stored only after the configuration upgrade returns, so if
                // that upgrade throws the metadata keeps the old version.
                base.ComponentMetaData.Version = currentVersion;
            }
        }

        /// <summary>
        /// Runs in a fixed order: licence check, base validation, property read, component
        /// configuration, configuration validation, then forwarding of collected messages. Base
        /// failures return unchanged, a failed property read or configuration returns VS_ISBROKEN,
        /// an exception during configuration validation returns VS_ISCORRUPT, and otherwise the
        /// configuration's own status is returned.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus ret;

            // The licence check runs before any validation, so anything it throws leaves Validate
            // before base.Validate is reached.
            Licensing.CheckLicense( "IsDimensionMergeEnabled" );

            // call the base class
            // if this fails, subsequent operations are not possible as this is the minimum viable design that can serve as an object model
            // it is possible though that it could fail (listing issues in the collection), and we still proceed to check and add more
            ret = base.Validate();
            // Any base status other than VS_ISVALID is returned at once, and none of the checks
            // below run.
            if (ret != DTSValidationStatus.VS_ISVALID)
            {
                return ret;
            }

            // need to read component properties now because validate can be called external to PreExecute (and we want to validate the current configuration), and we can't rely
            // on OnInputPhtAttached being called if the attachment already exists in a package that is valdiated first time when being loaded into BIDS.
            try
            {
                if( _config == null)
                {
                    _config = new DimensionMergeSCDConfiguration(ComponentMetaData);
                }

                // Properties are re-read on every Validate call, even when the configuration
                // already exists, unlike ReinitializeMetaData.
                _config.ReadProperties(VariableDispenser);
            }
            catch (Exception ex)
            {
                Messaging.PostError( ComponentMetaData, "Component properties could not be read (" + ex.Message + ")" );
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if( _config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.API)  )
            {
                _config.PostDebugInformation( "Validate called", DimensionMergeSCDConfiguration.DebugMessageType.API );
            }

            try
            {
                _config.ConfigureComponent(); // try and configure the component with the current configuration
            }
            catch (Exception ex)
            {
                Messaging.PostError( ComponentMetaData, "Unable to configure component (" + ex.Message + ")" );
                return DTSValidationStatus.VS_ISBROKEN;
            }

            try
            {
                // This result replaces the base status, so the configuration alone decides what a
                // valid base design finally returns.
                ret = _config.Validate(VariableDispenser);

                // move messages from configuration validate (which is every added to configuration warnings/error collection by not by 
                // virtual methods in this compoennt which get called just after the return of base.Validate())
                // to the component warnings/error collection
                foreach (WarningOrError error in _config.WarningsAndErrors)
                {
                    // Each collected entry is posted as an error or a warning according to its
                    // IsError flag.
                    if (error.IsError)
                    {
                        Messaging.PostError(ComponentMetaData, error.Message);
                    }
                    else
                    {
                        Messaging.PostWarning(ComponentMetaData, error.Message);
                    }
                }
            }
            catch (Exception ex)
            {
                Messaging.PostError(ComponentMetaData, "Internal error (" + ex.Message + ") validating component.");
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            if( _config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.API)  )
            {
                _config.PostDebugInformation( "Validate completed", DimensionMergeSCDConfiguration.DebugMessageType.API );
            }

            return ret;
        }
        #endregion
        #region Data Path methods

        /// <summary>
        /// Prepares the run: reads properties, picks the thread count and queue type, caches column
        /// buffer indexes and SCD role columns, sets up SCD2 date handling, the surrogate key
        /// factory and audit values, resets counters and builds the match manager. Thread-count and
        /// column-caching failures only post an error and let execution continue, while surrogate
        /// key and audit failures are rethrown wrapped.
        /// </summary>
        public override void PreExecute()
        {
            ReadComponentProperties();

            if( _config.WantDebugInformationEvents( DimensionMergeSCDConfiguration.DebugMessageType.API ) )
            {
                _config.PostDebugInformation( "PreExecute called", DimensionMergeSCDConfiguration.DebugMessageType.API );
            }

            // Start time used for auditing this run; the threads-started flag is cleared so a
            // rerun starts from a fresh state.
            _auditStartTime = DateTime.Now;
            _threadsStarted = false;

            _numRuntimeThreads = _config.NumProcessingThreads;

            try
            {
                // A configured 0 means one thread per processor core. Example: 0 on an 8-core
                // machine gives 8, while a configured -2 becomes 1 through the Math.Max below.
                if( _numRuntimeThreads == 0 )
                {
                    _numRuntimeThreads = SSISUtility.SSISUtility.GetNumberOfProcessorCores();
                }
                _numRuntimeThreads = Math.Max( 1, _numRuntimeThreads );
            }
            catch (System.Exception exc)
            {
                if( Debugger.IsAttached )
                {
                    Debugger.Break();
                }

                // After this error the method continues with whatever value _numRuntimeThreads
                // held when the exception occurred.
                Messaging.PostError(ComponentMetaData, "Internal error (" + exc.Message + ") in PreExecute determining thread count.");
            }

            if( _config.WantDebugInformationEvents( DimensionMergeSCDConfiguration.DebugMessageType.Threading ) )
            {
                _config.PostDebugInformation( "Thread '" + Thread.CurrentThread.Name + "' (in PreExecute): Determined threadcount: " + _numRuntimeThreads, DimensionMergeSCDConfiguration.DebugMessageType.Threading );
            }

            // Exactly one thread gets the plain queue; any other count gets the concurrent
            // implementation.
            if( _numRuntimeThreads == 1 )
            {
                _inputQueue = new QueueSynchonizer<DimensionMergeSCDConfiguration.Input_Type, RowDetail>( new KeyStructComparer() );
            }
            else
            {
                _inputQueue = new ConcurrentQueueSynchonizer<DimensionMergeSCDConfiguration.Input_Type, RowDetail>( new KeyStructComparer() );
            }

            // Only attached inputs receive a queue, so an unattached special members input adds
            // nothing here.
            AddQueueIfInputAttached( _config.Input_ExistingDimension, DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension );
            AddQueueIfInputAttached( _config.Input_SourceSystem,      DimensionMergeSCDConfiguration.Input_Type.Source_System );                        
            AddQueueIfInputAttached( _config.Input_SpecialMembers,    DimensionMergeSCDConfiguration.Input_Type.Special_Members );

            #region Setup run variables

            try
            {
                _sortingOptimized = _config.ValidateIsSortingOptimized( false );

                _existingDimensionInputCache = new RuntimeInputCache( DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension, true, _config.Input_ExistingDimension.IsSorted );

                _runtimeInputColumnScd2EffectiveDate = null;
                _runtimeInputColumnScd2ExpiryDate = null;
                _runtimeInputColumnScd2Current = null;
                _runtimeInputColumnInferredMember = null;

                _runtimeInputColumnDefinitions = new DimensionMergeSCDConfiguration.InputColumnDefinitionList();
                _runtimeInputColumnDefinitions.TreatGuidsAsSqlGuids = _config.TreatGuidsAsSqlGuids;
                // The GUID flag is copied onto the configuration's list, the runtime list and,
                // below, the sort key list, so every list built from these columns carries the
                // same setting.
                _config.InputColumnDefinitions.TreatGuidsAsSqlGuids = _config.TreatGuidsAsSqlGuids;
                foreach ( DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn in _config.InputColumnDefinitions )
                {
                    if ( inputColumn.SCDColumnType != DimensionMergeSCDConfiguration.SCDColumnType.NotUsed ) // all of the possible buffer columns (for additions/updates)
                    {
                        _runtimeInputColumnDefinitions.Add( inputColumn );

                        try
                        {
                            // Each used column must be found in the Existing Dimension buffer; a
                            // failed lookup is rethrown to the outer catch, which posts an error
                            // and lets PreExecute continue.
                            inputColumn.ExistingDimensionBufferIndex = BufferManager.FindColumnByLineageID( _config.Input_ExistingDimension.Buffer, inputColumn.ExistingDimensionLineageID );
                        }
                        catch
                        {
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }

                            throw;
                        }

                        // If several columns carry the same role, the last one in configuration
                        // order is the one kept.
                        if ( inputColumn.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.SCD2EffectiveDate )
                        {
                            _runtimeInputColumnScd2EffectiveDate = inputColumn;
                        }
                        else if ( inputColumn.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.SCD2ExpiryDate )
                        {
                            _runtimeInputColumnScd2ExpiryDate = inputColumn;
                        }
                        else if ( inputColumn.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.SCD2CurrentRecord )
                        {
                            _runtimeInputColumnScd2Current = inputColumn;
                        }
                        else if ( inputColumn.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.InferredMemberIndicator )
                        {
                            _runtimeInputColumnInferredMember = inputColumn;
                        }
                    }
                }
                            
                // Example: business keys with sort key positions 2 and 1 come out ordered position
                // 1 then position 2.
                _runtimeSortKeyInputColumnDefinitions = _runtimeInputColumnDefinitions.GetItems( DimensionMergeSCDConfiguration.SCDColumnType.BusinessKey );
                _runtimeSortKeyInputColumnDefinitions.SortBySortKeyPosition();
                _runtimeSortKeyInputColumnDefinitions.TreatGuidsAsSqlGuids = _config.TreatGuidsAsSqlGuids;

                _runtimeIsScd2Enabled = _config.InputColumnDefinitions.IsSCD2Enabled;

                // Unlike the existing dimension cache, this cache is built without the extra true
                // argument.
                _specialMembersInputCache = new RuntimeInputCache( DimensionMergeSCDConfiguration.Input_Type.Special_Members, _config.Input_SpecialMembers.IsSorted );

                if ( _config.Input_SpecialMembers.IsAttached )
                {
                    foreach ( DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn in _config.InputColumnDefinitions )
                    {
                        // Only columns mapped to the special members input get a buffer index
                        // there; the rest keep whatever value they already had.
                        if ( inputColumn.SpecialMembersIsMapped )
                        {
                            try
                            {
                                inputColumn.SpecialMembersBufferIndex = BufferManager.FindColumnByLineageID( _config.Input_SpecialMembers.Buffer, inputColumn.SpecialMembersLineageID );
                            }
                            catch
                            {
                                if (Debugger.IsAttached)
                                {
                                    Debugger.Break();
                                }

                                throw;
                            }
                        }
                    }
                }
                else
                {
                    _specialMembersInputCache.SetCacheComplete(); // nothing to read from this input cache
                }

                _sourceSystemInputCache = new RuntimeInputCache( DimensionMergeSCDConfiguration.Input_Type.Source_System, _config.Input_SourceSystem.IsSorted );

                // Source system columns are resolved without an IsAttached check, unlike the
                // special members input above.
                foreach ( DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn in _config.InputColumnDefinitions )
                {
                    if ( inputColumn.SourceSystemIsMapped )
                    {
                        try
                        {
                            inputColumn.SourceSystemBufferIndex = BufferManager.FindColumnByLineageID( _config.Input_SourceSystem.Buffer, inputColumn.SourceSystemLineageID );
                        }
                        catch
                        {
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }

                            throw;
                        }
                    }
                }
            }
            catch (System.Exception exc)
            {
                if( Debugger.IsAttached )
                {
                    Debugger.Break();
                }

                // This catch posts an error but does not rethrow, so PreExecute goes on with
                // whatever state was built before the failure.
                Messaging.PostError(ComponentMetaData, "Internal error (" + exc.Message + ") in PreExecute caching processing information." );
            }

            if( _sortingOptimized && _config.MemoryOptimized )
            {
                bool fireAgain = true;
                ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "Using memory optimized processing", "", 0, ref fireAgain);
            }

            // SCD2 date handling is prepared with the variable dispenser before the surrogate key
            // factory is set up.
            _config.SCD2DateHandling.PreExecute( VariableDispenser );

            try
            {
                DimensionMergeSCDConfiguration.InputColumnDefinition surrogateKeyDefinition = _config.InputColumnDefinitions.GetItem( DimensionMergeSCDConfiguration.SCDColumnType.SurrogateKey );

                if ( surrogateKeyDefinition != null && _config.SurrogateKeyHandling.ManageKeys )
                {
                    // Defaults used when a variable is not found: seed 0, increment 1, seed not
                    // guaranteed. Example: a seed variable that returns no entries leaves the seed
                    // at 0 rather than failing.
                    decimal skSeed = 0;
                    bool skSeedGuaranteed = false;
                    decimal skIncrement = 1;

                    if ( _config.SurrogateKeyHandling.SeedByVariable )
                    {
                        try
                        {
                            IDTSVariables100 variables = null;
                            VariableDispenser.LockOneForRead( _config.SurrogateKeyHandling.SeedVariable, ref variables );
                            if ( variables != null && variables.Count > 0 )
                            {
                                // The value is unboxed as int and then widened to decimal for the
                                // factory.
                                skSeed = (int) variables[0].Value;
                                variables.Unlock();
                                // The guaranteed flag is taken from configuration only when the
                                // seed variable was actually read.
                                skSeedGuaranteed = _config.SurrogateKeyHandling.SeedVariableGuaranteed;
                            }
                        }
                        catch
                        {
                            Messaging.PostError( ComponentMetaData, "Unable to read Surrogate Key Seed variable '" + _config.SurrogateKeyHandling.SeedVariable + "'" );
                            throw;
                        }
                    }
                    else
                    {
                        skSeed = _config.SurrogateKeyHandling.SeedManual;
                    }

                    if ( _config.SurrogateKeyHandling.IncrementByVariable )
                    {
                        try
                        {
                            IDTSVariables100 variables = null;
                            VariableDispenser.LockOneForRead( _config.SurrogateKeyHandling.IncrementVariable, ref variables );
                            if ( variables != null && variables.Count > 0 )
                            {
                                skIncrement = (int) variables[0].Value;
                                variables.Unlock();
                            }
                        }
                        catch
                        {
                            Messaging.PostError( ComponentMetaData, "Unable to read Surrogate Key Increment variable '" + _config.SurrogateKeyHandling.IncrementVariable + "'" );
                            throw;
                        }
                    }
                    else
                    {
                        skIncrement = _config.SurrogateKeyHandling.IncrementManual;
                    }
                    
                    // The factory receives the column's data type, the seed and increment, and
                    // both the existing dimension and special members caches by ref.
                    _skFactory = new RuntimeSurrogateKeyFactory( surrogateKeyDefinition.DataType, skSeed, skSeedGuaranteed, skIncrement, surrogateKeyDefinition, ref _existingDimensionInputCache, ref _specialMembersInputCache );
                }
            }
            catch (Exception ex)
            {
                if( Debugger.IsAttached )
                {
                    Debugger.Break();
                }

                Messaging.PostError( ComponentMetaData, "Internal error (" + ex.Message + ") in PreExecute prepping Surrogate Key factory."  );

                // Unlike the earlier catches, this one rethrows wrapped, so a surrogate key setup
                // failure stops PreExecute.
                throw new Exception( "Error preparing surrogate key", ex );
            }

            try
            {
                // Each auditing column takes its value from its variable, and its unspecified
                // value is chosen by data type family: string, integral or date. A type in none of
                // these families leaves AuditValueUnspecified as it was.
                foreach ( DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn in _config.InputColumnDefinitions.GetItems( DimensionMergeSCDConfiguration.SCDColumnTypeGroup.Auditing ) )
                {
                    IDTSVariables100 variables = null;
                    VariableDispenser.LockOneForRead( inputColumn.AuditValueVariable, ref variables );
                    if ( variables != null && variables.Count > 0 )
                    {
                        inputColumn.AuditValue = variables[0].Value;
                        variables.Unlock();
                    }

                    if ( SSISUtility.DataTypeList.StringValued.Contains( inputColumn.DataType ) )
                    {
                        inputColumn.AuditValueUnspecified = inputColumn.AuditValueUnspecifiedString;
                    }
                    else if ( SSISUtility.DataTypeList.IntegralValued.Contains( inputColumn.DataType ) )
                    {
                        inputColumn.AuditValueUnspecified = inputColumn.AuditValueUnspecifiedInteger;
                    }
                    else if ( SSISUtility.DataTypeList.DateValued.Contains( inputColumn.DataType ) )
                    {
                        inputColumn.AuditValueUnspecified = inputColumn.AuditValueUnspecifiedDateTime;
                    }  
                }
            }
            catch (Exception ex)
            {
                if( Debugger.IsAttached )
                {
                    Debugger.Break();
                }

                Messaging.PostError( ComponentMetaData, "Internal error (" + ex.Message + ") in PreExecute prepping Auditing Column Values."  );

                // This failure is also rethrown wrapped, so PreExecute stops here.
                throw new Exception( "Error preparing auditing column values", ex );
            }

            // Every counter and audit figure below is reset, so values from a previous run on the
            // same instance do not carry over.
            _matchedKeysQueue = new HashQueue<KeyStruct>();

            _counterOutputUnchanged = 0;
            _counterOutputNew = 0;
            _counterOutputDeleted = 0;
            _counterOutputScd1Update = 0;
            _counterOutputScd2Expired = 0;
            _counterOutputScd2New = 0;
            _counterOutputInvalid = 0;

            _auditTimeOfFirstMatch = null;
            _auditCacheMaxSize = 0;
            _auditCacheAverageSizeTotal = 0;
            _auditCacheAverageSizeCount = 0;
            _auditCacheSortOptimizationHits = 0;

            _auditTimeOfFirstOutput = null;
            _auditOutputRateLastTime = null;

            // Left null here while the back-pressure stopwatch is created new, so both timing
            // figures start empty for each run.
            _delayBufferArrival = null;
            _delayPipelineBackPressure = new StopwatchThreadsafe();

            _statistics = new StatisticsStruct();
            _threadExceptions = new List<Exception>();

            // The debug delegate is passed only when business-key matching debug events are
            // wanted; otherwise the manager gets null.
            MatchKeyThreadManager.PostDebugInformation postDebugMethod = null;
            if ( _config.WantDebugInformationEvents( DimensionMergeSCDConfiguration.DebugMessageType.BKMatching ) )
            {
                postDebugMethod = new MatchKeyThreadManager.PostDebugInformation( _config.PostDebugInformation );
            }

            // The manager shares the same cache instances, matched-keys queue, thread count and
            // statistics object that this class holds.
            _threadMatchKeysManager = new MatchKeyThreadManager( _existingDimensionInputCache, _specialMembersInputCache, _sourceSystemInputCache, _matchedKeysQueue, postDebugMethod, _numRuntimeThreads, _statistics );

            #endregion

            if( _config.WantDebugInformationEvents( DimensionMergeSCDConfiguration.DebugMessageType.API ) )
            {
                _config.PostDebugInformation( "PreExecute completed", DimensionMergeSCDConfiguration.DebugMessageType.API );
            }
        }

        /// <summary>
        /// Registers a queue for the given input type only when that input has a path attached.
        /// </summary>
        private void AddQueueIfInputAttached(IDTSInput100 input, DimensionMergeSCDConfiguration.Input_Type inputName)
        {
            if ( input.IsAttached )
            {
                _inputQueue.Add( inputName );
            }
        }

        /// <summary>
        /// Creates the configuration if needed and reads its properties; a failure posts an error
        /// naming PreExecute, its only caller here, and is not rethrown, so PreExecute carries on
        /// with whatever the configuration then holds.
        /// </summary>
        private void ReadComponentProperties()
        {
            try
            {
                if( _config == null )
                {
                    _config = new DimensionMergeSCDConfiguration( ComponentMetaData );
                }

                _config.ReadProperties( VariableDispenser );
            }
            catch (Exception ex)
            {
                if( Debugger.IsAttached )
                {
                    Debugger.Break();
                }

                Messaging.PostError( ComponentMetaData, "Internal error (" + ex.Message + ") in PreExecute reading component properties."  );
            }
        }

        #endregion
    }
}
