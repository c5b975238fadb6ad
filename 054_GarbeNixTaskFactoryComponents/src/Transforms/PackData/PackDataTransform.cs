/*
 * Implements an SSIS data flow transform that takes one or more sorted inputs, caches their rows
 * in an in-memory DataSet, and runs the cache writer's WriteData on a background task that feeds a
 * single packed NTEXT output column. At design time, attaching the first input marks it as the
 * main input and mirrors its columns into the output beside the packed column. Validate and
 * ReinitializeMetaData keep the output in step with the main input and check that every column in
 * a parent/child link is a sort key. At run time SetupForExecute builds the cache and starts the
 * writer, PrimeOutput hands the output buffer to the cache data provider, ProcessBuffer queues
 * each input's rows, and FinalizeInput closes the output once every input has reached end of data.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using GarbeNix.TaskFactory.Components.CacheWriters;
using GarbeNix.TaskFactory.Components.QueueWrappers;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using GarbeNix.TaskFactory.ConnectionManagers120;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Transforms.PackData
{
	[EditorBrowsable (System.ComponentModel.EditorBrowsableState.Never), ComVisible (false), DtsPipelineComponent (ComponentType = ComponentType.Transform, LocalizationType = typeof (PackDataTransform), UITypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.PackData.PackDataTransformUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39", CurrentVersion = 3, IconResource = "GarbeNix.TaskFactory.Components.Resources.PackColumns.ico", DisplayName = "TF Pack Data Transform")]
	public class PackDataTransform : MultipleInputDestinationBase, IDisposable
	{
		/// <summary>
		/// HRESULT passed to every FireErrorWithArgs call in this class.
		/// </summary>
		private const int ComponentErrorHResult = -1073548540;

		/// <summary>
		/// Holds one DataTable per input, named after the input. BuildBufferCache fills it,
		/// InputCacheDataProvider wraps it, and Dispose releases it.
		/// </summary>
		private readonly DataSet _bufferCache = new DataSet ();
		/// <summary>
		/// Maps each input column lineage ID to "InputName.ColumnName", for example 42 to
		/// "Orders.CustomerId", so that "#" lineage references in ParentColumn values can be turned
		/// into names.
		/// </summary>
		readonly Dictionary<int, string> _columnLineageIds = new Dictionary<int, string> ();

		/// <summary>
		/// Created in SetupForExecute. ProcessBuffer sends it row batches and FinalizeInput marks
		/// each input's end of data on it.
		/// </summary>
		private InputCacheWriter _cacheWriter;
		private IInputCacheWriter _cachePackedWriter;
		/// <summary>
		/// Runs the writer's WriteData loop. FinalizeInput waits on it before ending the output
		/// rowset.
		/// </summary>
		private System.Threading.Tasks.Task _task;
		private IInputCacheDataProvider _cacheDataProvider;
		/// <summary>
		/// Set in PrimeOutput and stays null if the output was never primed, so FinalizeInput
		/// checks it before use.
		/// </summary>
		private IPipelineBufferWrapper _outputBuffer;
		private PackedDataFormatEnum _templateFormat;

		/// <summary>
		/// Choices stored in the "Pack Data Template Format" component property. SetupComponent and
		/// UpgradeComponent default it to Delimited.
		/// </summary>
		public enum TemplateTypeEnum
		{
			Delimited,
			Xml,
			Json
		}

		/// <summary>
		/// Runs when the component is first created. It adds the single non-error output and the
		/// template and template-format properties.
		/// </summary>
		protected override void SetupComponent ()
		{
			base.SetupComponent ();

			// The main input has no error output, so its error rows are marked as not used.
			MainInput.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;

			var outputPacked = ComponentMetaData.OutputCollection.New ();
			outputPacked.Name = "Output";
			outputPacked.IsErrorOut = false;

			// The template starts empty, and Validate reports the component as broken until one is
			// entered.
			MetadataHelpers.CreateCustomPropertyInCollection ( ComponentMetaData.CustomPropertyCollection, "Pack Data Template", "Template used to pack data", string.Empty, string.Empty, true );
			MetadataHelpers.CreateCustomPropertyInCollection ( ComponentMetaData.CustomPropertyCollection, "Pack Data Template Format", "Format used to generate the pack data and escaping data correctly", TemplateTypeEnum.Delimited, typeof ( TemplateTypeEnum ).AssemblyQualifiedName, true );
		}

		/// <summary>
		/// The cache must exist before the writer is built, because the writer takes the data
		/// provider. The value read from "Pack Data Template" is passed to the packed-data writer
		/// as its template text.
		/// </summary>
		protected override void SetupForExecute ()
		{
			_cacheDataProvider = BuildBufferCache ();

			var input = GetMainInput ();
			var packedColumnLineageId = GetPackedDataColumnLineageId ();
			// Buffer index of the packed column in the output buffer. GetPackedDataColumnLineageId
			// throws if no such column exists.
			var packedColumnBufferIndex = BufferManager.FindColumnByLineageID ( ComponentMetaData.OutputCollection[0].Buffer, packedColumnLineageId );
			var escapedCharacters = MetadataHelpers.GetCustomPropertyValueInCollection ( ComponentMetaData.CustomPropertyCollection, "Pack Data Template", string.Empty );
			_templateFormat = (PackedDataFormatEnum)MetadataHelpers.GetCustomPropertyValueInCollection (ComponentMetaData.CustomPropertyCollection, "Pack Data Template Format", 0);

			_cachePackedWriter = new InputCachePackDataWriter ( input.Name, escapedCharacters, packedColumnBufferIndex, ComponentMetaData.OutputCollection[0].ID, _templateFormat );
			_cacheWriter = new InputCacheWriter ( _cachePackedWriter, _cacheDataProvider );
			// The writer loop starts on a thread-pool task and runs alongside ProcessBuffer, which
			// feeds it through the input queues.
			_task = System.Threading.Tasks.Task.Factory.StartNew ( () => _cacheWriter.WriteData () );
			// Gives the writer up to one second to start, then checks whether the task has
			// faulted.
			_task.Wait ( 1000 );

			// A task that is still running or has finished without error continues normally, and
			// FinalizeInput waits on it later.
			if ( !_task.IsFaulted ) return;
			bool cancel;
			ErrorSupport.FireErrorWithArgs ( ComponentErrorHResult, out cancel, string.Format ( CultureInfo.InvariantCulture, "An error occurred during the startup process. Error was '{0}'", _task.Exception.Message ) );
		}

		[SuppressMessage ( "Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes" )]
		private int GetPackedDataColumnLineageId()
		{
			foreach ( IDTSOutputColumn100 column in ComponentMetaData.OutputCollection[0].OutputColumnCollection )
			{
				var customProperty = MetadataHelpers.GetCustomPropertyValueInCollection ( column.CustomPropertyCollection, "Is Packed Data Column", null );
				if ( customProperty != null )
				{
					return column.LineageID;
				}
			}

			throw new Exception("Could not find packed data column in the output");
		}

		/// <summary>
		/// Returns the first input that carries an "Is Main Input" property, or null when none
		/// does. Validate reports the null case as broken.
		/// </summary>
		private IDTSInput100 GetMainInput()
		{
			return ComponentMetaData.InputCollection.OfType<IDTSInput100> ().FirstOrDefault ( x => x.CustomPropertyCollection.OfType<IDTSCustomProperty100> ().Any ( y => y.Name == "Is Main Input" ) );
		}

		/// <summary>
		/// Makes two passes over the inputs. The first records every column's lineage ID across all
		/// inputs, so that a ParentColumn that points at a column of any input can be resolved in
		/// the second pass. The second pass builds one nullable DataTable per input and collects
		/// (parent, child) column name pairs for the relations.
		/// </summary>
		private IInputCacheDataProvider BuildBufferCache()
		{
			var columnDependents = new Dictionary<string, List<Tuple<string, string>>> ();

			foreach ( var inputInfo in InputInfos.Values )
			{
				foreach ( var columnInfo in inputInfo.ColumnInfos.Values )
				{
					_columnLineageIds.Add ( columnInfo.LineageId, string.Format ( System.Globalization.CultureInfo.InvariantCulture, "{0}.{1}", inputInfo.Name, columnInfo.Name ) );
				}
			}

			foreach ( var inputInfo in InputInfos.Values )
			{
				DataTable table = new DataTable ( inputInfo.Name );
				columnDependents.Add ( inputInfo.Name, new List<Tuple<string, string>> () );

				foreach ( ColumnInfo columnInfo in inputInfo.ColumnInfos.Values )
				{
					IDTSOutputColumn100 outputColumn = null;

					foreach ( IDTSOutputColumn100 outCol in ComponentMetaData.OutputCollection[0].OutputColumnCollection )
					{
						// Finds the output column whose "Input Column Lineage Id" value, stored as
						// "#42", matches this input column; "#42" becomes 42 before the
						// comparison. Only main input columns are mirrored to the output, so
						// columns of other inputs stay unmatched.
						if ( outCol.CustomPropertyCollection.OfType<IDTSCustomProperty100> ().FirstOrDefault ( x => x.Name == "Input Column Lineage Id" && Convert.ToInt32 ( x.Value.ToString ().Replace ( "#", "" ) ) == columnInfo.LineageId ) == null ) continue;
						outputColumn = outCol;
						break;
					}

					bool typeWasChanged = false;
					var type = ConvertBufferDataTypeToFitManaged ( columnInfo.DataType, ref typeWasChanged );

					DataColumn c = table.Columns.Add ( columnInfo.Name, BufferTypeToDataRecordType ( type ) );
					c.AllowDBNull = true;
					// The caption holds a buffer index as text. It is the output buffer index for
					// a column that is mirrored to the output, and otherwise the column's index in
					// its input buffer.
					c.Caption = outputColumn != null ? BufferManager.FindColumnByLineageID ( ComponentMetaData.OutputCollection[0].Buffer, outputColumn.LineageID ).ToString ( CultureInfo.CurrentCulture ) : columnInfo.BufferIndex.ToString ( CultureInfo.CurrentCulture );

					object value;
					// A column with no ParentColumn property, or an empty one, adds no relation.
					if ( !columnInfo.CustomProperties.TryGetValue ( "ParentColumn", out value ) || string.IsNullOrEmpty ( value.ToString () ) ) continue;

					string parentColumn = value.ToString ();
					// A value in the form "Input.#LineageId" is turned into a name. For example,
					// "Customers.#17" splits on '.' into "#17", which becomes 17 and is looked up
					// to "Customers.Name". Values without "#" are used unchanged as
					// "Input.Column".
					if ( value.ToString ().Contains ( "#" ) )
					{
						var splitValues = parentColumn.Split ( new[] { '.' } );
						parentColumn = _columnLineageIds[Convert.ToInt32 ( splitValues[1].Replace ( "#", string.Empty ), CultureInfo.InvariantCulture )];
					}

					// Pairs are grouped under the child input's name, and all pairs of one input
					// become one multi-column relation.
					columnDependents[inputInfo.Name].Add ( new Tuple<string, string> ( parentColumn, string.Format ( System.Globalization.CultureInfo.InvariantCulture, "{0}.{1}", inputInfo.Name, columnInfo.Name ) ) );
				}

				_bufferCache.Tables.Add ( table );
			}

			// Turned off before the relations are added. Adding a DataRelation also creates unique
			// and foreign-key constraints, and with enforcement off, duplicate parent keys and
			// child rows without a parent can still be loaded.
			_bufferCache.EnforceConstraints = false;
			_bufferCache.Relations.AddRange ( BuildDataRelations ( columnDependents ) );

			return new InputCacheDataProvider ( _bufferCache );
		}

		/// <summary>
		/// Builds one relation per child input that has at least one pair, named
		/// "ParentTable_ChildInput", for example "Customers_Orders". The parent table is taken from
		/// the first pair. The DataRelation constructor requires all parent columns to be in one
		/// table and all child columns in one table.
		/// </summary>
		private DataRelation[] BuildDataRelations ( Dictionary<string, List<Tuple<string, string>>> relationships )
		{
			List<DataRelation> relations = new List<DataRelation> ();
			foreach ( var relationship in relationships )
			{
				if ( relationship.Value.Count <= 0 ) continue;

				List<DataColumn> parentColumns = new List<DataColumn> ();
				List<DataColumn> childColumns = new List<DataColumn> ();

				foreach ( var tuple in relationship.Value )
				{
					parentColumns.Add ( GetDataColumn ( tuple.Item1 ) );
					childColumns.Add ( GetDataColumn ( tuple.Item2 ) );
				}

				string parentTableName = parentColumns[0].Table.TableName;
				string relationName = string.Format ( System.Globalization.CultureInfo.InvariantCulture, "{0}_{1}", parentTableName, relationship.Key );

				relations.Add ( new DataRelation ( relationName, parentColumns.ToArray (), childColumns.ToArray () ) );
			}

			return relations.ToArray ();
		}

		/// <summary>
		/// Resolves "Input.Column" or "Input.#LineageId" to a column of the cached DataSet.
		/// </summary>
		private System.Data.DataColumn GetDataColumn ( string columnName )
		{
			string input;
			string column;
			InputCacheDataProvider.ParseSourceMapping ( columnName, out input, out column );
			// Remove # from the parsing
			column = column.Replace ( "#", string.Empty );

			// A column part made only of digits after removing "#" is treated as a lineage ID and
			// looked up in that input's ColumnInfos to get the column name. Any other value is
			// used directly as the column name.
			if ( IsNumeric ( column ) )
			{
				var foundInputInfo = InputInfos.Cast<KeyValuePair<int, InputInfo>> ().Where ( a => a.Value.Name == input ).FirstOrDefault ();
				var foundColumnInfo = foundInputInfo.Value.ColumnInfos.Cast<KeyValuePair<int, ColumnInfo>> ().Where ( a => a.Value.LineageId == Convert.ToInt32 ( column, CultureInfo.InvariantCulture ) ).FirstOrDefault ();

				var columnInfo = foundColumnInfo.Value;

				return _bufferCache.Tables[input].Columns[columnInfo.Name];
			}

			return _bufferCache.Tables[input].Columns[column];
		}

		protected override string InitialName
		{
			get { return "TF Pack Data Transform"; }
		}
		
		protected override string InitialDescription
		{
			get { return "The Pack Data Transform uses templates to create a single column using multiple input columns"; }
		}

		/// <summary>
		/// No extra work is needed when an input column is added.
		/// </summary>
		protected override void PostProcessInputColumn ( IDTSInputColumn100 currentInputColumn, DTSUsageType usageType )
		{
		}

		/// <summary>
		/// Finds the buffer that belongs to this component's single output and passes it to the
		/// cache data provider. When no buffers are given, nothing is set.
		/// </summary>
		public override void PrimeOutput ( int outputs, int[] outputIDs, PipelineBuffer[] buffers )
		{
			if ( outputIDs == null )
			{
				throw new ArgumentNullException ( "outputIDs" );
			}
			if ( buffers == null )
			{
				throw new ArgumentNullException ( "buffers" );
			}
			if ( buffers.Length < 1 ) return;

			for ( int i = 0; i < outputs; i++ )
			{
				if ( outputIDs[i] != ComponentMetaData.OutputCollection[0].ID ) continue;
				_outputBuffer = new PipelineBufferWrapper ( buffers[i] );
				_cacheDataProvider.BufferWrapper = _outputBuffer;
			}
		}

		/// <summary>
		/// Every attached input gets its upstream columns through the base setup. Only when exactly
		/// one input is attached, which is the case for the first one, is that input marked main
		/// and its columns copied to the output. Later inputs leave the output unchanged.
		/// </summary>
		public override void OnInputPathAttached ( int inputID )
		{
			base.OnInputPathAttached ( inputID );

			var virtualInput = ComponentMetaData.InputCollection.FindObjectByID ( inputID );

			virtualInput.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;
			SetupInputColumnsFromVirtualInput ( virtualInput );

			//When the first input is attached, mark it as the main input
			if ( ComponentMetaData.InputCollection.OfType<IDTSInput100> ().Count ( x => x.IsAttached ) != 1 ) return;
			MetadataHelpers.CreateCustomPropertyInCollection ( virtualInput.CustomPropertyCollection, "Is Main Input", string.Empty, true, string.Empty, true );
			CopyColumnsToOutput ( virtualInput );
		}

		/// <summary>
		/// Adds one output column per input column, with the same data type properties and an
		/// "Input Column Lineage Id" value such as "#42". It then appends the NTEXT packed column.
		/// </summary>
		private void CopyColumnsToOutput ( IDTSInput100 input )
		{
			var output = ComponentMetaData.OutputCollection[0];

			foreach ( IDTSInputColumn100 inputColumn in input.InputColumnCollection )
			{
				IDTSOutputColumn100 column = output.OutputColumnCollection.New ();
				column.Name = inputColumn.Name;
				column.SetDataTypeProperties ( inputColumn.DataType, inputColumn.Length, inputColumn.Precision, inputColumn.Scale, inputColumn.CodePage );
				var customProperty = MetadataHelpers.CreateCustomPropertyInCollection ( column.CustomPropertyCollection, "Input Column Lineage Id", string.Empty, string.Format ( System.Globalization.CultureInfo.InvariantCulture, "#{0}", inputColumn.LineageID ), string.Empty, false );
				// Marks the value as holding a lineage ID reference in "#id" form.
				customProperty.ContainsID = true;
			}

			//Add Packed Data column
			IDTSOutputColumn100 poutputColumn = output.OutputColumnCollection.New ();
			poutputColumn.Name = "PackedColumn";
			poutputColumn.SetDataTypeProperties ( DataType.DT_NTEXT, 0, 0, 0, 0 );
			IDTSCustomProperty100 poldProperty = poutputColumn.CustomPropertyCollection.New ();
			poldProperty.Name = "Is Packed Data Column";
			poldProperty.Value = true;
		}

		/// <summary>
		/// Detaching the main input removes every output column except the packed one. The input
		/// itself is removed in every case, and afterwards Validate asks for a main input again.
		/// </summary>
		public override void OnInputPathDetached ( int inputID )
		{
			var isMainProperty = MetadataHelpers.GetCustomPropertyInCollection ( ComponentMetaData.InputCollection.GetObjectByID ( inputID ).CustomPropertyCollection, "Is Main Input" );
			if ( isMainProperty != null )
			{
				var output = ComponentMetaData.OutputCollection[0];
				var columnToRemove = output.OutputColumnCollection.Cast<IDTSOutputColumn100> ().Select ( column => new { column, customProperty = MetadataHelpers.GetCustomPropertyInCollection ( column.CustomPropertyCollection, "Is Packed Data Column" ) } ).Where ( a => a.customProperty == null ).Select ( a => a.column.ID ).ToList ();
				foreach ( var column in columnToRemove )
				{
					output.OutputColumnCollection.RemoveObjectByID ( column );
				}	
			}

			ComponentMetaData.InputCollection.RemoveObjectByID ( inputID );
		}

		/// <summary>
		/// Checks run in order and the first failure returns. A missing packed column returns
		/// NEEDSNEWMETADATA so that ReinitializeMetaData can recreate it. The other checks cover
		/// sort order, input columns that no longer match upstream, and output columns that no
		/// longer match main input columns by name.
		/// </summary>
		public override DTSValidationStatus Validate ()
		{
			Licensing.CheckLicense ( "IsPackDataTransformEnabled" );

			if ( base.Validate () == DTSValidationStatus.VS_ISCORRUPT ) return DTSValidationStatus.VS_ISCORRUPT;

			bool cancel;
			if ( ComponentMetaData.InputCollection.Count <= 0 )
			{
				ErrorSupport.FireErrorWithArgs ( ComponentErrorHResult, out cancel, "Incorrect number of inputs. Must have at least one input." );
				return DTSValidationStatus.VS_ISBROKEN;
			}

			var input = ComponentMetaData.InputCollection.OfType<IDTSInput100> ().FirstOrDefault ( x => x.CustomPropertyCollection.OfType<IDTSCustomProperty100> ().Any ( y => y.Name == "Is Main Input" ) );

			if ( input == null )
			{
				ErrorSupport.FireErrorWithArgs ( ComponentErrorHResult, out cancel, "You must choose a Main Input in the user interface." );
				return DTSValidationStatus.VS_ISBROKEN;
			}

			if ( string.IsNullOrEmpty ( Convert.ToString ( ComponentMetaData.CustomPropertyCollection["Pack Data Template"].Value, CultureInfo.InvariantCulture ) ) )
			{
				ErrorSupport.FireErrorWithArgs ( ComponentErrorHResult, out cancel, "A template hasn't been defined. Create a template for packed data in the Template tab." );
				return DTSValidationStatus.VS_ISBROKEN;
			}

			if ( ComponentMetaData.OutputCollection[0].OutputColumnCollection.OfType<IDTSOutputColumn100> ().FirstOrDefault ( x => x.CustomPropertyCollection.OfType<IDTSCustomProperty100> ().Any ( y => y.Name == "Is Packed Data Column" ) ) == null )
			{
				ErrorSupport.FireErrorWithArgs ( ComponentErrorHResult, out cancel, "The Packed Data output column is missing. This should never occur unless it was deleted manually. The metadata will be refreshed." );
				return DTSValidationStatus.VS_NEEDSNEWMETADATA;
			}

			var status = ValidateInputsAreSorted ();
			if ( status != DTSValidationStatus.VS_ISVALID )
			{
				return status;
			}

			if ( !ComponentMetaData.AreInputColumnsValid ) return DTSValidationStatus.VS_NEEDSNEWMETADATA;

			foreach ( IDTSInput100 input1 in ComponentMetaData.InputCollection )
			{
				if ( input1.Dangling ) continue;
				// Each input must use every upstream column. A newly added upstream column changes
				// the count, which sends the component to ReinitializeMetaData, where
				// RefreshInputColumns adds that column.
				if ( input1.GetVirtualInput ().VirtualInputColumnCollection.Count != input1.InputColumnCollection.Count ) return DTSValidationStatus.VS_NEEDSNEWMETADATA;
			}

			foreach ( IDTSOutputColumn100 column in ComponentMetaData.OutputCollection[0].OutputColumnCollection )
			{
				if ( column.CustomPropertyCollection.OfType<IDTSCustomProperty100> ().Any ( y => y.Name == "Is Packed Data Column" ) ) continue;
				if ( input.InputColumnCollection.OfType<IDTSInputColumn100> ().FirstOrDefault ( x => string.Compare ( x.Name, column.Name, StringComparison.OrdinalIgnoreCase ) == 0 ) != null ) continue;
				return DTSValidationStatus.VS_NEEDSNEWMETADATA;
			}

			return DTSValidationStatus.VS_ISVALID;
		}

		/// <summary>
		/// For each input column that has a ParentColumn, both the parent column and the column
		/// itself must be sort keys of sorted inputs. A "#" parent is resolved to a name through
		/// the parent input's virtual columns. IsColumnSorted fires the error message for the first
		/// failure.
		/// </summary>
		private DTSValidationStatus ValidateInputsAreSorted()
		{
			foreach ( var input in ComponentMetaData.InputCollection.OfType<IDTSInput100> () )
			{
				foreach ( var column in input.InputColumnCollection.OfType<IDTSInputColumn100> () )
				{
					var value = ComponentBase.GetCustomPropertyValueInCollection ( column.CustomPropertyCollection, "ParentColumn", string.Empty );
					if ( string.IsNullOrEmpty ( value ) ) continue;

					string parentColumn = value;
					if ( value.Contains ( "#" ) )
					{
						var splitValues = parentColumn.Split ( new[] { '.' } );
						var virtualColumn = ComponentMetaData.InputCollection[splitValues[0]].GetVirtualInput ().VirtualInputColumnCollection.GetVirtualInputColumnByLineageID ( Convert.ToInt32 ( splitValues[1].Replace ( "#", string.Empty ), CultureInfo.InvariantCulture ) );
						parentColumn = string.Format ( System.Globalization.CultureInfo.InvariantCulture, "{0}.{1}", splitValues[0], virtualColumn.Name );
					}

					if ( !IsColumnSorted ( parentColumn ) )
					{
						return DTSValidationStatus.VS_ISBROKEN;
					}

					if ( !IsColumnSorted ( string.Format ( System.Globalization.CultureInfo.InvariantCulture, "{0}.{1}", input.Name, column.Name ) ) )
					{
						return DTSValidationStatus.VS_ISBROKEN;
					}
				}
			}

			return DTSValidationStatus.VS_ISVALID;
		}

		/// <summary>
		/// Expects "Input.Column". A SortKeyPosition of 0 means the column is not part of the
		/// input's sort key.
		/// </summary>
		private bool IsColumnSorted ( string columnWithInput )
		{
			var colDetails = columnWithInput.Split ( '.' );
			var input = ComponentMetaData.InputCollection[colDetails[0]];
			var virtualInput = input.GetVirtualInput ();
			var vc = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByName ( string.Empty, colDetails[1] );

			if ( !virtualInput.IsSorted )
			{
				FireError ( 7, ComponentMetaData.Name, string.Format ( System.Globalization.CultureInfo.InvariantCulture, "Input '{0}' must have sorted input.", input.Name ) );
				return false;
			}
			if ( vc.SortKeyPosition == 0 )
			{
				FireError ( 7, ComponentMetaData.Name, string.Format ( System.Globalization.CultureInfo.InvariantCulture, "Input '{0}' needs to be sorted on column '{1}'.", input.Name, vc.Name ) );
				return false;
			}
			return true;
		}

		protected override void ValidateUsageType ( IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType )
		{
		}

		/// <summary>
		/// Recreates the packed column if it is missing, adds new upstream columns to every input
		/// that is not dangling, and then aligns the output columns with the main input before the
		/// base refresh.
		/// </summary>
		public override void ReinitializeMetaData ()
		{
			if ( ComponentMetaData.OutputCollection[0].OutputColumnCollection.OfType<IDTSOutputColumn100> ().FirstOrDefault ( x => x.CustomPropertyCollection.OfType<IDTSCustomProperty100> ().Any ( y => y.Name == "Is Packed Data Column" ) ) == null )
			{
				CreatePackedOutputColumn ( ComponentMetaData.OutputCollection[0] );
			}

			foreach ( IDTSInput100 input in ComponentMetaData.InputCollection )
			{
				if ( input.Dangling ) continue;
				RefreshInputColumns ( input );
			}

			var inputForMainProperty = ComponentMetaData.InputCollection.OfType<IDTSInput100> ().FirstOrDefault ( x => x.CustomPropertyCollection.OfType<IDTSCustomProperty100> ().Any ( y => y.Name == "Is Main Input" ) );
			//Refresh output columns to reflect main input columns
			RefreshOutputColumnsToMainInput ( inputForMainProperty, ComponentMetaData.OutputCollection[0] );

			base.ReinitializeMetaData ();
		}

		/// <summary>
		/// First collects the IDs of output columns that have no main input column of the same name
		/// (compared without case), and removes them only after the loop, so the collection is not
		/// changed while it is being enumerated. It then adds any main input column that is still
		/// missing; for example, a new "Region" column gets an output column tagged "#&lt;its
		/// lineage ID&gt;".
		/// </summary>
		private void RefreshOutputColumnsToMainInput ( IDTSInput100 input, IDTSOutput100 output )
		{
			var outputsToRemove = new List<int> ();

			foreach ( IDTSOutputColumn100 column in output.OutputColumnCollection )
			{
				if ( column.CustomPropertyCollection.OfType<IDTSCustomProperty100> ().Any ( y => y.Name == "Is Packed Data Column" ) ) continue;
				if ( input.InputColumnCollection.OfType<IDTSInputColumn100> ().FirstOrDefault ( x => string.Compare ( x.Name, column.Name, StringComparison.OrdinalIgnoreCase ) == 0 ) != null ) continue;
				outputsToRemove.Add ( column.ID );
			}

			outputsToRemove.ForEach ( x => output.OutputColumnCollection.RemoveObjectByID ( x ) );

			foreach ( IDTSInputColumn100 inputColumn in input.InputColumnCollection )
			{
				if ( output.OutputColumnCollection.OfType<IDTSOutputColumn100> ().FirstOrDefault ( x => string.Compare ( x.Name, inputColumn.Name, StringComparison.OrdinalIgnoreCase ) == 0 ) != null ) continue;
				var column = output.OutputColumnCollection.New ();
				column.Name = inputColumn.Name;
				column.SetDataTypeProperties ( inputColumn.DataType, inputColumn.Length, inputColumn.Precision, inputColumn.Scale, inputColumn.CodePage );
				var customProperty = MetadataHelpers.CreateCustomPropertyInCollection ( column.CustomPropertyCollection, "Input Column Lineage Id", string.Empty, string.Format ( System.Globalization.CultureInfo.InvariantCulture, "#{0}", inputColumn.LineageID ), string.Empty, false );
				customProperty.ContainsID = true;

			}
		}

		private void RefreshInputColumns ( IDTSInput100 input )
		{
			var virtualInput = input.GetVirtualInput ();

			foreach ( IDTSVirtualInputColumn100 virtualInputColumn in virtualInput.VirtualInputColumnCollection )
			{
				IDTSInputColumn100 col = null;
				// Only upstream columns that are associated with an output column are considered.
				if ( !virtualInputColumn.IsAssociatedWithOutputColumn ) continue;
				try
				{
					// If the lookup fails, the column is treated as absent and is added below as
					// read-only.
					col = input.InputColumnCollection.GetInputColumnByLineageID ( virtualInputColumn.LineageID );
				}
				catch
				{
				}
				if ( col == null )
				{
					col = SetUsageType ( input.ID, virtualInput, virtualInputColumn.LineageID, DTSUsageType.UT_READONLY );
				}
			}
		}

		private static void CreatePackedOutputColumn ( IDTSOutput100 output )
		{
			IDTSOutputColumn100 column = output.OutputColumnCollection.New ();
			column.Name = "PackedColumn";
			column.SetDataTypeProperties ( DataType.DT_NTEXT, 0, 0, 0, 0 );
			IDTSCustomProperty100 packedProperty = column.CustomPropertyCollection.New ();
			packedProperty.Name = "Is Packed Data Column";
			packedProperty.Value = true;
		}

		/// <summary>
		/// Copies each row into an object array in ColumnInfos.Values order. BuildBufferCache also
		/// enumerates that collection to create the DataTable columns, so array positions line up
		/// with table columns. The whole buffer is queued to the writer as one batch under the
		/// input's name.
		/// </summary>
		protected override void ProcessBuffer ( int inputId, PipelineBuffer buffer )
		{
			var name = InputInfos[inputId].Name;
			var rows = new List<object[]> ();
			var count = InputInfos[inputId].ColumnInfos.Count;
            
			while ( buffer.NextRow () )
			{
				object[] row = new object[count];

				for ( int i = 0; i < count; i++ )
				{
					ColumnInfo columnInfo = InputInfos[inputId].ColumnInfos.Values.ElementAt ( i );

					row[i] = GetValueFromBuffer ( buffer, columnInfo );
				}

				rows.Add ( row );
			}

			//Send Rows to Cache
			_cacheWriter.AddInputData ( name, rows );
		}

		[SuppressMessage ( "Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "This is the standard handling for long data in a buffer according to Microsoft" )]
		private static object GetValueFromBuffer ( PipelineBuffer buffer, ColumnInfo info )
		{
			int bufferIdx = info.BufferIndex;
			object value = null;

			if ( buffer.IsNull ( bufferIdx ) || buffer[bufferIdx].Equals ( DBNull.Value ) || buffer[bufferIdx] == null )
			{
				return DBNull.Value;
			}

			value = buffer[bufferIdx];
			BlobColumn blob = value as BlobColumn;

			if ( blob == null ) return value;

			switch ( blob.ColumnInfo.DataType )
			{
				case DataType.DT_IMAGE:
					return Convert.ToBase64String ( blob.GetBlobData ( 0, (int)blob.Length ) );
				case DataType.DT_NTEXT:
				case DataType.DT_TEXT:
					return buffer.GetString ( bufferIdx );
				default:
					throw new Exception ( "Unhandled long data found in buffer." );
			}
		}

		/// <summary>
		/// Runs once per input at its end of data. Only when every input queue has reached EOF does
		/// it wait for the writer task and then end the output rowset. Waiting first lets the
		/// writer finish before the rowset is closed.
		/// </summary>
		protected override void FinalizeInput ( int inputId )
		{
			var name = InputInfos[inputId].Name;

			_cacheWriter.SetInputEof ( name );

			if ( _cacheWriter.InputQueues.Any ( queue => !queue.Value.IsEof ) ) return;

			if ( !_task.IsCompleted )
			{
				_task.Wait ();
			}

			if ( _outputBuffer != null )
			{
				_outputBuffer.SetEndOfRowset ();
			}
		}

		protected override void UpgradeComponent(int version)
		{
			// Reads CurrentVersion from this class's DtsPipelineComponent attribute, which is 3
			// here.
			var cvAttrib = ((DtsPipelineComponentAttribute)
				Attribute.GetCustomAttribute(
				GetType(),
				typeof(DtsPipelineComponentAttribute),
				false));
			var currentVersion = cvAttrib.CurrentVersion;

			var packageVersion = ComponentMetaData.Version;

			if ( currentVersion == packageVersion ) return;

			// Packages saved at version 1 or lower get the template format property.
			if(packageVersion <= 1)
            {
				//Upgrade version 2
				MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Pack Data Template Format", "Format used to generate the pack data and escaping data correctly", TemplateTypeEnum.Delimited, typeof(TemplateTypeEnum).AssemblyQualifiedName, true);

			}

			// Packages saved at version 2 or lower get lineage ID properties on output columns
			// that match a main input column by name, without regard to case.
			if(packageVersion <= 2)
			{
				var input = ComponentMetaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Any(y => y.Name == "Is Main Input"));
				
				// With no main input, the method returns before the version is updated, so the
				// metadata keeps its older version number.
				if ( input == null ) return; 

				foreach (IDTSOutputColumn100 column in ComponentMetaData.OutputCollection[0].OutputColumnCollection)
				{
					var inputColumn = input.InputColumnCollection.OfType<IDTSInputColumn100>().FirstOrDefault(x => x.Name.Equals(column.Name, StringComparison.OrdinalIgnoreCase));
					if (inputColumn == null) continue;
					
					var customProperty = MetadataHelpers.CreateCustomPropertyInCollection(column.CustomPropertyCollection, "Input Column Lineage Id", string.Empty, string.Format(CultureInfo.InvariantCulture, "#{0}", inputColumn.LineageID), string.Empty, false);
					customProperty.Value = string.Format(CultureInfo.InvariantCulture, "#{0}", inputColumn.LineageID);
					customProperty.ContainsID = true;
				}
			}

			ComponentMetaData.Version = currentVersion;
		}

		public void Dispose ()
		{
			Dispose ( true );
		}

		/// <summary>
		/// Only the explicit Dispose path releases the cached DataSet. When disposing is false,
		/// nothing is done.
		/// </summary>
		protected virtual void Dispose ( bool disposing )
		{
			if ( !disposing ) return;

			if ( _bufferCache != null )
			{
				_bufferCache.Dispose ();
			}
		}
	}
}
