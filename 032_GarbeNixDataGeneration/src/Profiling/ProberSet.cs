/*
 * Runs a list of probers for one typed column against each record, dropping any prober that
 * rejects a non-null value so only compatible probers remain.
 */
namespace GarbeNix.DataGeneration.Profiling
{
	using System;
	using System.Collections.Generic;
	using System.Data;
	using System.Diagnostics.CodeAnalysis;
	using System.Linq;
	using Common.Helper;
	using Contracts;

	public class ProberSet<T> : IProberSet
	{
		private readonly IList<IProber<T>> _probers;

		public int FieldIndex { get; private set; }

		public IEnumerable<IProber> Probers
		{
			get { return _probers; }
		}

		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures",
			Justification = "Type alias not beneficial.")]
		public ProberSet(IEnumerable<IProber<T>> probers, int fieldIndex)
		{
			FieldIndex = fieldIndex;
			// ToList gives the set its own list, so later removals leave the caller's sequence
			// untouched.
			_probers = probers.ToList();
		}

		public void Probe(IDataRecord record)
		{
			if (record == null)
			{
				throw new ArgumentNullException("record");
			}

			// Null fields go to every prober's ProbeNullValue and skip the cast, so a null never
			// removes a prober.
			if (record.IsDBNull(FieldIndex))
			{
				_probers.Each(x => x.ProbeNullValue());
				return;
			}

			var value = (T) record.GetValue(FieldIndex);
			// Counting down lets RemoveAt drop a rejecting prober without skipping the one after
			// it.
			for (var i = _probers.Count - 1; i >= 0; --i)
			{
				if (!_probers[i].ProbeTypedValue(value))
				{
					_probers.RemoveAt(i);
				}
			}
		}
	} // ProberSet<T>
} // GarbeNix.DataGeneration.Profiling
