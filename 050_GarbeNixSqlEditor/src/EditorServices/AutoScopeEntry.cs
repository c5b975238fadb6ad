/*
 * Keeps a text range together with a character to watch. Translate moves the range onto a newer
 * snapshot, so that Contains, which excludes the end offset, can test current offsets.
 */
using System;
using GarbeNix.SqlEditor.EditorServices.Actions;
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.EditorServices
{
	internal class AutoScopeEntry
	{
		public AutoScopeEntry(TextSnapshotRange initialRange, char charToWatch)
		{
			Range = initialRange;
			CharToWatch = charToWatch;
		}

		internal bool Contains(int offset)
		{
			return offset >= Range.StartOffset && offset < Range.EndOffset;
		}

		public void Translate(ITextSnapshot snapshot)
		{
			Range = Range.TranslateTo(snapshot, 
				TextRangeTrackingModes.ExclusiveBeginningPointTracking
				| TextRangeTrackingModes.ExclusiveEndingPointTracking);
		}

		public TextSnapshotRange Range { get; private set; }

		public char CharToWatch { get; private set; }
	}
}
