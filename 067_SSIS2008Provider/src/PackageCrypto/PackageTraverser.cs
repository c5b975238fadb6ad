using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using SSIS2008Provider.Parser;

namespace PackageCrypto
{
    /// <summary>
    /// Builds the diagram items of a sequence: containers (with their children), data flows (with
    /// their components and paths), other tasks and the precedence constraints. Each item goes into
    /// its own level's list and into one lookup by id shared by all levels.
    /// </summary>
    internal static class PackageTraverser
    {
        public static void Traverse(IDTSSequence sequence, IList<SsisItem> tasks, IDictionary<Guid, SsisItem> taskDictionary, Application application)
        {
            foreach (Executable executable in sequence.Executables)
            {
                var childSequence = executable as IDTSSequence;
                if (childSequence != null)
                {
                    var container = new SsisContainer(tasks, executable, application);
                    Traverse(childSequence, container.Children, taskDictionary, application);
                    taskDictionary[container.Id] = container;
                    tasks.Add(container);
                    continue;
                }

                var pipeline = (executable as TaskHost)?.InnerObject as MainPipe;
                if (pipeline != null)
                {
                    var dataflow = new DataFlowDiagram(tasks, executable, application);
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
                    continue;
                }

                var item = new SsisTaskItem(tasks, executable, application);
                tasks.Add(item);
                taskDictionary[item.Id] = item;
            }

            foreach (var constraint in sequence.PrecedenceConstraints.OfType<PrecedenceConstraint>().Select(p => new SsisPrecedenceConstraint(tasks, p)))
            {
                tasks.Add(constraint);
                taskDictionary[constraint.Id] = constraint;
            }
        }
    }
}
