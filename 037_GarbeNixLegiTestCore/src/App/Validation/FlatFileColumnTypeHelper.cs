/*
 * Copies the type selected on the first flat-file column to every later column whose parseable
 * types include it. Columns that cannot parse that type keep their current selection, and a single
 * warning is then shown through the dialog provider.
 */
using System;
using System.Linq;
using GarbeNix.Common.FileHandling;
using GarbeNix.UI.Dialog;
using Strings = GarbeNix.LegiTest.Core.Properties.Strings;

namespace App.Validation
{
	internal static class FlatFileColumnTypeHelper
	{
		public static void UseSameTypeForAllColumns(IDialogProvider extendedDialogProvider, System.Collections.Generic.IList<FlatFileColumn> flatFileColumns)
		{
			if (extendedDialogProvider == null)
				throw new ArgumentNullException(nameof(extendedDialogProvider));
			if (flatFileColumns == null)
				throw new ArgumentNullException(nameof(flatFileColumns));

			// An empty list, or a first column with no selected type, returns here, so no column
			// is changed and no warning is shown.
			var firstColumnType =  flatFileColumns.FirstOrDefault()?.SelectedType;
			if (firstColumnType == null)
				return;
			bool canApplyTypeToAllColumns = true;
			foreach (var flatFileColumn in flatFileColumns.Skip(1))
			{
				if (flatFileColumn.ParseableTypes.Contains(firstColumnType))
					flatFileColumn.SelectedType = firstColumnType;
				else
					canApplyTypeToAllColumns = false;
			}
			// The warning is shown once after the loop, however many columns were skipped, and the
			// changes already made stay in place.
			if (!canApplyTypeToAllColumns)
			{
				extendedDialogProvider.ShowWarning(Strings.FixedWidthFileReferenceAssetEditorViewModel_UseSameType_Cannot_apply_type_to_all_columns, Strings.FixedWidthFileReferenceAssetEditorViewModel_UseSameType_The_type_selected_for_the_first_column_was_not_available_for_all_columns__Columns_where_the_selected_type_is_not_available_have_not_been_changed_);
			}
		}
	}
}
