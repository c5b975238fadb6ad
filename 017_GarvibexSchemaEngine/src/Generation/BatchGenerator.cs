/*
 * Turns a list of action items into parsed SQL batches, and can also write them to a file.
 * GenerateBatches copies the items and removes those that are deselected or that the target server
 * version or Azure cannot take. When transacted output is on, it emits non-transactable "before"
 * items, then a transaction-start script, then the remaining items, then a transaction-end script,
 * then non-transactable "after" items. When it is off, every remaining item goes through the
 * single middle pass. Each item is scripted by GetScriptStorageForActionListItem and split by
 * BatchParser with a running line count. Optional callbacks receive progress and warnings along
 * the way.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.Batching;

namespace Garvibex.SchemaEngine.Generation
{
    public static class BatchGenerator
    {
        /// <summary>
        /// Every call passes the item's descriptive name, then the running counter, then the item
        /// total counted before pruning, in that order.
        /// </summary>
        public delegate void BatchGenerated(string objectDescriptiveName, int itemCount, int itemsComplete);

        /// <summary>
        /// Receives a ScriptStorage whose Warnings list holds the warnings for one item.
        /// </summary>
        public delegate void BatchWarning(ScriptStorage storageObject);

        /// <summary>
        /// Convenience overload that runs without progress or warning callbacks.
        /// </summary>
        public static IEnumerable<ParsedBatch> GenerateBatches(IEnumerable<ActionListItem> actionListItems, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            return GenerateBatches(actionListItems, options, serverVersion, null, null);
        }

        public static IEnumerable<ParsedBatch> GenerateBatches(IEnumerable<ActionListItem> actionListItems, GenerationOptions options, DatabaseServerVersion serverVersion, BatchGenerated batchGeneratedCallback, BatchWarning batchWarningCallback)
        {
            if (options == null)
            {
                throw new ArgumentNullException("options");
            }

            // Captured once, so every table store and restore script in this run receives the same
            // timestamp.
            var referenceTime = DateTime.UtcNow;

            var pbs = new List<ParsedBatch>();

            // Running total of lines emitted so far. It is passed to every ParseBatches call and
            // advanced by each batch's LineCount, so numbering continues across items and the
            // transaction scripts.
            var lineCount = 0;

            // Works on a copy, so pruning never changes the caller's sequence.
            List<ActionListItem> localItems = new List<ActionListItem>(actionListItems);

            int numberGenerated = 0;
            // Counted before pruning, so the total includes deselected items, which never trigger
            // a progress callback; the counter can therefore finish below this total.
            var actionListItemsCount = localItems.Count;

            // prune out deselected stuff
            var skipWarnings = new List<ScriptGenerationWarning>();
            // Walks backwards so that RemoveAt does not shift indexes that have not been visited
            // yet.
            for (int i = localItems.Count - 1; i >= 0; i--)
            {
                var ali = localItems[i];
                if (!ali.IsSelected)
                {
                    localItems.RemoveAt(i);
                }
                else
                {
                    // Removes an item whose entry needs a newer compatibility level than
                    // serverVersion, or that is unsupported on Azure when the target is Azure.
                    // Items with a null Entry are always kept.
                    if (ali.Entry != null && (ali.Entry.CompatibilityLevel.IsHigherThan(serverVersion) || (options.IsAzureTarget && !ali.Entry.IsSupportedOnAzure)))
                    {
                        // remove it!
                        if (batchWarningCallback != null)
                        {
                            // The one list is reused for every skipped item and cleared first. It
                            // is paired with a storage object that has no scripts and only a
                            // critical warning.
                            skipWarnings.Clear();
                            skipWarnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Critical, Strings.BatchGenerator_Object_cannot_be_created_on_this_server_version, ali.Entry));
                            var ss = new ScriptStorage(null, skipWarnings, ali.Entry, serverVersion, ali.GenerationType);
                            batchWarningCallback.Invoke(ss);
                        }
                        localItems.RemoveAt(i);
                        if (batchGeneratedCallback != null)
                        {
                            batchGeneratedCallback.Invoke(ali.Entry.ObjectDesriptiveName, ++numberGenerated, actionListItemsCount);
                        }
                    }
                }
            }

            // insert the "off transaction" operations
            foreach (var ali in localItems)
            {
                // Runs only when transacted output is on; non-transactable items placed Before are
                // scripted ahead of the transaction start.
                if (ali.Entry != null && !ali.Entry.IsTransactable(serverVersion) && ali.Entry.NonTransactablePosition(ali.GenerationType) == NonTransactableItemPosition.Before && options.UseTransactedSchemaModificationSql)
                {
                    var ss = GetScriptStorageForActionListItem(options, serverVersion, localItems, ali, referenceTime);
                    if (options.UseTransactedSchemaModificationSql)
                    {
                        // Adds a low-level warning saying the object will run outside the
                        // transaction.
                        ss.Warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Low, string.Format(CultureInfo.CurrentCulture, Strings.BatchGenerator__0___1__will_be_created_outside_of_the_transaction_, ali.Entry.NonTransactableDescription, ali.Entry.ObjectDesriptiveName), ali.Entry));
                    }

                    if (ss != null)
                    {
                        if (ss.Warnings.Count > 0 && batchWarningCallback != null)
                        {
                            batchWarningCallback.Invoke(ss);
                        }

                        // Splits the item's SQL on the configured separator and appends each
                        // batch, moving lineCount forward by that batch's lines.
                        foreach (ParsedBatch
                                     pb in
                                     BatchParser.ParseBatches(ss.GetResultantSql(options, false), options.BatchSeparator,
                                                              lineCount))
                        {
                            lineCount += pb.LineCount;
                            pbs.Add(pb);
                        }
                    }

                    if (batchGeneratedCallback != null)
                    {
                        batchGeneratedCallback.Invoke(ali.Entry.ObjectDesriptiveName, ++numberGenerated, actionListItemsCount);
                    }
                }
            }

            // start and end a transaction
            if (options.UseTransactedSchemaModificationSql)
            {
                // SQL Server 2000 gets its own start script and every other version uses the 2005
                // one. These scripts are split on a fixed "GO" rather than on
                // options.BatchSeparator.
                var pb = serverVersion == DatabaseServerVersion.SqlServer2000 ? Resources.SQLServer2000TransactionStart : Resources.SQLServer2005TransactionStart;
                foreach (
                    ParsedBatch parsedBatch in BatchParser.ParseBatches(pb, "GO",
                                                                        lineCount))
                {
                    lineCount += parsedBatch.LineCount;
                    pbs.Add(parsedBatch);
                }
            }

            // write out the scripts
            foreach (var ali in localItems)
            {
                // Main pass: items with no Entry are always scripted. Items with an entry are
                // scripted unless PreEmitted, and, when transactions are on, only if they are
                // transactable, because non-transactable ones belong to the before and after
                // passes.
                if ((ali.Entry != null && !ali.Entry.PreEmitted && (ali.Entry.IsTransactable(serverVersion) || !options.UseTransactedSchemaModificationSql)) || ali.Entry == null)
                {
                    ScriptStorage ss = GetScriptStorageForActionListItem(options, serverVersion, localItems, ali, referenceTime);
                    // A None item whose scripts are all empty is skipped silently, with no
                    // batches, no warning and no progress callback.
                    if (ali.GenerationType == ScriptGenerationType.None && ss.Scripts.All(string.IsNullOrEmpty)) // this is an item to not even issue a warning
                    {
                        continue;
                    }

                    if (ss != null)
                    {
                        if (ss.Warnings.Count > 0 && batchWarningCallback != null)
                        {
                            batchWarningCallback.Invoke(ss);
                        }

                        foreach (ParsedBatch
                                     pb in
                                     BatchParser.ParseBatches(ss.GetResultantSql(options, false), options.BatchSeparator,
                                                              lineCount))
                        {
                            lineCount += pb.LineCount;
                            pbs.Add(pb);
                        }
                    }

                    if (batchGeneratedCallback != null)
                    {
                        // With no entry, progress is reported using the generation type's noun
                        // instead of an object name.
                        batchGeneratedCallback.Invoke(ali.Entry != null ? ali.Entry.ObjectDesriptiveName : ali.GenerationType.GetNoun(), ++numberGenerated, actionListItemsCount);
                    }
                }
                else if (ali.Entry != null && ali.Entry.PreEmitted)
                {
                    if (batchGeneratedCallback != null)
                    {
                        batchGeneratedCallback.Invoke(ali.Entry.ObjectDesriptiveName, ++numberGenerated, actionListItemsCount);
                    }
                }
            }

            if (options.UseTransactedSchemaModificationSql)
            {
                // Closes the transaction with the end script that matches the start script chosen
                // above.
                var pb = serverVersion == DatabaseServerVersion.SqlServer2000 ? Resources.SQLServer2000TransactionEnd : Resources.SQLServer2005TransactionEnd;
                foreach (
                    ParsedBatch parsedBatch in BatchParser.ParseBatches(pb, "GO",
                                                                        lineCount))
                {
                    lineCount += parsedBatch.LineCount;
                    pbs.Add(parsedBatch);
                }
            }

            // insert the "off transaction" operations
            foreach (var ali in localItems)
            {
                // After pass: non-transactable items placed After are emitted once the transaction
                // has ended, again only when transacted output is on, and PreEmitted entries are
                // skipped.
                if (ali.Entry != null && !ali.Entry.PreEmitted && !ali.Entry.IsTransactable(serverVersion) && ali.Entry.NonTransactablePosition(ali.GenerationType) == NonTransactableItemPosition.After && options.UseTransactedSchemaModificationSql)
                {
                    var ss = GetScriptStorageForActionListItem(options, serverVersion, localItems, ali, referenceTime);
                    if (options.UseTransactedSchemaModificationSql)
                    {
                        ss.Warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Low, string.Format(CultureInfo.CurrentCulture, Strings.BatchGenerator__0___1__will_be_created_outside_of_the_transaction_, ali.Entry.NonTransactableDescription, ali.Entry.ObjectDesriptiveName), ali.Entry));
                    }

                    if (ss != null)
                    {
                        if (ss.Warnings.Count > 0 && batchWarningCallback != null)
                        {
                            batchWarningCallback.Invoke(ss);
                        }

                        foreach (
                            ParsedBatch
                                pb in
                                BatchParser.ParseBatches(ss.GetResultantSql(options, false),
                                                         options.BatchSeparator, lineCount))
                        {
                            lineCount += pb.LineCount;
                            pbs.Add(pb);
                        }
                    }

                    if (batchGeneratedCallback != null)
                    {
                        batchGeneratedCallback.Invoke(ali.Entry.ObjectDesriptiveName, ++numberGenerated, actionListItemsCount);
                    }
                }
            }
            return pbs;
        }

        /// <summary>
        /// Sends special generation types to their GenerationHelper routines and everything else to
        /// the item's own Script. Only the routines that disable foreign keys and DML triggers for
        /// restore receive the whole item list; the matching enable routines take only the server
        /// version.
        /// </summary>
        private static ScriptStorage GetScriptStorageForActionListItem(GenerationOptions options, DatabaseServerVersion serverVersion,
                                                                       IEnumerable<ActionListItem> localItems, ActionListItem ali, DateTime referenceTime)
        {
            ScriptStorage ss;
            switch (ali.GenerationType)
            {
                case ScriptGenerationType.TransferSchema:
                    ss = GenerationHelper.ScriptTransferSchema(ali, options, serverVersion);
                    break;

                case ScriptGenerationType.AlterAuthorization:
                case ScriptGenerationType.AlterAuthorizationPreDrop:
                    ss = GenerationHelper.ScriptAlterAuthorization(ali, options, serverVersion);
                    break;

                case ScriptGenerationType.TableStore:
                case ScriptGenerationType.TableStoreForClrTypeAlter:
                    ss = GenerationHelper.ScriptTableStore(ali, options, serverVersion, referenceTime);
                    break;

                case ScriptGenerationType.TableRestore:
                case ScriptGenerationType.TableRestoreForClrTypeAlter:
                    ss = GenerationHelper.ScriptTableRestore(ali, options, serverVersion, referenceTime);
                    break;

                case ScriptGenerationType.DisableForeignKeysForRestore:
                    ss = GenerationHelper.ScriptDisableForeignKeysForRestore(serverVersion, localItems);
                    break;

                case ScriptGenerationType.EnableForeignKeysForRestore:
                    ss = GenerationHelper.ScriptEnableForeignKeysForRestore(serverVersion);
                    break;

                case ScriptGenerationType.DisableDmlTriggersForRestore:
                    ss = GenerationHelper.ScriptDisableDmlTriggersForRestore(serverVersion, localItems);
                    break;

                case ScriptGenerationType.EnableDmlTriggersForRestore:
                    ss = GenerationHelper.ScriptEnableDmlTriggersForRestore(serverVersion);
                    break;

                case ScriptGenerationType.Rename:
                    ss = GenerationHelper.ScriptRename(ali, serverVersion);
                    break;

                default:
                    ss = ali.Script(options, serverVersion);
                    break;
            }

            return ss;
        }

        public static IEnumerable<ParsedBatch> GenerateBatchesAndWriteFile(IEnumerable<ActionListItem> actionListItems, GenerationOptions options, DatabaseServerVersion serverVersion, string fileName)
        {
            // Checked before any batching, so no file is created when options is null.
            if (options == null)
            {
                throw new ArgumentNullException("options");
            }

            // Runs without callbacks and puts all batches into a list before the file is opened.
            List<ParsedBatch> ret = new List<ParsedBatch>(GenerateBatches(actionListItems, options, serverVersion));

            // Overwrites any existing file and writes UTF-8, which StreamWriter starts with a byte
            // order mark.
            using (TextWriter tw = new StreamWriter(fileName, false, Encoding.UTF8))
            {
                foreach (ParsedBatch parsedBatch in ret)
                {
                    // Each batch's SQL is followed directly by options.BatchSeparator and a line
                    // break. If a batch does not end in a newline, the separator lands on its last
                    // line.
                    tw.Write(parsedBatch.BatchSql);
                    tw.WriteLine(options.BatchSeparator);
                }
            }
            return ret;
        }
    }
}
