/*
 * Walks an SSIS control-flow sequence recursively into a tree of SsisItem wrappers and indexes
 * each wrapper by Id in one shared dictionary. Containers recurse into their own child list, data
 * flow tasks collect their pipeline components and paths, and other executables become plain task
 * items. Each level's precedence constraints are appended after its executables. Defining
 * CODE_ANALYSIS keeps the SuppressMessage attribute in the build.
 */
#define CODE_ANALYSIS
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.Common.Providers.Ssis2012.Parser;
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime;

namespace App
{
    internal static class SsisTreeBuilder
    {
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification="Not complex.")]
		public static void Traverse(IDTSSequence sequence, IList<SsisItem> tasks, IDictionary<Guid, SsisItem> taskDictionary, Application application)
		{
			foreach (Executable executable in sequence.Executables)
			{
				IDTSSequence seq = executable as IDTSSequence;

				if (seq != null)
				{
					SsisContainer container = new SsisContainer(tasks, executable, application);
					
					// Recursion fills the container's Children before the container itself joins
					// the parent list.
					Traverse(seq, container.Children, taskDictionary, application);
					// The indexer overwrites any earlier entry with the same Id rather than
					// throwing.
					taskDictionary[container.Id] = container;
					tasks.Add(container);
				}
				else
				{
					TaskHost task = executable as TaskHost;

					if (task != null)
					{
						MainPipe pipeline = task.InnerObject as MainPipe;

						if (pipeline != null)
						{
							SsisDataFlowTask dataflow = new SsisDataFlowTask(tasks, executable, application);

							foreach (IDTSComponentMetaData100 metadata in pipeline.ComponentMetaDataCollection)
							{								
								dataflow.Items.Add(new SsisComponent(dataflow.Items, metadata, application));
							}

							foreach (IDTSPath100 path in pipeline.PathCollection)
							{
								dataflow.Items.Add(new SsisDataflowPath(dataflow.Items, path.ID, path.StartPoint.IsErrorOut));
							}
							tasks.Add(dataflow);
							taskDictionary[dataflow.Id] = dataflow;
							// Skips the generic task-item fallback below for pipeline tasks.
							continue;
						}
					}

					SsisTaskItem item = new SsisTaskItem(tasks, executable, application);

					tasks.Add(item);
					taskDictionary[item.Id] = item;
				}
			}

			var ssisPrecedenceConstraints = sequence
				.PrecedenceConstraints.OfType<PrecedenceConstraint>()
				.Select(p => new SsisPrecedenceConstraint(tasks, p));

			foreach (var constraint in ssisPrecedenceConstraints)
			{
				tasks.Add(constraint);
				taskDictionary[constraint.Id] = constraint;
			}
		}
    }
}
