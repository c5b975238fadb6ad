/*
 * Expands a schema synchronization action list with the extra actions that dependent objects need
 * when an object is altered, dropped or created. AddSchemaDependencyAdditionalObjects walks the
 * action items not yet scanned and picks one dependency rule per item by its operation and entry
 * type. It collects the new ActionListItems in a side list and merges them into the shared
 * dictionary only after the walk, so the dictionary is never changed while its keys are being
 * enumerated. AddAdditionalDropAndCreate decides for a single dependent whether it becomes a table
 * alter or a drop followed by a create, and the column helpers apply the same selection to objects
 * that depend on one column. Create items merged in a pass then receive creates for their extended
 * properties, permissions and view triggers.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.Generation
{
	/// <summary>
	/// DependencyScanner defines helper methods to determine dependency additional operations
	/// during script generation
	/// </summary>
	internal static class DependencyScanner
	{
		/// <summary>
		/// Returns the actions for objects that depend on a column without touching any action
		/// list. These are check constraints tied to the column or to ParentColumnID 0, other child
		/// objects that reference the column (except heap, primary-key and unique-constraint
		/// indexes), and executable objects that reference it. Drop and DropPostCreate both yield
		/// plain Drop items with the dependent as target; any other action type yields Create items
		/// with it as source. Items are parented to parentItem itself, not to its RootItem.
		/// </summary>
		internal static List<ActionListItem> GetColumnDependentActions(SysColumn column, DatabaseServerVersion targetServerVersion, ScriptGenerationType actionType, ActionListItem parentItem)
		{
			var additionalItems = new List<ActionListItem>();

			foreach (var se in column.Container.GetChildObjects(column.ObjectMajorId, true, true))
			{
				if (se is SysCheckConstraint)
				{
					var csc = se as SysCheckConstraint;
					// Constraints with ParentColumnID 0 are included for every column, alongside
					// those whose ID equals this column's; e.g. for ColumnID 3, IDs 0 and 3 match
					// and 2 does not.
					if (csc.ParentColumnID == 0 || csc.ParentColumnID == column.ColumnID)
					{
						if (actionType == ScriptGenerationType.Drop || actionType == ScriptGenerationType.DropPostCreate)
						{
							additionalItems.Add(new ActionListItem(ScriptGenerationType.Drop, null, se, null, parentItem));
						}
						else
						{
							additionalItems.Add(new ActionListItem(ScriptGenerationType.Create, se, null, null, parentItem));
						}

					}
				}
				else if (se.References(column))
				{
					bool addCreate = true;
					if (se is SysIndexObject)
					{
						var seido = se as SysIndexObject;
						// Heap, primary-key and unique-constraint indexes get no action here;
						// every other referencing child object does.
						if (seido.IsHeap || seido.IsPrimaryKeyIndex || seido.IsUniqueConstraintIndex)
						{
							addCreate = false;
						}
					}
					if (addCreate)
					{
						if (actionType == ScriptGenerationType.Drop || actionType == ScriptGenerationType.DropPostCreate)
						{
							additionalItems.Add(new ActionListItem(ScriptGenerationType.Drop, null, se, null, parentItem));
						}
						else
						{
							additionalItems.Add(new ActionListItem(ScriptGenerationType.Create, se, null, null, parentItem));
						}
					}
				}
			}

			foreach (var se in column.ColumnReferencingExecutableObjects)
			{
				if (actionType == ScriptGenerationType.Drop || actionType == ScriptGenerationType.DropPostCreate)
				{
					additionalItems.Add(new ActionListItem(ScriptGenerationType.Drop, null, se, null, parentItem));
				}
				else
				{
					additionalItems.Add(new ActionListItem(ScriptGenerationType.Create, se, null, null, parentItem));
				}
			}


			return additionalItems;
		}

		/// <summary>
		/// Uses the same selection as GetColumnDependentActions, but sends each dependent through
		/// AddAdditionalDropAndCreate into the caller's list. Each dependent therefore gets a drop
		/// plus a possible create, or an alter if it is a table with an equivalent, all parented to
		/// parentItem.RootItem. The caller in this class passes an item's RootItem as parentItem.
		/// </summary>
		internal static void AddColumnDependentActions(SysColumn column, DatabaseServerVersion targetServerVersion, List<ActionListItem> additionalItems, ActionListItem parentItem)
		{
			foreach (var se in column.Container.GetChildObjects(column.ObjectMajorId, true, true))
			{
				if (se is SysCheckConstraint)
				{
					var csc = se as SysCheckConstraint;
					if (csc.ParentColumnID == 0 || csc.ParentColumnID == column.ColumnID)
					{
						AddAdditionalDropAndCreate(additionalItems, parentItem, se);
					}
				}
				else if (se.References(column))
				{
					bool addCreate = true;
					if (se is SysIndexObject)
					{
						var seido = se as SysIndexObject;
						if (seido.IsHeap || seido.IsPrimaryKeyIndex || seido.IsUniqueConstraintIndex)
						{
							addCreate = false;
						}
					}
					if (addCreate)
					{
						AddAdditionalDropAndCreate(additionalItems, parentItem, se);
					}
				}
			}

			foreach (var se in column.ColumnReferencingExecutableObjects)
			{
				AddAdditionalDropAndCreate(additionalItems, parentItem, se);
			}
		}

		/// <summary>
		/// Runs one dependency pass over the action list and returns true when the merge step added
		/// or replaced at least one item. Each key whose DependencyScanned is false is marked
		/// scanned and matched against an else-if chain. Only the first matching branch runs, so an
		/// entry that fits several type tests gets only that branch's dependents. The
		/// extended-property, permission and trigger creates added at the end do not affect the
		/// return value.
		/// </summary>
		internal static bool AddSchemaDependencyAdditionalObjects(Dictionary<ActionListItem, ActionListItem> actionList, DatabaseServerVersion serverVersion, GenerationOptions generationOptions, ComparisonOptions comparisonOptions)
		{
			var additionalItems = new List<ActionListItem>();

			foreach (var actionItem in actionList.Keys.Where(actionItem => !actionItem.DependencyScanned))
			{
				actionItem.DependencyScanned = true;
				var updatedOperationType = actionItem.OriginalScriptGenerationType;


				//These two operations do not change the object (dependents already dropped in these cases), 
				//so they should not run these checks, so we temporarily change their operation type
				if (actionItem.OriginalScriptGenerationType == ScriptGenerationType.Alter)
				{
					if (actionItem.GenerationType == ScriptGenerationType.Drop || actionItem.GenerationType == ScriptGenerationType.DropPostCreate)
					{
						updatedOperationType = actionItem.GenerationType;
					}
				}

				var targetEntry = actionItem.TargetEntry;
				var sourceEntry = actionItem.SourceEntry;

				// For an altered XML schema collection, each executable XML collection dependency
				// whose ReferencedID equals the collection's ObjectMajorId names a referencing
				// object. That object is looked up by ReferencingID and dropped and recreated; IDs
				// that resolve to null are skipped.
				if (updatedOperationType == ScriptGenerationType.Alter && targetEntry is SysXmlSchemaCollection)
				{
					var targetObjectMajorID = targetEntry.ObjectMajorId;

					foreach (var xxref in targetEntry.Container.ExecutableXmlCollectionDependencies)
					{
						if (xxref.ReferencedID == targetObjectMajorID)
						{
							var exec = targetEntry.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, xxref.ReferencingID);
							if (exec != null)
							{
								AddAdditionalDropAndCreate(additionalItems, actionItem, exec);
							}
						}
					}
				}
				else if (updatedOperationType == ScriptGenerationType.Alter && targetEntry is SysPartitionFunction)
				{
					var parentItem = actionItem;
					// Each partition scheme built on the altered function that has an equivalent
					// object gets an Alter, with the equivalent as source and the scheme as
					// target, parented to the root item.
					additionalItems.AddRange(targetEntry.Container.PartitionSchemes.Where(sps => sps.FunctionID == targetEntry.ObjectMajorId && sps.EquivalentObject != null)
					                         	.Select(sps =>
					                         	        new ActionListItem(ScriptGenerationType.Alter, sps.EquivalentObject, sps, null, parentItem.RootItem)));
				}

				else if (updatedOperationType == ScriptGenerationType.Alter && targetEntry is SysPartitionScheme)
				{
					// For indexes that reference an altered partition scheme, a data-storage index
					// causes an Alter of its parent object, but only when that parent and its
					// equivalent exist. Any other index is dropped and recreated.
					foreach (var reftabindex in targetEntry.Container.FindAllReferencingEntriesBySubClass(targetEntry, DatabaseObjectSubClass.Index))
					{
						if (reftabindex is SysIndexObject)
						{
							if ((reftabindex as SysIndexObject).IsDataStorageIndex)
							{
								if (reftabindex.ParentObject != null && reftabindex.ParentObject.EquivalentObject != null)
								{
									additionalItems.Add(new ActionListItem(ScriptGenerationType.Alter, reftabindex.ParentObject.EquivalentObject, reftabindex.ParentObject, null, actionItem.RootItem));
								}
							}
							else
							{
								AddAdditionalDropAndCreate(additionalItems, actionItem, reftabindex);
							}
						}
					}
				}
				else if (updatedOperationType == ScriptGenerationType.Alter && targetEntry is SysAssembly && generationOptions.UseStoreAndRestoreForClrTypeAlterations)
				{
					var assembly = targetEntry as SysAssembly;

					if (assembly.EquivalentObject != null)
					{
						// addTables is used as a set keyed by the equivalent table's Key, so a
						// table with several columns of the assembly's types receives the store,
						// restore and alter trio only once.
						var addTables = new Dictionary<string, object>();

						foreach (var type in assembly.Types)
						{
							// Only columns whose equivalent is a SysColumn, and whose own parent
							// and equivalent's parent are both SysTable, are handled; all others
							// are skipped.
							foreach (var col in targetEntry.Container.GetColumnsForTypeId(type.UserTypeID))
							{
								if (col.EquivalentObject is SysColumn)
								{
									var eqCol = col.EquivalentObject as SysColumn;
									if (col.ParentObject is SysTable && eqCol.ParentObject is SysTable)
									{
										var eqTbl = eqCol.ParentObject as SysTable;
										var tbl = col.ParentObject as SysTable;

										if (!addTables.ContainsKey(eqTbl.Key))
										{
											// Each affected table gets three items,
											// TableStoreForClrTypeAlter,
											// TableRestoreForClrTypeAlter and Alter, all with the
											// equivalent table as source and the table as target.
											additionalItems.Add(new ActionListItem(ScriptGenerationType.TableStoreForClrTypeAlter, eqTbl, tbl, null, actionItem.RootItem));
											additionalItems.Add(new ActionListItem(ScriptGenerationType.TableRestoreForClrTypeAlter, eqTbl, tbl, null, actionItem.RootItem));
											additionalItems.Add(new ActionListItem(ScriptGenerationType.Alter, eqTbl, tbl, null, actionItem.RootItem));

											addTables.Add(eqTbl.Key, null);
										}
									}
								}
							}
						}
					}
				}
				else if ((updatedOperationType == ScriptGenerationType.Create || updatedOperationType == ScriptGenerationType.CreatePostRestore) && sourceEntry is SysView && actionItem.ParentItem != null)
				{
					// A view created under a parent item brings along Create items for its
					// triggers that have a matched equivalent, carrying the parent's
					// IsRecreateItem flag. The test uses updatedOperationType, so an altered view
					// does not reach this branch.
					var view = (SysView)sourceEntry;
					var parentItem = actionItem;
					additionalItems.AddRange(view.Triggers.Where(se => se.EquivalentObject != null && se.EquivalentObjectIsMatched).Select(
						se => new ActionListItem(ScriptGenerationType.Create, se, null, null, parentItem, parentItem.IsRecreateItem)));
				}
				else if (updatedOperationType == ScriptGenerationType.Alter && targetEntry is SysAssemblyType && generationOptions.UseStoreAndRestoreForClrTypeAlterations)
				{
					// Applies the same store, restore and alter expansion as the assembly branch,
					// limited to columns of this one user type.
					var addTables = new Dictionary<string, object>();
					var assemblyType = targetEntry as SysAssemblyType;

					foreach (var col in targetEntry.Container.GetColumnsForTypeId(assemblyType.UserTypeID))
					{
						if (col.EquivalentObject is SysColumn)
						{
							var eqCol = col.EquivalentObject as SysColumn;
							if (col.ParentObject is SysTable && eqCol.ParentObject is SysTable)
							{
								var eqTbl = eqCol.ParentObject as SysTable;
								var tbl = col.ParentObject as SysTable;

								if (!addTables.ContainsKey(eqTbl.Key))
								{
									additionalItems.Add(new ActionListItem(ScriptGenerationType.TableStoreForClrTypeAlter, eqTbl, tbl, null, actionItem.RootItem));
									additionalItems.Add(new ActionListItem(ScriptGenerationType.TableRestoreForClrTypeAlter, eqTbl, tbl, null, actionItem.RootItem));
									additionalItems.Add(new ActionListItem(ScriptGenerationType.Alter, eqTbl, tbl, null, actionItem.RootItem));

									addTables.Add(eqTbl.Key, null);
								}
							}
						}
					}
				}
				else if (updatedOperationType == ScriptGenerationType.Alter && targetEntry is SysTable)
				{
					// When the root item is an Alter of an assembly or assembly type, the
					// TableStore/TableRestore pair is left out below, because those branches
					// already add the CLR-specific store and restore items for the table.
					var inAssemblyOrAssemblyTypeChange = false;

					//check if the change is part of an assembly or an assemblytype change
					if (actionItem.RootItem != null && actionItem.RootItem.GenerationType == ScriptGenerationType.Alter)
					{
						if (actionItem.RootItem.Entry is SysAssembly || actionItem.RootItem.Entry is SysAssemblyType)
						{
							inAssemblyOrAssemblyTypeChange = true;
						}
					}

					var targetTable = targetEntry as SysTable;

					// All also returns true for an empty DifferenceFields, so an alter with no
					// recorded field differences takes this path too.
					if (actionItem.DifferenceFields.All(x => x.FieldName == "ColumnOrder"))
					{
						bool needRecreateOperation = false;
						var sourceCols = sourceEntry as SysTable;

						//if no source column exists without an equivalent column, then have to recreate
						if (!sourceCols.Columns.Any(x => x.EquivalentObject == null))
						{
							needRecreateOperation = true;
						}
						else
						{
							// Positions are zero-based indexes into sourceCols.Columns, and the
							// recreate path is taken when every new column (one without an
							// equivalent) lies after every existing column. E.g. [A, B, C-new]
							// gives minNewOrder 2 and maxOldOrder 1, so the recreate path is
							// taken. [A, C-new, B] gives 1 and 2 and falls through to the
							// store/restore handling below.
							var minNewOrder = sourceCols.Columns.Select((x, i) => new {Col = x, Idx = i}).Where(x => x.Col.EquivalentObject == null).Select(x => x.Idx).Min();
							var maxOldOrder = sourceCols.Columns.Select((x, i) => new {Col = x, Idx = i}).Where(x => x.Col.EquivalentObject != null).Select(x => x.Idx).Max();

							if (minNewOrder > maxOldOrder)
							{
								needRecreateOperation = true;
							}
						}

						if (needRecreateOperation)
						{
							// The table alter is cancelled by setting GenerationType to None. Its
							// work is replaced by column-level actions built from a fresh
							// comparison of source and target columns, left to right, and only the
							// keys of the resulting list are collected.
							actionItem.GenerationType = ScriptGenerationType.None;

							bool forced;
							var columnDifferences = Comparison.ComparisonHelper.GetColumnDifferences(sourceCols.Columns.ToList(), targetTable.Columns.ToList(), comparisonOptions, out forced);
							Dictionary<ActionListItem, ActionListItem> recreateActionList = null;
							Dictionary<string, ActionListItem> unmatchedActionList = null;

							ActionListCreator.BuildInitialActionList(columnDifferences, SynchronizationDirection.LeftToRight, serverVersion, out recreateActionList, out unmatchedActionList);

							additionalItems.AddRange(recreateActionList.Select(x => x.Key));
							// break leaves the whole scanning loop, not just this branch. Items
							// not yet visited keep DependencyScanned false and are only reached by
							// a later call, while the items already collected are still merged
							// below.
							break;
						}
					}



					if (!inAssemblyOrAssemblyTypeChange)
					{
						additionalItems.Add(new ActionListItem(ScriptGenerationType.TableStore, actionItem.SourceEntry, actionItem.TargetEntry, null, actionItem.RootItem));
						additionalItems.Add(new ActionListItem(ScriptGenerationType.TableRestore, actionItem.SourceEntry, actionItem.TargetEntry, null, actionItem.RootItem));
					}

					// Every child object of the table except heap, primary-key and
					// unique-constraint indexes is dropped and recreated around the table alter,
					// and so are its triggers and the executable objects that reference it.
					foreach (var se in targetTable.Container.GetChildObjects(targetTable.ObjectId, true, true))
					{
						bool addCreate = true;
						if (se is SysIndexObject)
						{
							var seido = se as SysIndexObject;
							if (seido.IsHeap || seido.IsPrimaryKeyIndex || seido.IsUniqueConstraintIndex)
							{
								addCreate = false;
							}
						}
						if (addCreate)
						{
							AddAdditionalDropAndCreate(additionalItems, actionItem, se);
						}
					}
					foreach (var tr in targetTable.Triggers)
					{
						AddAdditionalDropAndCreate(additionalItems, actionItem, tr);
					}
					foreach (var exec in targetTable.ReferencingExecutableObjects)
					{
						AddAdditionalDropAndCreate(additionalItems, actionItem, exec);
					}
				}

				else if ((updatedOperationType == ScriptGenerationType.Drop || updatedOperationType == ScriptGenerationType.DropPostCreate) && targetEntry is SysDatabasePrincipal)
				{
					// Before a principal is dropped, each object it owns whose type passes
					// ObjectTypeCanAlterAuthorisation gets an AlterAuthorizationPreDrop item with
					// that object as target.
					var owned = targetEntry.Container.GetPrincpalOwnedObjects(targetEntry as SysDatabasePrincipal);

					var parent = actionItem;
					additionalItems.AddRange(owned.Where(GenerationHelper.ObjectTypeCanAlterAuthorisation).Select(se => new ActionListItem(ScriptGenerationType.AlterAuthorizationPreDrop, null, se, null, parent.RootItem)));
				}
				else if ((updatedOperationType == ScriptGenerationType.Alter || updatedOperationType == ScriptGenerationType.Drop || updatedOperationType == ScriptGenerationType.DropPostCreate) && targetEntry is IDefinableObject)
				{
					// Every executable object that references an altered or dropped definable
					// object is dropped and recreated.
					var referenceingExecs = targetEntry.Container.GetReferencingExecutableObjects(targetEntry);
					foreach (var exec in referenceingExecs)
					{
						AddAdditionalDropAndCreate(additionalItems, actionItem, exec);
					}
				}

				else if ((updatedOperationType == ScriptGenerationType.Alter || updatedOperationType == ScriptGenerationType.Drop || updatedOperationType == ScriptGenerationType.DropPostCreate) && targetEntry is SysAssemblyProgrammableObject)
				{
					// Applies the same handling to assembly programmable objects. Because of the
					// else-if order, an entry that is also an IDefinableObject is handled by the
					// branch above instead.
					var referenceingExecs = targetEntry.Container.GetReferencingExecutableObjects(targetEntry);
					foreach (var exec in referenceingExecs)
					{
						AddAdditionalDropAndCreate(additionalItems, actionItem, exec);
					}
				}

				else if (updatedOperationType == ScriptGenerationType.Alter && targetEntry is SysServiceQueue)
				{
					// Services that reference an altered queue are dropped and recreated.
					var referenceingServices = targetEntry.Container.FindAllReferencingEntriesBySubClass(targetEntry, DatabaseObjectSubClass.Service);
					foreach (var se in referenceingServices)
					{
						AddAdditionalDropAndCreate(additionalItems, actionItem, se);
					}
				}

				else if (updatedOperationType == ScriptGenerationType.Alter && targetEntry is SysServiceContract)
				{
					// For an altered contract, both the services and the broker priorities that
					// reference it are dropped and recreated.
					var contractDependents = targetEntry.Container.FindAllReferencingEntriesBySubClass(targetEntry, new[] {DatabaseObjectSubClass.Service, DatabaseObjectSubClass.BrokerPriority});
					foreach (var se in contractDependents)
					{
						AddAdditionalDropAndCreate(additionalItems, actionItem, se);
					}
				}

				else if (updatedOperationType == ScriptGenerationType.Alter && targetEntry is SysXmlIndex)
				{
					if (targetEntry is SysXmlIndex)
					{
						var xmlIndex = targetEntry as SysXmlIndex;
						// Only a primary XML index (SecondaryType None) has dependents here. Each
						// secondary XML index on the same object that references it is dropped and
						// recreated.
						if (xmlIndex.SecondaryType == Enumerations.SchemaElements.XmlIndexSecondaryType.None)
						{
							foreach (var xmlSibling in targetEntry.Container.GetIndexesForObject(targetEntry.ObjectMajorId))
							{
								if (xmlSibling is SysXmlIndex)
								{
									var targSibling = xmlSibling as SysXmlIndex;
									if (targSibling.SecondaryType != Enumerations.SchemaElements.XmlIndexSecondaryType.None)
									{
										if (targSibling.References(xmlIndex))
										{
											AddAdditionalDropAndCreate(additionalItems, actionItem, targSibling);
										}
									}
								}
							}
						}
					}
				}


				else if ((updatedOperationType == ScriptGenerationType.Drop || updatedOperationType == ScriptGenerationType.DropPostCreate || updatedOperationType == ScriptGenerationType.Alter) &&
				         (targetEntry is SysIndex || targetEntry is SysPrimaryKeyConstraint || targetEntry is SysUniqueConstraint))
				{
					// Foreign keys pointing into the parent object are filtered down to those that
					// reference this particular index or constraint, and each of them is dropped
					// and recreated.
					var referencingFKs = targetEntry.Container.GetInboundForeignKeys(targetEntry.ParentObjectMajorId).Where(sfkc => sfkc.References(targetEntry));
					foreach (var fk in referencingFKs)
					{
						AddAdditionalDropAndCreate(additionalItems, actionItem, fk);
					}
				}

				else if (actionItem.GenerationType == ScriptGenerationType.Alter && actionItem.SourceEntry is SysColumn && actionItem.TargetEntry is SysColumn)
				{
					AddColumnDependentActions(actionItem.TargetEntry as SysColumn, serverVersion, additionalItems, actionItem.RootItem);
				}
				else if (actionItem.GenerationType == ScriptGenerationType.Alter && sourceEntry is SysDefault && targetEntry is SysDefault)
				{
					var targetDefault = targetEntry as SysDefault;

					var parentItem = actionItem;
					// Bindings found in the target container that reference the target default are
					// dropped, and bindings found in the source container that reference the
					// source default are created. Both sets are parented to the root item.
					additionalItems.AddRange(targetDefault.Container.FindAllEntriesBySubClass(new[] {DatabaseObjectSubClass.ColumnDefaultBinding, DatabaseObjectSubClass.TypeDefaultBinding})
				                         	.Where(se => se.References(targetDefault)).Select(se => new ActionListItem(ScriptGenerationType.Drop, null, se, null, parentItem.RootItem)));

					var sourceDefault = sourceEntry as SysDefault;

					additionalItems.AddRange(sourceDefault.Container.FindAllEntriesBySubClass(new[] {DatabaseObjectSubClass.ColumnDefaultBinding, DatabaseObjectSubClass.TypeDefaultBinding})
				                         	.Where(se => se.References(sourceDefault)).Select(se => new ActionListItem(ScriptGenerationType.Create, se, null, null, parentItem.RootItem)));
				}
				else if (actionItem.GenerationType == ScriptGenerationType.Alter && sourceEntry is SysRule && targetEntry is SysRule)
				{
					var targetRule = targetEntry as SysRule;
					var parentItem = actionItem;

					// Applies the same drop-then-create handling to the column and type rule
					// bindings of an altered rule.
					additionalItems.AddRange(targetRule.Container.FindAllEntriesBySubClass(new[] {DatabaseObjectSubClass.ColumnRuleBinding, DatabaseObjectSubClass.TypeRuleBinding})
				                         	.Where(se => se.References(targetRule)).Select(se => new ActionListItem(ScriptGenerationType.Drop, null, se, null, parentItem.RootItem)));

					var sourceRule = sourceEntry as SysRule;

					additionalItems.AddRange(sourceRule.Container.FindAllEntriesBySubClass(new[] {DatabaseObjectSubClass.ColumnRuleBinding, DatabaseObjectSubClass.TypeRuleBinding})
				                         	.Where(se => se.References(sourceRule)).Select(se => new ActionListItem(ScriptGenerationType.Create, se, null, null, parentItem.RootItem)));
				}
			}

			var actionListModified = false;
			var addedActions = new List<ActionListItem>();
			foreach (var additional in additionalItems)
			{
				// Equality here is the dictionary's key comparison. A new item is stored under
				// itself as key. If an equal item is already present, it is replaced only when the
				// existing item is an Alter and the newcomer is not, so a non-Alter beats an Alter
				// and every other duplicate is ignored.
				if (!actionList.ContainsKey(additional))
				{
					actionList.Add(additional, additional);
					addedActions.Add(additional);
					actionListModified = true;
				}
				else
				{
					var existing = actionList[additional];
					//if existing item generation type is alter and the additional is recreate, then remove the existing and add the new item
					if (existing != null && existing.GenerationType == ScriptGenerationType.Alter && additional.GenerationType != ScriptGenerationType.Alter)
					{
						actionList.Remove(existing);
						actionList.Add(additional, additional);
						addedActions.Add(additional);

						actionListModified = true;
					}
				}
			}
			

			// Only items added or replaced in this pass whose type is Create or CreatePostRestore
			// get their extended properties, permissions and matched view triggers.
			foreach (var itemToMatch in addedActions.Where(ali => ali.GenerationType == ScriptGenerationType.Create || ali.GenerationType == ScriptGenerationType.CreatePostRestore))
			{
				AddExtendedPropertyAndPermissionCreates(itemToMatch.SourceEntry, actionList, itemToMatch);
			}

			return actionListModified;
		}

		/// <summary>
		/// Decides how one dependent is rebuilt, parenting every item to actionItem.RootItem. A
		/// SysTable with an equivalent becomes a single Alter with the equivalent as source.
		/// Anything else is dropped and then recreated from its equivalent if that equivalent is
		/// matched, or unmatched but selected. If the equivalent is unmatched and not selected, the
		/// entry itself is recreated. With no equivalent, the entry is recreated only when it is
		/// not selected and IsComparable; otherwise it is only dropped.
		/// </summary>
		private static void AddAdditionalDropAndCreate(ICollection<ActionListItem> additionalItems, ActionListItem actionItem, SysEntry se)
		{
			if (se is SysTable && se.EquivalentObject != null)
			{
				additionalItems.Add(new ActionListItem(ScriptGenerationType.Alter, se.EquivalentObject, se, null, actionItem.RootItem));
			}
			else
			{
				additionalItems.Add(new ActionListItem(ScriptGenerationType.Drop, null, se, null, actionItem.RootItem));
				if (se.EquivalentObject != null && !se.EquivalentObjectIsMatched && se.EquivalentObject.IsSelected)
				{
					additionalItems.Add(new ActionListItem(ScriptGenerationType.Create, se.EquivalentObject, null, null, actionItem.RootItem));
				}
				else if (se.EquivalentObject != null || !se.IsSelected)
				{
					if (se.EquivalentObject != null || se.IsComparable)
					{
						if (se.EquivalentObject != null && se.EquivalentObjectIsMatched)
						{
							additionalItems.Add(new ActionListItem(ScriptGenerationType.Create, se.EquivalentObject, null, null, actionItem.RootItem));
						}
						else
						{
							//recreate new for additonal drops
							additionalItems.Add(new ActionListItem(ScriptGenerationType.Create, se, null, null, actionItem.RootItem, true));
						}
					}
				}
			}
		}

		/// <summary>
		/// Adds Create items for the entry's extended properties and permissions, plus, for a view,
		/// its triggers with a matched equivalent (carrying parentItem.IsRecreateItem). Items are
		/// parented to parentItem.RootItem, and any already in itemTable are skipped. The Where
		/// filters run lazily while itemTable is being filled, so two equal items from the same
		/// sequence are added once instead of raising a duplicate-key error.
		/// </summary>
		internal static void AddExtendedPropertyAndPermissionCreates(SysEntry entry, Dictionary<ActionListItem, ActionListItem> itemTable, ActionListItem parentItem)
		{
			foreach (var epAli in entry.ExtendedProperties.Select(se => new ActionListItem(ScriptGenerationType.Create, se, null, null, parentItem.RootItem)).Where(ali => !itemTable.ContainsKey(ali)))
			{
				itemTable.Add(epAli, epAli);
			}

			foreach (var permAli in entry.Permissions.Select(se => new ActionListItem(ScriptGenerationType.Create, se, null, null, parentItem.RootItem)).Where(ali => !itemTable.ContainsKey(ali)))
			{
				itemTable.Add(permAli, permAli);
			}

			var view = entry as SysView;
			if (view != null)
			{
				foreach (var triggerAli in view.Triggers.Where(se => se.EquivalentObject != null && se.EquivalentObjectIsMatched)
				                                               	.Select(se => new ActionListItem(ScriptGenerationType.Create, se, null, null, parentItem.RootItem, parentItem.IsRecreateItem)).Where(ali => !itemTable.ContainsKey(ali)))
				{
					itemTable.Add(triggerAli, triggerAli);
				}
			}
		}
	}
}
