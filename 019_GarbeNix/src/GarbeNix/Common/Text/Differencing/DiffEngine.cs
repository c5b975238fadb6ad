using System.Collections.Generic;

namespace GarbeNix.Common.Text.Differencing
{
	/// <summary>
	/// Compares two lists of lines and reports the result as spans of unchanged, replaced,
	/// deleted and added lines, in the order of the two lists. The longest common subsequence
	/// of lines is kept unchanged; every level gives this exact result.
	/// </summary>
	public class DiffEngine
	{
		private readonly List<DiffResultSpan> _spans = new List<DiffResultSpan>();

		public void ProcessDiff(IDiffList source, IDiffList destination, DiffEngineLevel level)
		{
			_spans.Clear();

			int sourceCount = source.Count();
			int destinationCount = destination.Count();

			// common[i, j]: length of the longest common subsequence of source[i..] and destination[j..].
			var common = new int[sourceCount + 1, destinationCount + 1];
			for (int i = sourceCount - 1; i >= 0; i--)
			{
				for (int j = destinationCount - 1; j >= 0; j--)
				{
					common[i, j] = source.GetByIndex(i).CompareTo(destination.GetByIndex(j)) == 0
						? common[i + 1, j + 1] + 1
						: System.Math.Max(common[i + 1, j], common[i, j + 1]);
				}
			}

			int s = 0, d = 0, deletedStart = 0, addedStart = 0, deleted = 0, added = 0;
			while (s < sourceCount || d < destinationCount)
			{
				if (s < sourceCount && d < destinationCount && source.GetByIndex(s).CompareTo(destination.GetByIndex(d)) == 0)
				{
					AddChanges(deletedStart, deleted, addedStart, added);
					deleted = added = 0;
					AddSpan(DiffResultSpanStatus.NoChange, s++, d++, 1);
					continue;
				}

				// A run of changes starts where both lists stand now.
				if (deleted == 0 && added == 0)
				{
					deletedStart = s;
					addedStart = d;
				}

				if (d >= destinationCount || (s < sourceCount && common[s + 1, d] >= common[s, d + 1]))
				{
					deleted++;
					s++;
				}
				else
				{
					added++;
					d++;
				}
			}

			AddChanges(deletedStart, deleted, addedStart, added);
		}

		public IList<DiffResultSpan> DiffReport()
		{
			return _spans;
		}

		/// <summary>
		/// Lines deleted and added at the same place pair up one to one as a Replace; the rest stay
		/// deleted or added.
		/// </summary>
		private void AddChanges(int deletedStart, int deleted, int addedStart, int added)
		{
			int replaced = System.Math.Min(deleted, added);
			if (replaced > 0) AddSpan(DiffResultSpanStatus.Replace, deletedStart, addedStart, replaced);
			if (deleted > replaced) AddSpan(DiffResultSpanStatus.DeleteSource, deletedStart + replaced, addedStart + replaced, deleted - replaced);
			if (added > replaced) AddSpan(DiffResultSpanStatus.AddDestination, deletedStart + replaced, addedStart + replaced, added - replaced);
		}

		/// <summary>
		/// A span that continues the last one with the same status is merged into it.
		/// </summary>
		private void AddSpan(DiffResultSpanStatus status, int sourceIndex, int destinationIndex, int length)
		{
			var last = _spans.Count > 0 ? _spans[_spans.Count - 1] : null;
			if (last != null && last.Status == status && status == DiffResultSpanStatus.NoChange
				&& last.SourceIndex + last.Length == sourceIndex && last.DestinationIndex + last.Length == destinationIndex)
			{
				last.Length += length;
				return;
			}

			_spans.Add(new DiffResultSpan(status, sourceIndex, destinationIndex, length));
		}
	}

	/// <summary>
	/// A run of lines with one status: where it starts in the source and in the destination, and
	/// how many lines it covers.
	/// </summary>
	public class DiffResultSpan
	{
		public DiffResultSpan(DiffResultSpanStatus status, int sourceIndex, int destinationIndex, int length)
		{
			Status = status;
			SourceIndex = sourceIndex;
			DestinationIndex = destinationIndex;
			Length = length;
		}

		public DiffResultSpanStatus Status { get; private set; }

		public int SourceIndex { get; private set; }

		public int DestinationIndex { get; private set; }

		public int Length { get; internal set; }
	}
}
