/*
 * Walks an SSIS package's executable tree and builds the item model that the renderer draws.
 * Traverse fills the given list with one item per executable in the sequence, recursing into
 * nested sequences so that each container's children land in its own Children list. It then
 * appends the sequence's precedence constraints after the executables. The dictionary is passed
 * down through every recursion level, so it ends up as one flat Id lookup of all items, nested or
 * not.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.Common.Providers.Ssis2017.Parser {
    internal static class PackageItemTraverser {
        public static void Traverse(IDTSSequence sequence, IList<SsisItem> tasks, IDictionary<System.Guid, SsisItem> taskDictionary, Application application) {
            var enumerator = sequence.Executables.GetEnumerator();
            while(enumerator.MoveNext()) {
                // Checks run in order: sequence containers first, then task hosts whose inner
                // object is a data flow pipeline; anything else becomes a plain task item.
                Executable Executable = enumerator.Current;

                var childSequence = Executable as IDTSSequence;
                if(childSequence != null) {
                    SsisContainer item = new SsisContainer(tasks, Executable, application);
                    // Children are filled before the container is added, so the container appears
                    // in its parent list only after its own subtree is built.
                    Traverse(childSequence, item.Children, taskDictionary, application);

                    // Indexer assignment means a repeated Id replaces the earlier entry instead of
                    // throwing.
                    taskDictionary[item.Id] = item;
                    tasks.Add(item);
                    continue;
                }

                TaskHost executeablesAsTask = Executable as TaskHost;
                if(executeablesAsTask != null) {
                    var pipeline = executeablesAsTask.InnerObject as MainPipe;
                    if(pipeline != null) {
                        SsisDataFlowTask item = new SsisDataFlowTask(tasks, Executable, application);

                        // Components and paths go only into the task's Items list, components
                        // before paths, and are not put into the dictionary.
                        foreach(IDTSComponentMetaData100 component in pipeline.ComponentMetaDataCollection) {
                            item.Items.Add(new SsisComponent(item.Items, component, application));
                        }

                        foreach(IDTSPath100 path in pipeline.PathCollection) {
                            item.Items.Add(new SsisDataflowPath(item.Items, path.ID, path.StartPoint.IsErrorOut));
                        }

                        tasks.Add(item);
                        taskDictionary[item.Id] = item;

                        continue;
                    }
                }

                SsisTaskItem taskItem = new SsisTaskItem(tasks, Executable, application);
                tasks.Add(taskItem);
                taskDictionary[taskItem.Id] = taskItem;
            }

            // Only this level's constraints are added here; nested sequences add theirs during
            // their own recursive call.
            foreach(SsisPrecedenceConstraint precedenceConstraint in sequence.PrecedenceConstraints
                        .OfType<PrecedenceConstraint>()
                        .Select(constraint => {
                            return new SsisPrecedenceConstraint(tasks, constraint);
                        })) {
                tasks.Add(precedenceConstraint);
                taskDictionary[precedenceConstraint.Id] = precedenceConstraint;
            }
        }
    }
}
