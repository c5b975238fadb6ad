/*
 * Turns a list of schema differences into an ordered list of script actions that bring one schema
 * container in line with another. The public entry points pick source and target by direction and
 * settle on a target server version, then run a fixed pipeline. BuildInitialActionList maps each
 * difference to create, drop, alter, rename, transfer-schema or authorization items and records
 * the unselected ones. Column alters are widened where needed, dependencies are pulled in,
 * foreign-key and other alters are split into drop-and-create pairs, and PostScan prunes and
 * retypes items. Items are then bucketed by ordering value, grouped by key, released in dependency
 * order and flattened. Each stage reads the previous stage's dictionary, where every item is its
 * own key, and several stages change the entries and items they pass through, such as IsSelected,
 * IsCreatable, GenerationType and OrderingKey.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;


namespace Garvibex.SchemaEngine.Generation
{
    /// <summary>
    /// Handles the logic of how to generate insert scripts for a schema
    /// </summary>
    public static class ActionListCreator
    {
        #region Public Methods

        /// <summary>
        /// Creates the action list.
        /// </summary>
        /// <param name="leftContainer">The script output container.</param>
        /// <param name="rightContainer">The data file container.</param>
        /// <param name="differences">List of entries to be compared.</param>
        /// <param name="direction">The direction.</param>
        /// <param name="includeDependencies">Whether or not to include dependency scripts for creating, altering, and dropping objects.</param>
        /// <param name="generationOptions">The generation options.</param>
        /// <param name="comparisonOptions">Comparison options.</param>
        /// <returns>An <see cref="IList"/> of <see cref="ActionListItem"/> objects.</returns>
        public static IEnumerable<ActionListItem> CreateActionList(SchemaContainer leftContainer, SchemaContainer rightContainer, IList<SchemaDifference> differences, SynchronizationDirection direction, bool includeDependencies, GenerationOptions generationOptions, ComparisonOptions comparisonOptions)
        {
            // set containers based on direction
            SchemaContainer sourceContainer = direction == SynchronizationDirection.LeftToRight ? leftContainer : rightContainer;
            SchemaContainer targetContainer = direction == SynchronizationDirection.LeftToRight ? rightContainer : leftContainer;

            // determine the target server version
            DatabaseServerVersion targetServerVersion = (targetContainer.ServerVersion != DatabaseServerVersion.Unknown ? targetContainer.ServerVersion : sourceContainer.ServerVersion);
            // The version chosen just before prefers the target container's and falls back to the
            // source's when the target reports Unknown. This branch runs only when both are
            // Unknown and then assumes SqlServer2016. For example, target Unknown with source
            // SqlServer2016 already yields SqlServer2016 without reaching here.
            if (targetServerVersion == DatabaseServerVersion.Unknown)
            {
                targetServerVersion = DatabaseServerVersion.SqlServer2016; // default to Sql Server 2016
            }

            // The resolved version goes to the overload that does the work. Every version-gated
            // step downstream, such as adding authorization items only for SQL Server 2005 or
            // later, reads this value rather than the containers.
            return CreateActionList(leftContainer, rightContainer, differences, direction, targetServerVersion, includeDependencies, generationOptions, comparisonOptions);
        }

        /// <summary>
        /// Creates the action list.
        /// </summary>
        /// <param name="leftContainer">The script output container.</param>
        /// <param name="rightContainer">The data file container.</param>
        /// <param name="differences">List of entries to be compared.</param>
        /// <param name="direction">The direction.</param>
        /// <param name="targetServerVersion">Version of the server we are targetting.</param>        
        /// <param name="includeDependencies">Whether or not to include dependency scripts for creating, altering, and dropping objects.</param>
        /// <param name="generationOptions">The generation options.</param>
        /// <param name="comparisonOptions">Comparison options.</param>
        /// <returns>An <see cref="IList"/> of <see cref="ActionListItem"/> objects.</returns>
        public static IEnumerable<ActionListItem> CreateActionList(SchemaContainer leftContainer, SchemaContainer rightContainer, IList<SchemaDifference> differences, SynchronizationDirection direction, DatabaseServerVersion targetServerVersion, bool includeDependencies, GenerationOptions generationOptions, ComparisonOptions comparisonOptions)
        {
            // Writes into the caller's generation options, so that same options object carries the
            // Azure flag of whichever container is the target for this direction into
            // CheckAndIncludeDependencies and the dependency scanner it calls.
            generationOptions.IsAzureTarget = direction == SynchronizationDirection.LeftToRight ? rightContainer.IsAzure : leftContainer.IsAzure;

            // Every item is stored as both key and value, so later stages can test membership and
            // fetch the stored instance. nonSelectedItems holds unselected differences keyed by
            // entry Key and is read only when dependencies are included.
            Dictionary<ActionListItem, ActionListItem> hashTable;
            Dictionary<string, ActionListItem> nonSelectedItems;
            BuildInitialActionList(differences, direction, targetServerVersion, out hashTable, out nonSelectedItems);
            // Passes the container on the source side for this direction. The replacement
            // whole-object alter is built from the object found there and from that object's
            // EquivalentObject.
            ReplaceColumnAltersWhereNecessary(hashTable, direction == SynchronizationDirection.LeftToRight ? leftContainer : rightContainer);
            // Runs before the foreign-key and alter rewrites below, so items pulled in from
            // unselected differences go through the same rewrites as the selected ones.
            CheckAndIncludeDependencies(targetServerVersion, includeDependencies, hashTable, nonSelectedItems, generationOptions, comparisonOptions);

            Dictionary<ActionListItem, ActionListItem> outputDictionary = new Dictionary<ActionListItem, ActionListItem>();
            // Foreign-key alters are split into a drop of the target constraint and a create of
            // the source constraint. All other items are copied over, and the ContainsKey test
            // skips any item already placed by an earlier split.
            foreach (ActionListItem ali in hashTable.Keys)
            {
                if (ali.GenerationType == ScriptGenerationType.Alter && ali.SourceEntry is SysForeignKeyConstraint)
                {
                    AddDropAndCreateToItemTable(targetServerVersion, outputDictionary, ali);
                }
                else // add it as-is
                {
                    if (!outputDictionary.ContainsKey(ali))
                    {
                        outputDictionary.Add(ali, ali);
                    }
                }               
            }
            // The remaining stages must run in this order. PostScan retypes and prunes, and
            // ReplaceAlters resolves the remaining alters. DoGroupOrdering buckets and groups what
            // is left and sets OrderingKey, and GroupLevelPostScan trims transfer-schema items out
            // of mixed groups.
            Dictionary<ActionListItem, ActionListItem> postScanDictionary = PostScan(outputDictionary);
            postScanDictionary = ReplaceAlters(direction, postScanDictionary, targetServerVersion);
            Dictionary<int, Dictionary<string, ActionListGroup>> orderedDictionary = DoGroupOrdering(postScanDictionary);
            GroupLevelPostScan(orderedDictionary);
            // EnumerateDependencies orders the groups inside each bucket by their references. Emit
            // then walks the buckets in ascending ordering value and flattens them into one list.
            return Emit(EnumerateDependencies(orderedDictionary));
        }

        /// <summary>
        /// Finds column alters that cannot stay as they are because some comparable object they
        /// reference, on either side, lacks a matched equivalent. For each such case it replaces
        /// every object-or-column item of the object the column belongs to with one whole-object
        /// Alter carrying a column-order difference. For example, a column of object 42 that
        /// references an unmatched function records 42. Every ObjectOrColumn item with major id 42
        /// is then removed, and a single Alter for object 42 is added.
        /// </summary>
        private static void ReplaceColumnAltersWhereNecessary(Dictionary<ActionListItem, ActionListItem> hashTable, SchemaContainer sourceContainer)
        {
            // Used only as a set of object ids; the stored values are always 0.
            var columnObjectIDsThatShouldBeAlteredThatCantBeAltered = new Dictionary<int, int>();
            List<ActionListItem> itemsToBeRemoved = new List<ActionListItem>();

            foreach (var ali in hashTable.Keys)
            {
                // Only alters whose entry is a column are tested; other items are left as they
                // are.
                if (ali.GenerationType == ScriptGenerationType.Alter && ali.Entry.ObjectSubClass == DatabaseObjectSubClass.Column)
                {
                    // find whether this is a column alter with only computed columns being referenced.
                    var currentListItem = ali; // removes warning on resharper about curly braces.

                    // True when every object the source column references at any level, other than
                    // the column itself, either has a matched equivalent or is not comparable. A
                    // true result lets the column alter stand.
                    bool shouldShift = ali.SourceEntry.ReferencedObjectsAtAllLevels
                        .Where(se => se.Key != currentListItem.SourceEntry.Key)
                        .All(se => se.EquivalentObject != null && se.EquivalentObjectIsMatched || !se.IsComparable);

                    // now check the target entry
                    if (shouldShift)
                    {
                        // The same test is applied to the target side. Any comparable referenced
                        // object without a matched equivalent sends the column down the rebuild
                        // path.
                        if (ali.TargetEntry.ReferencedObjectsAtAllLevels
                            .Where(se => se.Key != currentListItem.TargetEntry.Key)
                            .Any(se => (se.EquivalentObject == null || !se.EquivalentObjectIsMatched) && se.IsComparable))
                        {
                            shouldShift = false;
                        }
                    }

                    // Keyed by ObjectMajorId, so several blocked columns of one object record it
                    // once and yield a single replacement alter.
                    if (!shouldShift && !columnObjectIDsThatShouldBeAlteredThatCantBeAltered.ContainsKey(ali.SourceEntry.ObjectMajorId))
                    {
                        columnObjectIDsThatShouldBeAlteredThatCantBeAltered.Add(ali.SourceEntry.ObjectMajorId, 0);
                    }
                }
            }

            // now if there are some keys that we need to somehow change
            if (columnObjectIDsThatShouldBeAlteredThatCantBeAltered.Count > 0)
            {
                // Removes every item of class ObjectOrColumn whose major id was recorded. This
                // covers the object's other column items and any item on the object itself, so
                // none of them remains beside the whole-object alter.
                itemsToBeRemoved.AddRange(hashTable.Keys.Where(ali => ali.Entry.ObjectClass == DatabaseObjectClass.ObjectOrColumn && columnObjectIDsThatShouldBeAlteredThatCantBeAltered.ContainsKey(ali.Entry.ObjectMajorId))); // remove these
                // Removal runs over a separate list because the dictionary cannot change while its
                // keys are being enumerated.
                foreach (var listItem in itemsToBeRemoved.Where(hashTable.ContainsKey))
                {
                    hashTable.Remove(listItem);
                }

                // create the alter items
                foreach (int objectId in columnObjectIDsThatShouldBeAlteredThatCantBeAltered.Keys)
                {
                    // The object is looked up in the source-side container. When it is missing or
                    // has no equivalent, no replacement alter is added for that id, though its
                    // items were already removed.
                    SysEntry objectOrColumn = sourceContainer.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, objectId);
                    if (objectOrColumn != null && objectOrColumn.EquivalentObject != null)
                    {
                        // The single SubEntryOrder difference field marks the change as a
                        // difference in column order. The source object is the entry and its
                        // equivalent is the target, with no ParentItem, like items built from
                        // selected differences.
                        var newAli = new ActionListItem(ScriptGenerationType.Alter, objectOrColumn, objectOrColumn.EquivalentObject, new[] { new SchemaDifferenceField("ColumnOrder", "column_order", Strings.ActionListCreator_The_column_order_differs__meaning_the_entity_must_be_re_built, string.Empty, FieldDifferenceType.SubEntryOrder) }, null);
                        if (!hashTable.ContainsKey(newAli))
                        {
                            hashTable.Add(newAli, newAli);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Flattens the per-ordering-value group lists into the final sequence. It walks the
        /// ordering values in ascending order and, inside each one, takes the groups in the order
        /// EnumerateDependencies left them.
        /// </summary>
        private static IEnumerable<ActionListItem> Emit(IDictionary<int, List<ActionListGroup>> outputDictionary)
        {
            // build ordering key
            var orderingKeyList = new List<int>();
            // ScriptGenerationTypeOrdering.Keys can give several generation types the same value,
            // so repeats are skipped before sorting. For example, keys 3, 1, 3, 2 become 1, 2, 3.
            foreach (int key in ScriptGenerationTypeOrdering.Keys.Where(i => !orderingKeyList.Contains(i))) // in case of duplicates, only add them once
            {
                orderingKeyList.Add(key);
            }

            orderingKeyList.Sort();
            var outputList = new List<ActionListItem>();

            foreach (int orderingKey in orderingKeyList)
            {
                // Indexing assumes a list exists for this ordering value; EnumerateDependencies
                // creates one for the value of each ScriptGenerationType.
                List<ActionListGroup> interm = outputDictionary[orderingKey];

                // True only for the bucket that TableRestore maps to, and only when that bucket
                // holds at least one group. An empty restore bucket emits nothing, not even the
                // wrapper items.
                bool createDeleteTriggerGroup = orderingKey == ScriptGenerationTypeOrdering.Keys[(int)ScriptGenerationType.TableRestore] && interm.Count > 0;

                if (createDeleteTriggerGroup)
                {
                    // These wrapper items carry no entries. Foreign keys and DML triggers are
                    // disabled before the restore bucket's items and enabled again after them, in
                    // the same foreign-key-then-trigger order.
                    outputList.Add(new ActionListItem(ScriptGenerationType.DisableForeignKeysForRestore, null, null, null, null));
                    outputList.Add(new ActionListItem(ScriptGenerationType.DisableDmlTriggersForRestore, null, null, null, null));
                }

                foreach (ActionListGroup actionListSubSet in interm)
                {
                    // A group of one item needs no sorting. Larger groups use the group's own
                    // Sort, after DoGroupOrdering has given each item an OrderingKey.
                    if (actionListSubSet.Count > 1)
                    {
                        actionListSubSet.Sort();
                    }
                    outputList.AddRange(actionListSubSet);
                }

                if (createDeleteTriggerGroup)
                {
                    outputList.Add(new ActionListItem(ScriptGenerationType.EnableForeignKeysForRestore, null, null, null, null));
                    outputList.Add(new ActionListItem(ScriptGenerationType.EnableDmlTriggersForRestore, null, null, null, null));
                }
            }

            return outputList;
        }

        /// <summary>
        /// Orders the groups in each bucket so that a group comes out only after the groups it
        /// depends on in that same bucket. It makes repeated passes over the bucket's remaining
        /// groups. Each pass releases every group whose items reference no key still pending
        /// elsewhere in the bucket, and passes repeat until one holds nothing back. Only groups in
        /// the same bucket can block; order across buckets comes from Emit's ascending ordering
        /// values.
        /// </summary>
        private static Dictionary<int, List<ActionListGroup>> EnumerateDependencies(Dictionary<int, Dictionary<string, ActionListGroup>> crazyDictionary)
        {
            var outputDictionary = new Dictionary<int, List<ActionListGroup>>();
            // Seeds an empty list for the ordering value of every ScriptGenerationType, so Emit
            // can index any such value even when no item landed in it.
            foreach (int key in Enum.GetValues(typeof(ScriptGenerationType)).Cast<ScriptGenerationType>().Select(sgt => ScriptGenerationTypeOrdering.Keys[(int)sgt]).Where(key => !outputDictionary.ContainsKey(key)))
            {
                outputDictionary.Add(key, new List<ActionListGroup>());
            }

            // iterate over each grouping of associated actionlist items (which will be in a defined order eventually)
            foreach (KeyValuePair<int, Dictionary<string, ActionListGroup>> itemTable in crazyDictionary)
            {
                var workingDictionary = itemTable.Value;

                bool completed = false;

                while (!completed)
                {
                    completed = true;

                    // Enumerates a snapshot because released groups are removed from
                    // workingDictionary inside the loop.
                    foreach (KeyValuePair<string, ActionListGroup> kvp in new List<KeyValuePair<string, ActionListGroup>>(workingDictionary))
                    {
                        ActionListGroup alg = kvp.Value;
                        // get all the keys
                        var keys = alg.Select(ali => ali.Entry.Key).ToList();
                        var willBeSafeToRemove = true;
                        foreach (ActionListItem ali in alg)
                        {
                            string aliKey = ali.Entry.Key;
                            // A recreate item is looked up under its equivalent object's key, the
                            // same key space its dependencies are translated into below.
                            if (ali.IsRecreateItem && ali.Entry.EquivalentObject != null)
                            {
                                aliKey = ali.Entry.EquivalentObject.Key;
                            }

                            // are any referenced CLR/XML collections in the dictionary currently, but in a position where we should NOT remove this item
                            var referencedObjectList = new List<SysEntry>(ali.Entry.ReferencedExecutableObjects);
                            referencedObjectList.AddRange(ali.Entry.ReferencedObjects);
                            referencedObjectList.AddRange(ali.Entry.ReferencedXmlSchemaCollections);

                            foreach (SysEntry dependency in referencedObjectList)
                            {
                                var weReferenceIt = dependency.References(ali.Entry) || dependency.ReferencedExecutableObjects.Contains(ali.Entry);
                                // A definable object ignores a dependency that references it back,
                                // or that lists it among its referenced executable objects. As a
                                // result, two objects that reference each other do not each wait
                                // for the other.
                                var weWantToFilterThisOut = ali.Entry is IDefinableObject && weReferenceIt;

                                if (!weWantToFilterThisOut)
                                {
                                    string dependencyKey = dependency.Key;
                                    // For recreate items the dependency becomes its equivalent's
                                    // key, or its own key prefixed with R when it has no
                                    // equivalent. This is the same translation applied to aliKey,
                                    // so the two are compared in one key space.
                                    if (ali.IsRecreateItem)
                                    {
                                        if (dependency.EquivalentObject != null)
                                        {
                                            dependencyKey = dependency.EquivalentObject.Key;
                                        }
                                        else
                                        {
                                            dependencyKey = "R" + dependency.Key;
                                        }
                                    }

                                    // A dependency that resolves to the item's own key is skipped.
                                    if (dependencyKey != aliKey)
                                    {
                                        // also looking up by parent object here, specifically for the create parent table and XML index styles
                                        var parentKey = dependency.ParentObject != null ? dependency.ParentObject.Key : string.Empty;
                                        if (ali.IsRecreateItem && dependency.ParentObject != null)
                                        {
                                            if (dependency.ParentObject.EquivalentObject != null)
                                            {
                                                parentKey = dependency.ParentObject.EquivalentObject.Key;
                                            }
                                            else
                                            {
                                                parentKey = "R" + dependency.ParentObject.Key;
                                            }
                                        }

                                        // Rebuilds the grouped key under which DoGroupOrdering
                                        // filed the dependency. An XML index gets XM: plus its
                                        // grandparent key, and a column gets TC: plus its parent
                                        // key; recreate items use the parent's equivalent instead.
                                        // An XML index depending on another XML index gets no such
                                        // key.
                                        var ownedGroupKey = string.Empty;
                                        if (dependency is SysXmlIndex && !(ali.Entry is SysXmlIndex))
                                        {
                                            ownedGroupKey = "XM:" + dependency.ParentObject.ParentObject.Key;
                                            if (ali.IsRecreateItem && dependency.ParentObject.EquivalentObject != null)
                                            {
                                                ownedGroupKey = "XM:" + dependency.ParentObject.EquivalentObject.Key;
                                            }
                                        }
                                        else if (dependency is SysColumn)
                                        {
                                            ownedGroupKey = "TC:" + dependency.ParentObject.Key;
                                            if (ali.IsRecreateItem && dependency.ParentObject.EquivalentObject != null)
                                            {
                                                ownedGroupKey = "TC:" + dependency.ParentObject.EquivalentObject.Key;
                                            }
                                        }

                                        // The item is held back when the dependency's own key,
                                        // parent key or grouped key names a group still pending in
                                        // this bucket that is not its own. One blocking reference
                                        // ends the scan of this item's dependencies.
                                        if (workingDictionary.ContainsKey(dependencyKey) && !keys.Contains(dependencyKey))
                                        {
                                            willBeSafeToRemove = false;
                                            break;
                                        }
                                        if (!string.IsNullOrEmpty(parentKey) && workingDictionary.ContainsKey(parentKey) && !keys.Contains(parentKey))
                                        {
                                            willBeSafeToRemove = false;
                                            break;
                                        }
                                        if (!string.IsNullOrEmpty(ownedGroupKey) && workingDictionary.ContainsKey(ownedGroupKey) && !keys.Contains(ownedGroupKey))
                                        {
                                            willBeSafeToRemove = false;
                                            break;
                                        }
                                    }
                                }
                            }
                        }

                        if (willBeSafeToRemove)
                        {
                            // Drop groups are inserted at the front, which reverses their release
                            // order. If drop A references B, B is released first, then A is
                            // released and lands ahead of it, so the dependent is dropped first.
                            // Other groups are appended, so B is created before A.
                            if (alg.GenerationType == ScriptGenerationType.Drop || alg.GenerationType == ScriptGenerationType.DropPostCreate)
                            {
                                outputDictionary[itemTable.Key].Insert(0, alg);
                            }
                            else
                            {
                                outputDictionary[itemTable.Key].Add(alg);
                            }

                            // Removing a released group stops it blocking others on the next pass.
                            // For example, once B is gone, A's reference to B no longer finds B in
                            // workingDictionary.
                            workingDictionary.Remove(kvp.Key);

                        }
                        else
                        {
                            // Any group held back forces another pass over the groups that remain.
                            completed = false;
                        }
                    }
                }
            }
            return outputDictionary;
        }

        /// <summary>
        /// In each group, removes a TransferSchema item when the same group also holds a Create,
        /// CreatePostRestore, Drop or DropPostCreate item. If a group has several TransferSchema
        /// items, only the last one met in the loop is remembered and removed.
        /// </summary>
        private static void GroupLevelPostScan(Dictionary<int, Dictionary<string, ActionListGroup>> itemTable)
        {
            foreach (var dictionary in itemTable.Values)
            {
                foreach (var group in dictionary.Values)
                {
                    ActionListItem discovered = null;
                    bool remove = false;

                    foreach (var item in group)
                    {
                        var generationType = item.GenerationType;

                        if (generationType == ScriptGenerationType.TransferSchema)
                        {
                            discovered = item;
                        }

                        switch (generationType)
                        {
                            case ScriptGenerationType.Create:
                            case ScriptGenerationType.CreatePostRestore:
                            case ScriptGenerationType.Drop:
                            case ScriptGenerationType.DropPostCreate:
                                remove = true;
                                break;
                        }
                    }

                    if (remove && discovered != null)
                    {
                        group.Remove(discovered);
                    }
                }
            }
        }

        /// <summary>
        /// Sorts items into buckets keyed by the ordering value of their generation type and,
        /// inside each bucket, into groups by key, setting OrderingKey for sorting within a group.
        /// Columns share a TC: group per parent and carry their ColumnID, while XML indexes share
        /// an XM: group per grandparent. All other items group by their own Key with OrderingKey 1
        /// for TransferSchema, 3 for AlterAuthorization and 2 otherwise. Each group's
        /// GenerationType comes from the first item that opened it, and EnumerateDependencies uses
        /// it to put drop groups first.
        /// </summary>
        private static Dictionary<int, Dictionary<string, ActionListGroup>> DoGroupOrdering(Dictionary<ActionListItem, ActionListItem> itemTable)
        {
            var crazyDictionary = new Dictionary<int, Dictionary<string, ActionListGroup>>();
            foreach (var key in Enum.GetValues(typeof(ScriptGenerationType)).Cast<ScriptGenerationType>().Select(sgt => ScriptGenerationTypeOrdering.Keys[(int)sgt]).Where(key => !crazyDictionary.ContainsKey(key)))
            {
                crazyDictionary.Add(key, new Dictionary<string, ActionListGroup>());
            }

            foreach (ActionListItem ali in itemTable.Keys)
            {
                // The generation type's integer value indexes ScriptGenerationTypeOrdering.Keys.
                // Types that share a value share a bucket, so their groups are dependency-ordered
                // together.
                int ord = ScriptGenerationTypeOrdering.Keys[(int)ali.GenerationType];
                Dictionary<string, ActionListGroup> currDictionary = crazyDictionary[ord];

                if (ali.Entry is SysColumn)
                {
                    var column = ali.Entry as SysColumn;
                    // Every column of one parent lands in the same group, and its ColumnID becomes
                    // its OrderingKey, e.g. ColumnID 4 gives OrderingKey 4.
                    ali.OrderingKey = column.ColumnID;
                    var key = "TC:" + column.ParentObject.Key;

                    ActionListGroup activeSet;
                    if (currDictionary.TryGetValue(key, out activeSet))
                    {
                        activeSet.Add(ali);
                    }
                    else
                    {
                        activeSet = new ActionListGroup { ali };
                        activeSet.GenerationType = ali.GenerationType;
                        currDictionary.Add(key, activeSet);
                    }
                }
                else if (ali.Entry is SysXmlIndex)
                {
                    var index = ali.Entry as SysXmlIndex;

                    // An index with SecondaryType 0 gets OrderingKey 1 and any other value gets 2.
                    // All XML indexes under the same grandparent share one group, whose key
                    // EnumerateDependencies rebuilds for their dependents.
                    ali.OrderingKey = index.SecondaryType == 0 ? 1 : 2;
                    var key = "XM:" + index.ParentObject.ParentObject.Key;

                    ActionListGroup activeSet;
                    if (currDictionary.TryGetValue(key, out activeSet))
                    {
                        activeSet.Add(ali);
                    }
                    else
                    {
                        activeSet = new ActionListGroup { ali };
                        activeSet.GenerationType = ali.GenerationType;
                        currDictionary.Add(key, activeSet);
                    }
                }
                else if (ali.GenerationType == ScriptGenerationType.TransferSchema) // need to ensure that the transfer schema items are the first thing to take place
                {
                    var key = ali.Key;
                    // TransferSchema items get 1, the lowest OrderingKey given to non-column,
                    // non-XML-index items.
                    ali.OrderingKey = 1;

                    if (!currDictionary.TryGetValue(key, out ActionListGroup activeSet))
                    {
                        activeSet = new ActionListGroup { ali };
                        activeSet.GenerationType = ali.GenerationType;
                        currDictionary.Add(key, activeSet);
                    }
                    else
                    {
                        activeSet.Add(ali);
                    }
                }
                else
                {
                    string key = ali.Key;

                    // An AlterAuthorization item gets 3, while any other item sharing its key gets
                    // 2, so inside a shared group the two carry different ordering values.
                    if (ali.GenerationType == ScriptGenerationType.AlterAuthorization)
                    {
                        ali.OrderingKey = 3;
                    }
                    else
                    {
                        ali.OrderingKey = 2;
                    }

                    if (!currDictionary.TryGetValue(key, out ActionListGroup activeSet))
                    {
                        activeSet = new ActionListGroup { ali };
                        activeSet.GenerationType = ali.GenerationType;
                        currDictionary.Add(key, activeSet);
                    }
                    else
                    {
                        activeSet.Add(ali);
                    }
                }
            }

            return crazyDictionary;
        }

        /// <summary>
        /// Handles transformations that occur after the initial load of the actionlist, because we need an entire picture in order to make the determinations
        /// </summary>
        /// <param name="hashTable">Partially complete actionlist</param>
        /// <returns>A re-transformed actionlist</returns>
        static Dictionary<ActionListItem, ActionListItem> PostScan(Dictionary<ActionListItem, ActionListItem> hashTable)
        {
            // Items are rebuilt into a fresh table. Those parked in the lists below are re-added
            // only if they pass their checks, and the rest go straight in.
            var newHashTable = new Dictionary<ActionListItem, ActionListItem>();
            // demarcate items that could have been rename sources/targets in the differences list

            List<ActionListItem> tableAlterList = new List<ActionListItem>();
            List<ActionListItem> tableDropList = new List<ActionListItem>();
            List<ActionListItem> schemaCreateList = new List<ActionListItem>();
            List<ActionListItem> columnList = new List<ActionListItem>();
            List<ActionListItem> fkList = new List<ActionListItem>();
            List<ActionListItem> transferSchemaList = new List<ActionListItem>();
            List<ActionListItem> restoreList = new List<ActionListItem>();
            List<ActionListItem> storeList = new List<ActionListItem>();
            List<ActionListItem> miscList = new List<ActionListItem>();
            List<ActionListItem> tableRecreateList = new List<ActionListItem>();

            foreach (ActionListItem ali in hashTable.Keys)
            {
                SysTable table = ali.Entry as SysTable;
                // Table alters and table drops always pass through. Among the drops, only tables
                // with a nonzero FilestreamDataSpaceID are tracked, for pruning index items on
                // them.
                if (table != null && (ali.GenerationType == ScriptGenerationType.Alter || ali.GenerationType == ScriptGenerationType.Drop || ali.GenerationType == ScriptGenerationType.DropPostCreate))
                {
                    if (ali.GenerationType == ScriptGenerationType.Alter)
                    {
                        tableAlterList.Add(ali);
                    }
                    else if (table.FilestreamDataSpaceID != 0)
                    {
                        tableDropList.Add(ali);
                    }
                    newHashTable.Add(ali, ali);
                    continue;
                }

                // Column and index items are held back for the checks below. A foreign-key create
                // is added at once but is also tracked for possible retyping.
                switch (ali.Entry.ObjectSubClass)
                {
                    case DatabaseObjectSubClass.Column:
                        columnList.Add(ali);
                        break;
                    case DatabaseObjectSubClass.XmlIndex:
                    case DatabaseObjectSubClass.Index:
                        miscList.Add(ali);
                        break;
                    default:
                        if (ali.Entry.ObjectSubClass == DatabaseObjectSubClass.ForeignKeyConstraint && ali.GenerationType == ScriptGenerationType.Create)
                        {
                            fkList.Add(ali);
                            newHashTable.Add(ali, ali);
                            break;
                        }

                        // Store and restore items are held back. Store-for-CLR-type-alter and
                        // transfer-schema items are kept and also tracked, because their object
                        // ids drive later pruning and retyping.
                        switch (ali.GenerationType)
                        {
                            case ScriptGenerationType.TableRestore:
                                restoreList.Add(ali);
                                break;
                            case ScriptGenerationType.TableStore:
                                storeList.Add(ali);
                                break;
                            case ScriptGenerationType.TableStoreForClrTypeAlter:
                                tableRecreateList.Add(ali);
                                newHashTable.Add(ali, ali);
                                break;
                            case ScriptGenerationType.TransferSchema:
                                transferSchemaList.Add(ali);
                                newHashTable.Add(ali, ali);
                                break;
                            default:
                                // Schema drops are kept but tracked, so they can be retyped to
                                // DropPostCreate when a transfer targets that schema.
                                if ((ali.GenerationType == ScriptGenerationType.Drop ||
                                     ali.GenerationType == ScriptGenerationType.DropPostCreate) &&
                                    ali.Entry.ObjectSubClass == DatabaseObjectSubClass.Schema)
                                {
                                    schemaCreateList.Add(ali);
                                    newHashTable.Add(ali, ali);
                                }
                                else if (ali.GenerationType == ScriptGenerationType.Drop &&
                                         ali.Entry.ObjectSubClass == DatabaseObjectSubClass.FileGroup)
                                {
                                    // A filegroup Drop is always retyped to DropPostCreate, which
                                    // moves it into that type's ordering bucket. This change
                                    // sticks even on the early return below, because the item
                                    // instance is shared.
                                    ali.GenerationType = ScriptGenerationType.DropPostCreate;
                                    newHashTable.Add(ali, ali);
                                }
                                else
                                {
                                    newHashTable.Add(ali, ali);
                                }
                                break;
                        }
                        break;
                }
            }

            // With no table alters, filestream table drops, schema drops or transfers, the input
            // table is returned unchanged. Held-back columns, indexes, stores and restores
            // therefore all stay, and no foreign-key retyping happens.
            if (tableAlterList.Count == 0 && tableDropList.Count == 0 && schemaCreateList.Count == 0 && transferSchemaList.Count == 0)
                return hashTable;

            // Collects the schema ids of every transfer's target side. For example, a transfer
            // whose target entry has ObjectSchemaId 5 turns a drop of an entry with ObjectMajorId
            // 5 into DropPostCreate.
            var ialhs = new HashSet<int>(transferSchemaList.Select(ali => ali.TargetEntry.ObjectSchemaId));
            foreach (var item in schemaCreateList)
            {
                var oid = item.Entry.ObjectMajorId;
                if (ialhs.Contains(oid))
                {
                    item.GenerationType = ScriptGenerationType.DropPostCreate;
                }
            }

            // Collects the target-side major ids of tables being restored. A foreign-key create
            // that references one of them, through its own ReferencedTable or its equivalent's,
            // becomes CreatePostRestore.
            var idalhs = new HashSet<int>(restoreList.Select(ali => ali.TargetEntry.ObjectMajorId));
            foreach (var fk in fkList)
            {
                var sourceFK = fk.Entry as SysForeignKeyConstraint;
                if (sourceFK != null)
                {
                    var sourceTable = sourceFK.ReferencedTable.ObjectId;
                    // Falls back to 0 when the equivalent is not a foreign key constraint.
                    var targetTable = sourceFK.EquivalentObject is SysForeignKeyConstraint ? ((SysForeignKeyConstraint)sourceFK.EquivalentObject).ReferencedTable.ObjectId : 0;
                    if (idalhs.Contains(sourceTable) || idalhs.Contains(targetTable))
                    {
                        fk.GenerationType = ScriptGenerationType.CreatePostRestore;
                    }
                }
            }

            //columns and tables: any tables that were just created or are altered - need to make sure to not make our columns vestigial
            var taelhs = new HashSet<int>(tableAlterList.Select(x => x.SourceEntry.ObjectMajorId)); //columns hs for left objects- tables that have alter
            var taerhs = new HashSet<int>(tableAlterList.Select(x => x.TargetEntry.ObjectMajorId)); //columns hs for right objects- tables that have alter
            //tables and columns
            foreach (var column in columnList)
            {
                bool isLeftContained = column.SourceEntry != null && taelhs.Contains(column.SourceEntry.ObjectMajorId);
                bool isRightContained = column.TargetEntry != null && taerhs.Contains(column.TargetEntry.ObjectMajorId);

                // A column item is left out when its table, matched by source or target major id,
                // has a table alter, which was kept above. For example, an alter of table 42
                // removes every column item whose source or target entry has major id 42.
                if (!isLeftContained && !isRightContained)
                {
                    newHashTable.Add(column, column);
                }
            }

            //fks and tables
            var hsDrops = new HashSet<int>(tableDropList.Select(ali => ali.TargetEntry.ObjectMajorId));

            foreach (var miscListItem in miscList)
            {
                // Index and XML index items are left out when their target parent is a filestream
                // table being dropped. A Rename of an index whose target parent is being restored
                // is also left out; other item types on restored tables are kept.
                if (!(miscListItem.TargetEntry?.ParentObject != null && hsDrops.Contains(miscListItem.TargetEntry.ParentObject.ObjectMajorId)))
                {
                    // also need to make sure that we're not renaming - in which case we want the fk to show up
                    if (!(miscListItem.TargetEntry?.ParentObject != null && idalhs.Contains(miscListItem.TargetEntry.ParentObject.ObjectMajorId)) || miscListItem.GenerationType != ScriptGenerationType.Rename)
                    {
                        newHashTable.Add(miscListItem, miscListItem);
                    }
                }
            }

            // stores
            var sbtelhs = new HashSet<int>(tableRecreateList.Select(x => x.SourceEntry.ObjectMajorId));
            var sbterhs = new HashSet<int>(tableRecreateList.Select(x => x.TargetEntry.ObjectMajorId));

            // Store and restore items are left out when their table, by source or target major id,
            // has a TableStoreForClrTypeAlter item, which was kept above.
            foreach (var storeItem in storeList)
            {
                bool isLeftRecreated = storeItem.SourceEntry != null && sbtelhs.Contains(storeItem.SourceEntry.ObjectMajorId);
                bool isRightRecreated = storeItem.TargetEntry != null && sbterhs.Contains(storeItem.TargetEntry.ObjectMajorId);

                if (!isLeftRecreated && !isRightRecreated)
                {
                    newHashTable.Add(storeItem, storeItem);
                }
            }

            // restore
            foreach (var restoreItem in restoreList)
            {
                bool isLeftRecreated = restoreItem.SourceEntry != null && sbtelhs.Contains(restoreItem.SourceEntry.ObjectMajorId);
                bool isRightRecreated = restoreItem.TargetEntry != null && sbterhs.Contains(restoreItem.TargetEntry.ObjectMajorId);

                if (!isLeftRecreated && !isRightRecreated)
                {
                    newHashTable.Add(restoreItem, restoreItem);
                }
            }

            return newHashTable;
        }

        /// <summary>
        /// Resolves each remaining Alter by the source entry's SupportsAlter value. NotSupported
        /// always becomes a drop and a create. Supported stays an alter when
        /// DependenciesDoNotPreventAlter allows it. Extended asks the entry's CanAlter, which also
        /// supplies the generation type to use. Items that are not alters are copied once, and
        /// items of type None are left out.
        /// </summary>
        private static Dictionary<ActionListItem, ActionListItem> ReplaceAlters(SynchronizationDirection direction, Dictionary<ActionListItem, ActionListItem> hashTable, DatabaseServerVersion targetServerVersion)
        {
            Dictionary<ActionListItem, ActionListItem> alterDifferenceDictionary = new Dictionary<ActionListItem, ActionListItem>();

            foreach (ActionListItem key in hashTable.Keys)
            {
                if (key.GenerationType == ScriptGenerationType.Alter)
                {
                    switch (key.SourceEntry.SupportsAlter)
                    {
                        case AlterGenerationSupport.NotSupported:
                            AddDropAndCreateToItemTable(targetServerVersion, alterDifferenceDictionary, key);
                            break;
                        case AlterGenerationSupport.Supported:
                            if (!alterDifferenceDictionary.ContainsKey(key))
                            {
                                if (DependenciesDoNotPreventAlter(key))
                                {
                                    alterDifferenceDictionary.Add(key, key);
                                }
                                else
                                {
                                    AddDropAndCreateToItemTable(targetServerVersion, alterDifferenceDictionary, key);
                                }
                            }
                            break;
                        case AlterGenerationSupport.Extended:
                            ScriptGenerationType sgt;
                            // CanAlter inspects the difference fields for this direction and
                            // returns the type to use through sgt. When it returns false, the item
                            // is split into a drop and a create regardless of its dependencies.
                            if (key.SourceEntry.CanAlter(key.DifferenceFields, direction, out sgt))
                            {
                                if (DependenciesDoNotPreventAlter(key))
                                {
                                    // The item's own GenerationType is overwritten before it is
                                    // stored, so the same instance leaves this stage with the type
                                    // CanAlter chose.
                                    key.GenerationType = sgt;
                                    alterDifferenceDictionary.Add(key, key);
                                }
                                else
                                {
                                    AddDropAndCreateToItemTable(targetServerVersion, alterDifferenceDictionary, key);
                                }
                            }
                            else
                            {
                                AddDropAndCreateToItemTable(targetServerVersion, alterDifferenceDictionary, key);
                            }
                            break;
                    }
                }
                else if (key.GenerationType != ScriptGenerationType.None)
                {
                    if (!alterDifferenceDictionary.ContainsKey(key))
                    {
                        alterDifferenceDictionary.Add(key, key);
                    }
                }
            }
            return alterDifferenceDictionary;
        }

        /// <summary>
        /// Splits an item into a Drop of its target entry and a Create of its source entry. Both
        /// keep the item's ParentItem and record Alter as their OriginalScriptGenerationType.
        /// Extended-property, permission and authorization items are added only when the create is
        /// new to the table, so a second split of an equal item adds nothing more.
        /// </summary>
        private static void AddDropAndCreateToItemTable(DatabaseServerVersion targetServerVersion, Dictionary<ActionListItem, ActionListItem> itemTable, ActionListItem ali)
        {
            var aliDrop = new ActionListItem(ScriptGenerationType.Drop, null, ali.TargetEntry, null, ali.ParentItem)
            {
                OriginalScriptGenerationType = ScriptGenerationType.Alter
            };
            if (!itemTable.ContainsKey(aliDrop))
            {
                itemTable.Add(aliDrop, aliDrop);
            }
            var aliCreate = new ActionListItem(ScriptGenerationType.Create, ali.SourceEntry, null, null, ali.ParentItem)
            {
                OriginalScriptGenerationType = ScriptGenerationType.Alter
            };
            if (!itemTable.ContainsKey(aliCreate))
            {
                itemTable.Add(aliCreate, aliCreate);
                DependencyScanner.AddExtendedPropertyAndPermissionCreates(ali.SourceEntry, itemTable, aliCreate);

                // Ownership is scripted only when the source has a nonzero principal id, its type
                // allows a change of authorization and the target is SQL Server 2005 or later.
                // These are the same checks BuildInitialActionList applies.
                if (ali.SourceEntry.ObjectPrincipalId != 0 && GenerationHelper.ObjectTypeCanAlterAuthorisation(ali.SourceEntry) && VersionHelper.IsEqualToOrHigherThan(targetServerVersion, DatabaseServerVersion.SqlServer2005))
                {
                    var aliAlterAuth = new ActionListItem(ScriptGenerationType.AlterAuthorization, ali.SourceEntry, null, null, ali.ParentItem);
                    if (!itemTable.ContainsKey(aliAlterAuth))
                    {
                        itemTable.Add(aliAlterAuth, aliAlterAuth);
                    }
                }
            }
        }

        /// <summary>
        /// Returns true when every object the source entry references at any level, apart from
        /// itself, has a matched equivalent or is not comparable, and no comparable object
        /// referenced by the target entry lacks one. For example, a source that references a
        /// comparable view with no matched equivalent gives false, and the caller falls back to
        /// drop and create.
        /// </summary>
        private static bool DependenciesDoNotPreventAlter(ActionListItem ali)
        {
            bool returnValue = ali.SourceEntry.ReferencedObjectsAtAllLevels
                                .Where(se => se.Key != ali.SourceEntry.Key)
                                .All(se => se.EquivalentObject != null && se.EquivalentObjectIsMatched || !se.IsComparable);

            if (returnValue)
            {
                if (ali.TargetEntry.ReferencedObjectsAtAllLevels
                    .Where(se => se.Key != ali.TargetEntry.Key)
                    .Any(se => (se.EquivalentObject == null || !se.EquivalentObjectIsMatched) && se.IsComparable))
                {
                    returnValue = false;
                }
            }
            return returnValue;
        }

        /// <summary>
        /// When includeDependencies is set, pulls unselected differences into the table whenever a
        /// selected item needs them. It then lets the dependency scanner add further objects until
        /// the scanner returns false. Dropped items look at the objects that reference them, and
        /// other items look at the objects they reference.
        /// </summary>
        private static void CheckAndIncludeDependencies(DatabaseServerVersion targetServerVersion, bool includeDependencies, Dictionary<ActionListItem, ActionListItem> hashTable, IDictionary<string, ActionListItem> nonSelectedItems, GenerationOptions generationOptions, ComparisonOptions comparisonOptions)
        {
            if (includeDependencies)
            {
                List<ActionListItem> additionalItems = new List<ActionListItem>();
                bool completed;
                foreach (ActionListItem item in hashTable.Keys)
                {
                    // A dropped table takes its primary key, check, default and unique constraints
                    // with it, so those unselected differences are not added as separate items.
                    bool specialCaseForDropTable = item.Entry is SysTable && (item.GenerationType == ScriptGenerationType.Drop || item.GenerationType == ScriptGenerationType.DropPostCreate);

                    foreach (SysEntry refItem in (item.GenerationType == ScriptGenerationType.Drop ||
                                                  item.GenerationType == ScriptGenerationType.DropPostCreate)
                                                     ? item.Entry.ReferencingObjectsAtAllLevels
                                                     : item.Entry.ReferencedObjectsAtAllLevels)
                    {
                        ActionListItem tempItem;
                        // Only referenced objects that have an unselected difference are added;
                        // every other referenced object is skipped.
                        if (!nonSelectedItems.TryGetValue(refItem.Key, out tempItem))
                            continue;

                        if (specialCaseForDropTable)
                        {
                            switch (tempItem.Entry.ObjectSubClass)
                            {
                                case DatabaseObjectSubClass.PrimaryKeyConstraint: //constraints are dropped automatically
                                case DatabaseObjectSubClass.CheckConstraint:
                                case DatabaseObjectSubClass.DefaultConstraint:
                                case DatabaseObjectSubClass.UniqueConstraint:
                                    continue;
                            }
                        }
                        // The unselected item is copied with the selected item as its ParentItem,
                        // linking the dependency to the item that required it.
                        additionalItems.Add(new ActionListItem(tempItem.GenerationType, tempItem.SourceEntry, tempItem.TargetEntry, tempItem.DifferenceFields, item));
                    }
                }

                // clean up all the added items
                foreach (ActionListItem ali in additionalItems.Where(ali => !hashTable.ContainsKey(ali)))
                {
                    hashTable.Add(ali, null);
                }

                completed = false;
                // AddSchemaDependencyAdditionalObjects is called again and again until it returns
                // false.
                while (!completed)
                {
                    if (!DependencyScanner.AddSchemaDependencyAdditionalObjects(hashTable, targetServerVersion, generationOptions, comparisonOptions))
                    {
                        completed = true;
                    }
                }
            }
        }

        /// <summary>
        /// Turns each difference into action items for the given direction, taking the source
        /// object from the left for LeftToRight and from the right for RightToLeft. Selected
        /// differences mark both of their objects IsSelected and produce items in hashTable.
        /// Unselected ones produce at most one Create, Drop or Alter per entry key in
        /// nonSelectedItems, kept for dependency inclusion.
        /// </summary>
        internal static void BuildInitialActionList(IEnumerable<SchemaDifference> differences,
                                                    SynchronizationDirection direction,
                                                    DatabaseServerVersion targetServerVersion,
                                                    out Dictionary<ActionListItem, ActionListItem> hashTable,
                                                    out Dictionary<string, ActionListItem> nonSelectedItems)
        {
            hashTable = new Dictionary<ActionListItem, ActionListItem>();
            nonSelectedItems = new Dictionary<string, ActionListItem>();

            switch (direction)
            {
                case SynchronizationDirection.LeftToRight:
                    foreach (SchemaDifference difference in differences)
                    {
                        // Differences of type None are skipped here for LeftToRight. In the
                        // RightToLeft branch, selected None differences still mark the source
                        // object creatable.
                        if (difference.IsSelected && difference.DifferenceType != SchemaDifferenceType.None)
                        {
                            // special case - schema if dealing with SQL 2000
                            if (difference.ObjectSubClass == DatabaseObjectSubClass.Schema && VersionHelper.IsLowerThan(targetServerVersion, DatabaseServerVersion.SqlServer2005))
                            {
                                continue;
                            }

                            // set left of right objects as selected
                            if (difference.LeftObject != null)
                            {
                                // Both sides are flagged even when only one of them becomes an
                                // item's entry.
                                difference.LeftObject.IsSelected = true;
                            }
                            if (difference.RightObject != null)
                            {
                                difference.RightObject.IsSelected = true;
                            }

                            switch (difference.DifferenceType)
                            {
                                case SchemaDifferenceType.ExistsOnlyInLeft:
                                    // A left-only object is created. An AlterAuthorization item is
                                    // added as well when it has a nonzero principal id, its type
                                    // allows the change and the target is SQL Server 2005 or
                                    // later.
                                    var tempCreate = new ActionListItem(ScriptGenerationType.Create, difference.LeftObject, null, null, null);
                                    if (!hashTable.ContainsKey(tempCreate))
                                    {
                                        hashTable.Add(tempCreate, tempCreate);
                                    }

                                    if (difference.LeftObject != null && difference.LeftObject.ObjectPrincipalId != 0 && GenerationHelper.ObjectTypeCanAlterAuthorisation(difference.LeftObject) && VersionHelper.IsEqualToOrHigherThan(targetServerVersion, DatabaseServerVersion.SqlServer2005))
                                    {
                                        var tempAlterAuth = new ActionListItem(ScriptGenerationType.AlterAuthorization, difference.LeftObject, null, null, null);
                                        if (!hashTable.ContainsKey(tempAlterAuth))
                                        {
                                            hashTable.Add(tempAlterAuth, tempAlterAuth);
                                        }
                                    }
                                    if (difference.LeftObject != null)
                                    {
                                        // IsCreatable is set on the source object for both creates
                                        // and alters.
                                        difference.LeftObject.IsCreatable = true;
                                    }
                                    break;

                                case SchemaDifferenceType.ExistsOnlyInRight:
                                    var tempDrop = new ActionListItem(ScriptGenerationType.Drop, null, difference.RightObject, null, null);
                                    if (!hashTable.ContainsKey(tempDrop))
                                    {
                                        hashTable.Add(tempDrop, tempDrop);
                                    }
                                    break;

                                case SchemaDifferenceType.Differs:
                                    // Becomes an Alter with the left object as source and the
                                    // right as target. It keeps the difference fields that
                                    // ReplaceAlters and CanAlter later inspect.
                                    var tempAlter = new ActionListItem(ScriptGenerationType.Alter, difference.LeftObject, difference.RightObject, difference.DifferenceFields, null);
                                    if (!hashTable.ContainsKey(tempAlter))
                                    {
                                        hashTable.Add(tempAlter, tempAlter);
                                    }


                                    if (difference.LeftObject != null && difference.LeftObject.ObjectPrincipalId != 0 && GenerationHelper.ObjectTypeCanAlterAuthorisation(difference.LeftObject) && VersionHelper.IsEqualToOrHigherThan(targetServerVersion, DatabaseServerVersion.SqlServer2005))
                                    {
                                        var tempAlterAuth = new ActionListItem(ScriptGenerationType.AlterAuthorization, difference.LeftObject, null, null, null);
                                        if (!hashTable.ContainsKey(tempAlterAuth))
                                        {
                                            hashTable.Add(tempAlterAuth, tempAlterAuth);
                                        }
                                    }
                                    if (difference.LeftObject != null)
                                    {
                                        difference.LeftObject.IsCreatable = true;
                                    }
                                    break;

                                case SchemaDifferenceType.SchemaDiffers:
                                    // create transfer schema item
                                    var tempTransferSchema = new ActionListItem(ScriptGenerationType.TransferSchema, difference.LeftObject, difference.RightObject, null, null);
                                    // A duplicate transfer, owner or rename item uses continue,
                                    // which moves on to the next difference rather than leaving
                                    // the switch.
                                    if (hashTable.ContainsKey(tempTransferSchema))
                                        continue;
                                    hashTable.Add(tempTransferSchema, tempTransferSchema);                                    
                                    break;

                                case SchemaDifferenceType.OwnerDiffers:
                                    // An owner difference produces nothing when the object type
                                    // cannot change authorization or the target is below SQL
                                    // Server 2005.
                                    if (!GenerationHelper.ObjectTypeCanAlterAuthorisation(difference.LeftObject)
                                        || !VersionHelper.IsEqualToOrHigherThan(targetServerVersion, DatabaseServerVersion.SqlServer2005))
                                    {
                                        continue;
                                    }

                                    // create alter authorization item
                                    var tempAlterAuthorization = new ActionListItem(ScriptGenerationType.AlterAuthorization, difference.LeftObject, difference.RightObject, null, null);
                                    if (hashTable.ContainsKey(tempAlterAuthorization))
                                        continue;
                                    hashTable.Add(tempAlterAuthorization, tempAlterAuthorization);

                                    break;

                                case SchemaDifferenceType.NameDiffers:
                                    // create rename item
                                    var tempRename = new ActionListItem(ScriptGenerationType.Rename, difference.LeftObject, difference.RightObject, null, null);
                                    if (hashTable.ContainsKey(tempRename))
                                        continue;
                                    hashTable.Add(tempRename, tempRename);

                                    break;

                                case SchemaDifferenceType.None:
                                    if (difference.LeftObject != null)
                                    {
                                        difference.LeftObject.IsCreatable = true;
                                    }
                                    break;
                            }
                        }
                        else
                        {
                            // add to non-selected items
                            switch (difference.DifferenceType)
                            {
                                case SchemaDifferenceType.ExistsOnlyInLeft:
                                    if (difference.LeftObject != null)
                                    {
                                        // The first unselected difference for each entry key wins;
                                        // later ones with the same key are ignored.
                                        string entryName = difference.LeftObject.Key;
                                        if (!nonSelectedItems.ContainsKey(entryName))
                                        {
                                            nonSelectedItems.Add(entryName, new ActionListItem(ScriptGenerationType.Create, difference.LeftObject, null, null, null));
                                        }
                                    }
                                    break;

                                case SchemaDifferenceType.ExistsOnlyInRight:
                                    if (difference.RightObject != null)
                                    {
                                        string entryName = difference.RightObject.Key;
                                        if (!nonSelectedItems.ContainsKey(entryName))
                                        {
                                            nonSelectedItems.Add(entryName, new ActionListItem(ScriptGenerationType.Drop, null, difference.RightObject, null, null));
                                        }
                                    }
                                    break;

                                case SchemaDifferenceType.Differs:
                                    if (difference.LeftObject != null)
                                    {
                                        string entryName = difference.LeftObject.Key;
                                        if (!nonSelectedItems.ContainsKey(entryName))
                                        {
                                            nonSelectedItems.Add(entryName, new ActionListItem(ScriptGenerationType.Alter, difference.LeftObject, difference.RightObject, difference.DifferenceFields, null));
                                        }
                                    }
                                    break;
                            }
                        }
                    }
                    break;

                case SynchronizationDirection.RightToLeft:
                    // The pre-2005 schema filter is applied up front here, and the DifferenceType
                    // None filter used by the other branch is absent.
                    foreach (SchemaDifference difference in differences.Where(sd => sd.ObjectSubClass != DatabaseObjectSubClass.Schema || !VersionHelper.IsLowerThan(targetServerVersion, DatabaseServerVersion.SqlServer2005)))
                    {
                        if (difference.IsSelected)
                        {
                            // set left of right objects as selected
                            if (difference.LeftObject != null)
                            {
                                difference.LeftObject.IsSelected = true;
                            }
                            if (difference.RightObject != null)
                            {
                                difference.RightObject.IsSelected = true;
                            }

                            switch (difference.DifferenceType)
                            {
                                case SchemaDifferenceType.ExistsOnlyInLeft:
                                    // The roles are swapped for this direction: a left-only object
                                    // is dropped, a right-only object is created, and alters use
                                    // the right object as source.
                                    var newActionListItem = new ActionListItem(ScriptGenerationType.Drop, null, difference.LeftObject, null, null);
                                    if (!hashTable.ContainsKey(newActionListItem))
                                    {
                                        hashTable.Add(newActionListItem, newActionListItem);
                                    }
                                    break;

                                case SchemaDifferenceType.ExistsOnlyInRight:
                                    var newActionListItem2 = new ActionListItem(ScriptGenerationType.Create, difference.RightObject, null, null, null);
                                    if (!hashTable.ContainsKey(newActionListItem2))
                                    {
                                        hashTable.Add(newActionListItem2, newActionListItem2);
                                    }

                                    if (difference.RightObject != null && difference.RightObject.ObjectPrincipalId != 0 && GenerationHelper.ObjectTypeCanAlterAuthorisation(difference.RightObject) && VersionHelper.IsEqualToOrHigherThan(targetServerVersion, DatabaseServerVersion.SqlServer2005))
                                    {
                                        var tempAlterAuth = new ActionListItem(ScriptGenerationType.AlterAuthorization, difference.RightObject, null, null, null);
                                        if (!hashTable.ContainsKey(tempAlterAuth))
                                        {
                                            hashTable.Add(tempAlterAuth, tempAlterAuth);
                                        }
                                    }
                                    if (difference.RightObject != null)
                                    {
                                        difference.RightObject.IsCreatable = true;
                                    }

                                    break;

                                case SchemaDifferenceType.Differs:
                                    var tempAlter = new ActionListItem(ScriptGenerationType.Alter, difference.RightObject, difference.LeftObject, difference.DifferenceFields, null);
                                    if (!hashTable.ContainsKey(tempAlter))
                                    {
                                        hashTable.Add(tempAlter, tempAlter);
                                    }

                                    if (difference.RightObject != null && difference.RightObject.ObjectPrincipalId != 0 && GenerationHelper.ObjectTypeCanAlterAuthorisation(difference.RightObject) && VersionHelper.IsEqualToOrHigherThan(targetServerVersion, DatabaseServerVersion.SqlServer2005))
                                    {
                                        var tempAlterAuth = new ActionListItem(ScriptGenerationType.AlterAuthorization, difference.RightObject, null, null, null);
                                        if (!hashTable.ContainsKey(tempAlterAuth))
                                        {
                                            hashTable.Add(tempAlterAuth, tempAlterAuth);
                                        }
                                    }
                                    if (difference.RightObject != null)
                                    {
                                        difference.RightObject.IsCreatable = true;
                                    }

                                    break;

                                case SchemaDifferenceType.SchemaDiffers:
                                    var tempTransferSchema = new ActionListItem(ScriptGenerationType.TransferSchema, difference.RightObject, difference.LeftObject, null, null);
                                    hashTable.Add(tempTransferSchema, tempTransferSchema);

                                    break;

                                case SchemaDifferenceType.OwnerDiffers:
                                    if (!GenerationHelper.ObjectTypeCanAlterAuthorisation(difference.LeftObject)
                                        || !VersionHelper.IsEqualToOrHigherThan(targetServerVersion, DatabaseServerVersion.SqlServer2005))
                                    {
                                        continue;
                                    }

                                    var tempAlterAuthorization = new ActionListItem(ScriptGenerationType.AlterAuthorization, difference.RightObject, difference.LeftObject, null, null);
                                    if (hashTable.ContainsKey(tempAlterAuthorization))
                                        continue;
                                    hashTable.Add(tempAlterAuthorization, tempAlterAuthorization);

                                    break;

                                case SchemaDifferenceType.NameDiffers:
                                    var tempRename = new ActionListItem(ScriptGenerationType.Rename, difference.RightObject, difference.LeftObject, null, null);
                                    if (hashTable.ContainsKey(tempRename))
                                        continue;
                                    hashTable.Add(tempRename, tempRename);

                                    break;

                                case SchemaDifferenceType.None:
                                    if (difference.RightObject != null)
                                    {
                                        difference.RightObject.IsCreatable = true;
                                    }
                                    break;
                            }
                        }
                        else
                        {
                            // add to non-selected items
                            switch (difference.DifferenceType)
                            {
                                // The unselected mappings mirror the selected ones for this
                                // direction, keyed by the entry that would be the item's source or
                                // target.
                                case SchemaDifferenceType.ExistsOnlyInLeft:
                                    if (difference.LeftObject != null)
                                    {
                                        string entryName = difference.LeftObject.Key;
                                        if (!nonSelectedItems.ContainsKey(entryName))
                                        {
                                            nonSelectedItems.Add(entryName, new ActionListItem(ScriptGenerationType.Drop, null, difference.LeftObject, null, null));
                                        }
                                    }
                                    break;

                                case SchemaDifferenceType.ExistsOnlyInRight:
                                    if (difference.RightObject != null)
                                    {
                                        string entryName = difference.RightObject.Key;
                                        if (!nonSelectedItems.ContainsKey(entryName))
                                        {
                                            nonSelectedItems.Add(entryName, new ActionListItem(ScriptGenerationType.Create, difference.RightObject, null, null, null));
                                        }
                                    }
                                    break;

                                case SchemaDifferenceType.Differs:
                                    if (difference.RightObject != null)
                                    {
                                        string entryName = difference.RightObject.Key;
                                        if (!nonSelectedItems.ContainsKey(entryName))
                                        {
                                            nonSelectedItems.Add(entryName, new ActionListItem(ScriptGenerationType.Alter, difference.RightObject, difference.LeftObject, difference.DifferenceFields, null));
                                        }
                                    }
                                    break;
                            }
                        }
                    }
                    break;
            }
        }
        #endregion
    }
}
