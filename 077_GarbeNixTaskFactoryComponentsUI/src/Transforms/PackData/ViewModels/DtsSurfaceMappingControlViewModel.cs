/*
 * Drives a mapping surface control that pairs the columns of two component inputs, through a
 * wrapper that the view model creates and owns. RefreshMappingSurface looks up the parent and
 * child inputs of an InputMapping by name, turns its stored column pairs into a mapping list, and
 * passes both to InitializeView. InitializeView clears and detaches any earlier wrapper before
 * building a new one over the same control and tooltip. GetMappingList reads the current pairs
 * back from the wrapper, so InitializeView or RefreshMappingSurface must run first.
 */
using System.Collections.Generic;
using System.Linq;
using GalaSoft.MvvmLight;
using Microsoft.DataTransformationServices.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using ZENMEFEN.TaskFactory.DimensionMerge;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels
{
	public class DtsSurfaceMappingControlViewModel : ViewModelBase
	{
		private readonly DtsMappingSurfaceControl _dtsMappingSurfaceControl;
		private readonly System.Windows.Forms.ToolTip _toolTip;
		private readonly IDTSComponentMetaData100 _metaData;
		/// <summary>
		/// Stays null until the first InitializeView and is replaced on every later call.
		/// </summary>
		private DtsMappingSurfaceControlWrapper _dtsSurfaceControlWrapper;

		public DtsSurfaceMappingControlViewModel(DtsMappingSurfaceControl dtsMappingSurfaceControl, System.Windows.Forms.ToolTip toolTip, IDTSComponentMetaData100 metaData)
		{
			_dtsMappingSurfaceControl = dtsMappingSurfaceControl;
			_toolTip = toolTip;
			_metaData = metaData;
		}
	

		public void InitializeView(string firstTableName, ColumnInformationList firstTableColumns, string secondTableName, ColumnInformationList secondTableColumns, DtsMappingSurfaceControlWrapper.MappingList connections)
		{
			//Reinitialize
			if (_dtsSurfaceControlWrapper != null)
			{

				// Mappings are removed while events are suspended, and all handlers are then
				// detached, so the old wrapper is quiet before a new one is built on the same
				// control.
				_dtsSurfaceControlWrapper.SuspendEvents();
				_dtsSurfaceControlWrapper.RemoveAllMappings();
				_dtsSurfaceControlWrapper.ResumeEvents();
				_dtsSurfaceControlWrapper.RemoveAllEvents();
			}
			
			_dtsSurfaceControlWrapper = null;
			

			_dtsSurfaceControlWrapper = new DtsMappingSurfaceControlWrapper(
							_dtsMappingSurfaceControl,
							_toolTip,
							firstTableName,
							firstTableColumns,
							secondTableName,
							secondTableColumns,
							connections
				);
		}

		/// <summary>
		/// The wrapper is null until InitializeView has run, so this must not be called before
		/// then.
		/// </summary>
		public DtsMappingSurfaceControlWrapper.MappingList GetMappingList()
		{
			return _dtsSurfaceControlWrapper.GetMappingList();
		}

		public void RefreshMappingSurface(InputMapping mapping)
		{
			// The parent input becomes the first table and the child the second, matching the
			// order of each column pair.
			var firstInput = GetInputByName(mapping.Parent);
			var secondInput = GetInputByName(mapping.Child);
			var connections = ConvertInputColumnsToMappingList(mapping.MappingsList);
			InitializeView(firstInput.Name, new ColumnInformationList(firstInput.GetVirtualInput().VirtualInputColumnCollection),
				secondInput.Name, new ColumnInformationList(secondInput.GetVirtualInput().VirtualInputColumnCollection), connections);
		}

		private IDTSInput100 GetInputByName(Input input)
		{
			// Matches on name only and gives the first hit, or null when no input has that name.
			return _metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.Name == input.Name);
		}

		/// <summary>
		/// Pairs keep the order of the source sequence, and an empty sequence yields an empty list.
		/// </summary>
		private DtsMappingSurfaceControlWrapper.MappingList ConvertInputColumnsToMappingList(IEnumerable<InputColumnMapping> columns)
		{
			var connections = new DtsMappingSurfaceControlWrapper.MappingList();
			foreach (var inputColumnMapping in columns)
			{
				// Only the name, lineage ID, data type and length are copied; the remaining three
				// arguments are always zero.
				var firstColumnInformation = new ColumnInformation(inputColumnMapping.FirstColumn.Name, inputColumnMapping.FirstColumn.LineageID,
					inputColumnMapping.FirstColumn.DataType, inputColumnMapping.FirstColumn.Length, 0, 0, 0);
				var secondColumnInformation = new ColumnInformation(inputColumnMapping.SecondColumn.Name, inputColumnMapping.SecondColumn.LineageID,
					inputColumnMapping.SecondColumn.DataType, inputColumnMapping.SecondColumn.Length, 0, 0, 0);
				connections.AddMapping(firstColumnInformation, secondColumnInformation);
			}
			return connections;
		}
	}
}
