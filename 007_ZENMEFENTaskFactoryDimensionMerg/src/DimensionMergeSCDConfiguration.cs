/*
 * Holds the design-time configuration of an SSIS pipeline component that has three inputs
 * (existing dimension, source system, special members) and nine outputs, along with its SCD,
 * hashing, threading, warning and debug settings. Each output is kept as a pair: the live
 * IDTSOutput100 in the component metadata and an OutputColumnDefinitionList that records which
 * columns belong on it. ReinitializeMetaDataOfOutput reconciles one such list with the current
 * input column definitions and the special columns for that output type. It then creates, updates
 * or removes the real output and its columns to match. Inputs and outputs are created with an
 * enum-named custom property and are found again by comparing their Name with the enum's GetName.
 */
using System;
using System.Collections.Generic;

using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using SSISUtility;
using System.Linq;
using System.Runtime.InteropServices;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
	public partial class DimensionMergeSCDConfiguration
	{
		/// <summary>
		/// Every input and output is created, looked up and removed through this metadata's
		/// InputCollection and OutputCollection.
		/// </summary>
		private IDTSComponentMetaData100 _componentMetaData;

		private IDTSInput100 _input_ExistingDimension;
		/// <summary>
		/// Column definitions for the existing dimension input. ReinitializeMetaDataOfOutput looks
		/// them up by existing-dimension lineage ID or by column name, and copies their data types
		/// onto output columns.
		/// </summary>
		private InputColumnDefinitionList _inputColumnDefinitions;

		private IDTSInput100 _input_SourceSystem;
		private IDTSInput100 _input_SpecialMembers;

		/// <summary>
		/// Each output field is paired with a definition list below it.
		/// ReinitializeMetaDataOfOutput sets the output field to null when its list has no wanted
		/// columns, so readers of these fields must allow for null.
		/// </summary>
		private IDTSOutput100 _output_Unchanged;
		private OutputColumnDefinitionList _outputColumnDefinitionList_Unchanged;

		private IDTSOutput100 _output_New;
		private OutputColumnDefinitionList _outputColumnDefinitionList_New;

		private IDTSOutput100 _output_Deleted;
		private OutputColumnDefinitionList _outputColumnDefinitionList_Deleted;

		private IDTSOutput100 _output_UpdatedSCD1;
		private OutputColumnDefinitionList _outputColumnDefinitionList_UpdatedSCD1;

		private IDTSOutput100 _output_ExpiredSCD2;
		private OutputColumnDefinitionList _outputColumnDefinitionList_ExpiredSCD2;

		private IDTSOutput100 _output_NewSCD2;
		private OutputColumnDefinitionList _outputColumnDefinitionList_NewSCD2;

		private IDTSOutput100 _output_InvalidInput;
		private OutputColumnDefinitionList _outputColumnDefinitionList_InvalidInput;

		private IDTSOutput100 _output_Auditing;
		private OutputColumnDefinitionList _outputColumnDefinitionList_Audit;

		private IDTSOutput100 _output_Statistics;
		private OutputColumnDefinitionList _outputColumnDefinitionList_Statistics;

		/// <summary>
		/// The setters of ObsoleteRouteSCD2NewRowsToNew and ObsoleteRouteDeletedRowsToSCD2Expired
		/// flip the IsWantedOnOutput flags of the New SCD2 and Deleted lists when these change.
		/// </summary>
		private bool _obsolete_RouteSCD2NewRowsToNewOutput;
		private bool _obsolete_RouteDeletedRowsToSCD2ExpiredOutput;

		private int _numProcessingThreads;
		private SSISUtility.Hashing.HashAlgorithm _hashingAlgorithm;

		private SCD2DateHandler _scd2DateHandler;

		private string _scd2CurrentMemberStringTrue;
		private string _scd2CurrentMemberStringFalse;
		private decimal _scd2CurrentMemberIntegerTrue;
		private string _inferredMemberStringTrue;
		private string _inferredMemberStringFalse;
		private decimal _inferredMemberIntegerTrue;
		private bool _suppressWarningForUnspecifiedSK;
		private bool _suppressWarningForSortOptimizing;
		private bool _suppressWarningForSKOptimizing;
		
		private bool _debugDisableThreading;

		private string _counterInputExistingDimension;
		private string _counterInputSourceSystem;
		private string _counterInputSpecialMembers;
		private string _counterOutputUnchanged;
		private string _counterOutputNew;
		private string _counterOutputDeleted;
		private string _counterOutputSCD1Update;
		private string _counterOutputSCD2Expired;
		private string _counterOutputSCD2New;
		private string _counterOutputInvalidInput;

		bool _memoryOptimized;
		bool _treatGuidsAsSqlGuids;

		/// <summary>
		/// Exposed through WarningsAndErrors.
		/// </summary>
		List<WarningOrError> _validationWarningsOrErrors;
		SurrogateKeyHandler _surrogateKeyHandler;
		decimal _scd2CurrentMemberIntegerFalse;
		decimal _inferredMemberIntegerFalse;
		int _processingTimeout;
		System.Drawing.Size _lastWindowSize;
		/// <summary>
		/// Kept free of duplicates by SetDebugShow, so a single Remove is enough to clear a type.
		/// </summary>
		List<DebugMessageType> _debugMessageTypes;

		/// <summary>
		/// The output and its list are passed by ref because the method edits the list in place and
		/// may replace the output reference: it becomes a new output when one is needed, or null
		/// when the output is removed. The method runs in four phases. It prunes or remaps existing
		/// definitions, adds any missing input columns, adds any missing special columns, and then
		/// syncs the real output columns with the wanted definitions.
		/// </summary>
		private void ReinitializeMetaDataOfOutput(Output_Type outputType, ref OutputColumnDefinitionList outputColumnDefinitionList, ref IDTSOutput100 output)
		{
			try
			{
				// There is no increment clause. The index moves forward only when an item is kept,
				// because RemoveAt shifts later items down into the current slot.
				for (int outColIndex = 0; outColIndex < outputColumnDefinitionList.Count; )
				{
					OutputColumnDefinition outColDef = outputColumnDefinitionList[outColIndex];
					if (outColDef.SourceType == OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput)
					{
						// First tries to match the definition to an input column by its stored
						// existing-dimension lineage ID.
						InputColumnDefinition inputColumnDefinition = _inputColumnDefinitions.GetItemByExistingDimension(outColDef.MappedToExistingDimensionLineageID);
						if (inputColumnDefinition != null)
						{
							// A matched column stays only if its SCD column type is allowed on
							// this output. Its name is refreshed from the input column, so a
							// renamed existing-dimension column carries its new name through.
							if (inputColumnDefinition.SCDColumnType.IsMemberOf(outputColumnDefinitionList.CanIncludeSCDColumnTypes))
							{
								outColDef.Name = inputColumnDefinition.ExistingDimensionColumnName;
								++outColIndex;
							}
							else
							{
								// The column type is no longer allowed on this output, so the
								// definition is dropped.
								outputColumnDefinitionList.RemoveAt(outColIndex);
							}
						}
						else
						{
							// The lineage ID did not resolve, so the method falls back to matching
							// by name. The definition is remapped only if no other definition
							// already points at that input column and its type is allowed. This
							// keeps a single definition per input column.
							inputColumnDefinition = _inputColumnDefinitions.GetItemByExistingDimension(outColDef.Name);
							if (inputColumnDefinition != null && !outputColumnDefinitionList.ContainsMappingToExistingDimension(inputColumnDefinition.ExistingDimensionLineageID) && inputColumnDefinition.SCDColumnType.IsMemberOf(outputColumnDefinitionList.CanIncludeSCDColumnTypes))
							{
								outColDef.MappedToExistingDimensionLineageID = inputColumnDefinition.ExistingDimensionLineageID;
								++outColIndex;
							}
							else
							{
								outputColumnDefinitionList.RemoveAt(outColIndex);
							}
						}
					}
					else
					{
						// Definitions that are not from an input are special columns. They are
						// dropped when the name is unknown or the column does not apply to this
						// output type.
						OutputSpecialColumn specialCol = OutputSpecialColumn.GetColumn(outColDef.Name);
						if (specialCol == null || !specialCol.ApplicableOutputs.Contains(outputType))
						{
							outputColumnDefinitionList.RemoveAt(outColIndex);
						}
						else
						{
							++outColIndex;
						}
					}
				}

				// Adds input columns of an allowed type that no definition maps to yet. By
				// operator precedence the wanted flag is (output exists and is attached) OR (any
				// definition in the list is wanted). For example, a new column added to a detached
				// output whose list already has one wanted column is added as wanted.
				foreach (InputColumnDefinition inCol in _inputColumnDefinitions)
				{
					if (inCol.SCDColumnType.IsMemberOf(outputColumnDefinitionList.CanIncludeSCDColumnTypes) && !outputColumnDefinitionList.ContainsMappingToExistingDimension(inCol.ExistingDimensionLineageID))
						outputColumnDefinitionList.Add(new OutputColumnDefinition(OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput, inCol.ExistingDimensionLineageID, inCol.ExistingDimensionColumnName, output != null && output.IsAttached || outputColumnDefinitionList.Any(x => x.IsWantedOnOutput)));
				}

				// Adds each special column defined for this output type whose name is not already
				// in the list.
				foreach (OutputSpecialColumn specialCol in OutputSpecialColumn.GetColumns(outputType))
				{
					if (!outputColumnDefinitionList.Contains(specialCol.Name))
					{
						outputColumnDefinitionList.Add(new OutputColumnDefinition(specialCol));
					}
				}

				// With no wanted columns the output is removed from the metadata and the caller's
				// reference is cleared. If the output was already null, nothing happens.
				if (outputColumnDefinitionList.CountWanted == 0)
				{
					if (output != null)
					{
						_componentMetaData.OutputCollection.RemoveObjectByID(output.ID);
						output = null;
					}
				}
				else
				{
					if (output == null)
					{
						// At least one column is wanted and the output does not exist yet, so it
						// is created.
						output = DefineAnOutput(outputType);
					}

					foreach (OutputColumnDefinition outColDef in outputColumnDefinitionList)
					{
						if (outColDef.IsWantedOnOutput)
						{
							// Looks for an existing output column whose LineageID equals the
							// definition's LineageID.
							IDTSOutputColumn100 outColumn = null;
							foreach (IDTSOutputColumn100 testOutColumn in output.OutputColumnCollection)
							{
								if (testOutColumn.LineageID == outColDef.LineageID)
								{
									outColumn = testOutColumn;
									break;
								}
							}
							if (outColumn == null)
							{
								// Falls back to a same-named column, but only one whose lineage ID
								// is not claimed by another definition in the list, so one column
								// is never shared by two definitions.
								foreach (IDTSOutputColumn100 testOutColumn in output.OutputColumnCollection)
								{
									if (testOutColumn.Name == outColDef.Name && !outputColumnDefinitionList.Contains(testOutColumn.LineageID))
									{
										outColumn = testOutColumn;
										break;
									}
								}
							}
							// Neither lookup found a column, so a new one is created.
							if (outColumn == null)
								outColumn = output.OutputColumnCollection.New();
							outColumn.Name = outColDef.Name;
							if (outColDef.SourceType == OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput)
							{
								// Phase one kept only FromInput definitions that resolve to an
								// input column, so this lookup is expected to find one.
								InputColumnDefinition inputColumnDefinition = InputColumnDefinitions.GetItemByExistingDimension(outColDef.MappedToExistingDimensionLineageID);
								outColumn.SetDataTypeProperties(inputColumnDefinition.DataType, inputColumnDefinition.Length, inputColumnDefinition.Precision, inputColumnDefinition.Scale, inputColumnDefinition.CodePage);
							}
							else
							{
								OutputSpecialColumn specialColumn = OutputSpecialColumn.GetColumn(outColDef.Name);
								outColumn.SetDataTypeProperties(specialColumn.DataType, specialColumn.Length, specialColumn.Precision, specialColumn.Scale, specialColumn.CodePage);
							}
							// Records the column's ID in the definition. The final loop uses it to
							// pair output columns with their definitions.
							outColDef.LineageID = outColumn.ID;
						}
					}

					// Walks backwards so that RemoveObjectByIndex does not shift columns that have
					// not been checked yet. Any column without a definition, or whose definition
					// is not wanted, is removed.
					for (int outColIndex = output.OutputColumnCollection.Count - 1; outColIndex >= 0; --outColIndex)
					{
						OutputColumnDefinition outColDef = outputColumnDefinitionList.GetItem(output.OutputColumnCollection[outColIndex].LineageID);
						if (outColDef == null || !outColDef.IsWantedOnOutput)
						{
							output.OutputColumnCollection.RemoveObjectByIndex(outColIndex);
						}
					}
				}
			}
			catch (COMException Ex)
			{
				// Breaks into an attached debugger, then rethrows the COM failure as a plain
				// Exception carrying the message built by GetSSISErrorMessage.
				if (System.Diagnostics.Debugger.IsAttached)
					System.Diagnostics.Debugger.Break();
				throw new Exception(SSISUtility.SSISUtility.GetSSISErrorMessage(_componentMetaData, Ex));
			}
		}

		internal IDTSInput100 Input_ExistingDimension
		{ get { return _input_ExistingDimension; } }
		internal InputColumnDefinitionList InputColumnDefinitions
		{ get { return _inputColumnDefinitions; } }

		/// <summary>
		/// Any ID that matches neither the source-system input nor the special-members input is
		/// reported as Existing_Dimension, including unknown IDs. Both of those input fields must
		/// be set before this is called.
		/// </summary>
		internal Input_Type GetInputType(int inputID)
		{
			if (_input_SourceSystem.ID == inputID)
				return Input_Type.Source_System;
			if (_input_SpecialMembers.ID == inputID)
				return Input_Type.Special_Members;
			return Input_Type.Existing_Dimension;
		}

		internal IDTSInput100 Input_SpecialMembers
		{ get { return _input_SpecialMembers; } }

		internal IDTSInput100 Input_SourceSystem
		{ get { return _input_SourceSystem; } }

		internal IDTSOutput100 Output_Unchanged
		{ get { return _output_Unchanged; } }

		internal OutputColumnDefinitionList OutputColumnDefinitionList_Unchanged
		{ get { return _outputColumnDefinitionList_Unchanged; } }

		internal IDTSOutput100 Output_New
		{ get { return _output_New; } }

		internal OutputColumnDefinitionList OutputColumnDefinitionList_New
		{ get { return _outputColumnDefinitionList_New; } }

		internal IDTSOutput100 Output_Deleted
		{ get { return _output_Deleted; } }

		internal OutputColumnDefinitionList OutputColumnDefinitionList_Deleted
		{ get { return _outputColumnDefinitionList_Deleted; } }

		internal IDTSOutput100 Output_UpdatedSCD1
		{ get { return _output_UpdatedSCD1; } }

		internal OutputColumnDefinitionList OutputColumnDefinitionList_SCD1Updated
		{ get { return _outputColumnDefinitionList_UpdatedSCD1; } }

		internal IDTSOutput100 Output_ExpiredSCD2
		{ get { return _output_ExpiredSCD2; } }

		internal OutputColumnDefinitionList OutputColumnDefinitionList_SCD2Expired
		{ get { return _outputColumnDefinitionList_ExpiredSCD2; } }

		internal IDTSOutput100 Output_NewSCD2
		{ get { return _output_NewSCD2; } }

		internal OutputColumnDefinitionList OutputColumnDefinitionList_SCD2New
		{ get { return _outputColumnDefinitionList_NewSCD2; } }

		internal IDTSOutput100 Output_InvalidInput
		{ get { return _output_InvalidInput; } }

		internal OutputColumnDefinitionList OutputColumnDefinitionList_InvalidInput
		{ get { return _outputColumnDefinitionList_InvalidInput; } }

		internal IDTSOutput100 Output_Auditing
		{ get { return _output_Auditing; } }

		internal OutputColumnDefinitionList OutputColumnDefinitionList_Auditing
		{ get { return _outputColumnDefinitionList_Audit; } }

		internal IDTSOutput100 Output_Statistics
		{ get { return _output_Statistics; } }

		internal OutputColumnDefinitionList OutputColumnDefinitionList_Statistics
		{ get { return _outputColumnDefinitionList_Statistics; } }

		/// <summary>
		/// Maps an output type to its field. The result is null for an output that
		/// ReinitializeMetaDataOfOutput removed or never created. An enum value not listed here
		/// throws ApplicationException.
		/// </summary>
		internal IDTSOutput100 GetOutput(Output_Type outputType)
		{
			switch (outputType)
			{
				case Output_Type.Unchanged:
					return _output_Unchanged;
				case Output_Type.New:
					return _output_New;
				case Output_Type.Deleted:
					return _output_Deleted;
				case Output_Type.Updated_SCD1:
					return _output_UpdatedSCD1;
				case Output_Type.Expired_SCD2_with_SCD1_Changes:
					return _output_ExpiredSCD2;
				case Output_Type.New_SCD2:
					return _output_NewSCD2;
				case Output_Type.Invalid_Input:
					return _output_InvalidInput;
				case Output_Type.Auditing:
					return _output_Auditing;
				case Output_Type.Statistics:
					return _output_Statistics;
				default:
					throw new ApplicationException("Unexpected Output Type");
			}
		}

		/// <summary>
		/// The same mapping as GetOutput, returning the definition list instead of the output.
		/// </summary>
		internal OutputColumnDefinitionList GetOutputColumnDefinitionList(Output_Type outputType)
		{
			switch (outputType)
			{
				case Output_Type.Unchanged:
					return _outputColumnDefinitionList_Unchanged;
				case Output_Type.New:
					return _outputColumnDefinitionList_New;
				case Output_Type.Deleted:
					return _outputColumnDefinitionList_Deleted;
				case Output_Type.Updated_SCD1:
					return _outputColumnDefinitionList_UpdatedSCD1;
				case Output_Type.Expired_SCD2_with_SCD1_Changes:
					return _outputColumnDefinitionList_ExpiredSCD2;
				case Output_Type.New_SCD2:
					return _outputColumnDefinitionList_NewSCD2;
				case Output_Type.Invalid_Input:
					return _outputColumnDefinitionList_InvalidInput;
				case Output_Type.Auditing:
					return _outputColumnDefinitionList_Audit;
				case Output_Type.Statistics:
					return _outputColumnDefinitionList_Statistics;
				default:
					throw new ApplicationException("Unexpected Output Type");
			}
		}

		internal bool ObsoleteRouteSCD2NewRowsToNew
		{
			get { return _obsolete_RouteSCD2NewRowsToNewOutput; }
			// Changing from true to false marks every New SCD2 definition as wanted, and changing
			// from false to true marks every one as unwanted. Setting the current value again
			// leaves the flags alone. ReinitializeMetaDataOfOutput reads these flags when it
			// decides which columns and outputs to keep.
			set
			{
				if (this._obsolete_RouteSCD2NewRowsToNewOutput && !value)
					foreach (var def in this._outputColumnDefinitionList_NewSCD2)
						def.IsWantedOnOutput = true;
				else if (!this._obsolete_RouteSCD2NewRowsToNewOutput && value)
					foreach (var def in this._outputColumnDefinitionList_NewSCD2)
						def.IsWantedOnOutput = false;
				this._obsolete_RouteSCD2NewRowsToNewOutput = value;
			}
		}
		internal bool ObsoleteRouteDeletedRowsToSCD2Expired
		{
			get { return _obsolete_RouteDeletedRowsToSCD2ExpiredOutput; }
			// Works like ObsoleteRouteSCD2NewRowsToNew, but on the Deleted output's definitions.
			set
			{
				if (this._obsolete_RouteDeletedRowsToSCD2ExpiredOutput && !value)
					foreach (var def in this._outputColumnDefinitionList_Deleted)
						def.IsWantedOnOutput = true;
				else if (!this._obsolete_RouteDeletedRowsToSCD2ExpiredOutput && value)
					foreach (var def in this._outputColumnDefinitionList_Deleted)
						def.IsWantedOnOutput = false;
				this._obsolete_RouteDeletedRowsToSCD2ExpiredOutput = value;
			}
		}

		internal string CounterInputExistingDimension
		{
			get { return _counterInputExistingDimension; }
			set { _counterInputExistingDimension = value; }
		}
		internal string CounterInputSourceSystem
		{
			get { return _counterInputSourceSystem; }
			set { _counterInputSourceSystem = value; }
		}
		internal string CounterInputSpecialMembers
		{
			get { return _counterInputSpecialMembers; }
			set { _counterInputSpecialMembers = value; }
		}
		internal string CounterOutputUnchanged
		{
			get { return _counterOutputUnchanged; }
			set { _counterOutputUnchanged = value; }
		}
		internal string CounterOutputNew
		{
			get { return _counterOutputNew; }
			set { _counterOutputNew = value; }
		}
		internal string CounterOutputDeleted
		{
			get { return _counterOutputDeleted; }
			set { _counterOutputDeleted = value; }
		}
		internal string CounterOutputSCD1Update
		{
			get { return _counterOutputSCD1Update; }
			set { _counterOutputSCD1Update = value; }
		}
		internal string CounterOutputSCD2Expired
		{
			get { return _counterOutputSCD2Expired; }
			set { _counterOutputSCD2Expired = value; }
		}
		internal string CounterOutputSCD2New
		{
			get { return _counterOutputSCD2New; }
			set { _counterOutputSCD2New = value; }
		}
		internal string CounterOutputInvalidInput
		{
			get { return _counterOutputInvalidInput; }
			set { _counterOutputInvalidInput = value; }
		}

		internal List<WarningOrError> WarningsAndErrors
		{ get { return _validationWarningsOrErrors; } }

		internal int NumProcessingThreads { get { return _numProcessingThreads; } set { _numProcessingThreads = value; } }

		internal SSISUtility.Hashing.HashAlgorithm HashingAlgorithm { get { return _hashingAlgorithm; } set { _hashingAlgorithm = value; } }

		internal SurrogateKeyHandler SurrogateKeyHandling
		{ get { return _surrogateKeyHandler; } }
		/// <summary>
		/// Adds a new input named after the enum value. It attaches a custom property, named by the
		/// Input_Type enum's GetEnumName, that holds the type itself. The new input is not
		/// returned.
		/// </summary>
		private void DefineAnInput(Input_Type inputType)
		{
			IDTSInput100 input = _componentMetaData.InputCollection.New();
			input.Name = inputType.GetName();
			IDTSCustomProperty100 prop = input.CustomPropertyCollection.New();
			prop.Name = typeof(Input_Type).GetEnumName();
			prop.Value = inputType;
		}

		/// <summary>
		/// Returns the first input whose Name equals the enum's GetName, or null if there is none.
		/// Because lookup goes by name, an input renamed elsewhere will not be found.
		/// </summary>
		private IDTSInput100 RetrieveAnInputByType(Input_Type inputType)
		{
			IDTSInput100 foundInput = null;

			foreach (IDTSInput100 input in _componentMetaData.InputCollection)
			{
				if (input.Name == inputType.GetName())
				{
					foundInput = input;
					break;
				}
			}

			return foundInput;
		}

		/// <summary>
		/// Creates an output named after the enum value, with SynchronousInputID set to 0, which
		/// makes it asynchronous in the SSIS pipeline. It also has HasSideEffects set to false and
		/// carries a custom property recording its Output_Type.
		/// </summary>
		private IDTSOutput100 DefineAnOutput(Output_Type outputType)
		{
			IDTSOutput100 output = _componentMetaData.OutputCollection.New();
			output.Name = outputType.GetName();
			output.HasSideEffects = false;
			output.SynchronousInputID = 0;
			IDTSCustomProperty100 prop = output.CustomPropertyCollection.New();
			prop.Name = typeof(Output_Type).GetEnumName();
			prop.Value = outputType;

			return output;
		}

		/// <summary>
		/// Returns the first output whose Name equals the enum's GetName, or null.
		/// ReinitializeMetaDataOfOutput can remove outputs, so a null result is normal.
		/// </summary>
		private IDTSOutput100 RetrieveAnOutputByType(Output_Type outputType)
		{
			IDTSOutput100 foundOutput = null;

			foreach (IDTSOutput100 output in _componentMetaData.OutputCollection)
			{
				if (output.Name == outputType.GetName())
				{
					foundOutput = output;
					break;
				}
			}

			return foundOutput;
		}

		/// <summary>
		/// The integer false values are decimals, matching their true counterparts in
		/// SCD2CurrentMemberTrueValueForIntegers and InferredMemberTrueValueForIntegers.
		/// </summary>
		internal decimal SCD2CurrentMemberFalseValueForIntegers { get { return this._scd2CurrentMemberIntegerFalse; } set { this._scd2CurrentMemberIntegerFalse = value; } }
		internal decimal InferredMemberFalseValueForIntegers { get { return this._inferredMemberIntegerFalse; } set { this._inferredMemberIntegerFalse = value; } }

		internal bool SuppressWarningForSortOptimizing
		{
			get { return _suppressWarningForSortOptimizing; }
			set { _suppressWarningForSortOptimizing = value; }
		}
		internal bool SuppressWarningForSurrogateKeyOptimizing
		{
			get { return _suppressWarningForSKOptimizing; }
			set { _suppressWarningForSKOptimizing = value; }
		}
		internal bool SuppressWarningForUnspecifiedSurrogateKey
		{
			get { return _suppressWarningForUnspecifiedSK; }
			set { _suppressWarningForUnspecifiedSK = value; }
		}

		internal bool MemoryOptimized { get { return _memoryOptimized; } set { _memoryOptimized = value; } }
		internal bool TreatGuidsAsSqlGuids { get { return _treatGuidsAsSqlGuids; } set { _treatGuidsAsSqlGuids = value; } }
		internal int ProcessingTimeout
		{
			get { return _processingTimeout; }
			set { _processingTimeout = value; }
		}
		internal SCD2DateHandler SCD2DateHandling
		{ get { return _scd2DateHandler; } }

		internal string SCD2CurrentMemberTrueValueForStrings
		{
			get { return _scd2CurrentMemberStringTrue; }
			set { _scd2CurrentMemberStringTrue = value; }
		}
		internal string SCD2CurrentMemberFalseValueForStrings
		{
			get { return _scd2CurrentMemberStringFalse; }
			set { _scd2CurrentMemberStringFalse = value; }
		}
		internal decimal SCD2CurrentMemberTrueValueForIntegers
		{
			get { return _scd2CurrentMemberIntegerTrue; }
			set { _scd2CurrentMemberIntegerTrue = value; }
		}
		internal string InferredMemberTrueValueForStrings
		{
			get { return _inferredMemberStringTrue; }
			set { _inferredMemberStringTrue = value; }
		}
		internal string InferredMemberFalseValueForStrings
		{
			get { return _inferredMemberStringFalse; }
			set { _inferredMemberStringFalse = value; }
		}
		internal decimal InferredMemberTrueValueForIntegers
		{
			get { return _inferredMemberIntegerTrue; }
			set { _inferredMemberIntegerTrue = value; }
		}

		internal System.Drawing.Size LastWindowSize
		{
			get { return _lastWindowSize; }
			set { _lastWindowSize = value; }
		}

		/// <summary>
		/// True only when the message type is currently in the shown list.
		/// </summary>
		internal bool GetDebugShow(DebugMessageType messageType)
		{
			return _debugMessageTypes.Contains(messageType);
		}

		/// <summary>
		/// Adds the type only when it is absent and removes it when show is false. Because of this
		/// the list holds each type at most once.
		/// </summary>
		internal void SetDebugShow(DebugMessageType messageType, bool show)
		{
			if (show && !_debugMessageTypes.Contains(messageType))
				_debugMessageTypes.Add(messageType);
			else if (!show)
				_debugMessageTypes.Remove(messageType);
		}

		internal bool DebugDisableThreading
		{
			get { return _debugDisableThreading; }
			set { _debugDisableThreading = value; }
		}
	}
}
