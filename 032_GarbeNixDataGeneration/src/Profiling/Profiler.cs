/*
 * Profiles a data reader by creating one prober set per column from that column's field type, then
 * passing every row to each column's set in order.
 */
namespace GarbeNix.DataGeneration.Profiling
{
	using System;
	using System.Collections.Generic;
	using System.Data;
	using Contracts;

	public class Profiler
	{
		public IList<IProberSet> ProberSets { get; private set; }

		public void BuildProfile(IDataReader reader)
		{
			if (reader == null)
			{
				throw new ArgumentNullException("reader");
			}

			// Replaced on each call; a reader with no fields gives an empty array while rows are
			// still read.
			ProberSets = new IProberSet[reader.FieldCount];
			for (var i = 0; i < reader.FieldCount; ++i)
			{
				ProberSets[i] = ProberManager.CreateProbers(reader.GetFieldType(i), i);
			}

			while (reader.Read())
			{
				for (var i = 0; i < reader.FieldCount; ++i)
				{
					ProberSets[i].Probe(reader);
				}
			}
		}
	} // Profiler
} // GarbeNix.DataGeneration.Profiling
