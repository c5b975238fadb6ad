/*
 * Compares every entry of one database object sub class between a left and a right container and
 * sorts each pair into a difference type. It walks the left entries, looks up each one's
 * equivalent in the right container, and records the pair as only in left, unchanged, renamed,
 * moved between schemas, changed owner or changed definition. It also sets
 * EquivalentObjectIsMatched on both sides of each pair. A final pass over the right entries adds
 * those with no left equivalent, so results come in left order first, followed by the right-only
 * entries.
 */
using System.Collections.Generic;
using System.Linq;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Comparison
{
    /// <summary>
    /// Class that encapsulates the comparison logic for comparing two instances of the same type of database object.
    /// </summary>
    internal static class SchemaObjectComparer<T>
        where T : SysEntry, new()
    {
        /// <summary>
        /// Gets a list of differences between all of the <see cref="SysEntry"/> objects of the specified type in the <see cref="SchemaContainer"/>.
        /// </summary>
        /// <param name="leftContainer"><see cref="SchemaContainer"/> that server as the "left" container.</param>
        /// <param name="rightContainer"><see cref="SchemaContainer"/> that server as the "right" container.</param>
        /// <param name="options">Options to take into consideration during comparison.</param>
        /// <returns>A <see cref="List{T}"/> that includes <see cref="SchemaDifference"/> objects that describe all of the differences between the two containers.</returns>
        public static List<SchemaDifference> GetDifferences(SchemaContainer leftContainer, SchemaContainer rightContainer, ComparisonOptions options)
        {
            var schemaDifferences = new List<SchemaDifference>();

            // The instance exists only to read the sub class for T, which is why T needs the new()
            // constraint; it is never added to any container.
            T tempObject = new T();

            var leftEntries = new List<SysEntry>(leftContainer.FindAllEntriesBySubClass(tempObject.ObjectSubClass));

            var rightEntries = new List<SysEntry>(rightContainer.FindAllEntriesBySubClass(tempObject.ObjectSubClass));

            foreach(SysEntry leftObject in leftEntries)
            {
                // Entries that are not comparable yield no result of any type, not even None.
                if(!leftObject.IsComparable) continue;

                // Pairing depends on the options; a null result means the object has no
                // counterpart on the right.
                SysEntry rightEquivalent = leftObject.GetObjectByEquivalent(rightContainer, options);

                if(rightEquivalent == null)
                {
                    schemaDifferences.Add(new SchemaDifference(leftObject, null,
                        SchemaDifferenceType.ExistsOnlyInLeft, null));
                }
                else
                {
                    IList<SchemaDifferenceField> differenceFields;
                    // The list being built is passed in as well; when the call returns false, the
                    // code below relies on differenceFields being non-null.
                    if(leftObject.IsEqualTo(rightEquivalent, options, schemaDifferences, out differenceFields))
                    {
                        // Objects that compare equal can still be reported as renamed when they
                        // are objects, columns or indexes. The comparison is ordinal, so "Orders"
                        // paired with "orders" gives NameDiffers.
                        if((leftObject.ObjectClass == DatabaseObjectClass.ObjectOrColumn || leftObject.ObjectSubClass == DatabaseObjectSubClass.Index) &&
                            !string.Equals(leftObject.ObjectName, rightEquivalent.ObjectName, System.StringComparison.Ordinal))
                        {
                            // An equal result may leave differenceFields null, so a list is
                            // created before the Name field is added.
                            if(differenceFields == null)
                                differenceFields = new List<SchemaDifferenceField>();
                            differenceFields.Add(new SchemaDifferenceField("Name", "name", leftObject.ObjectName,
                                                           rightEquivalent.ObjectName,
                                                           FieldDifferenceType.MainEntry));

                            schemaDifferences.Add(new SchemaDifference(leftObject, rightEquivalent,
                                SchemaDifferenceType.NameDiffers, differenceFields));

                            // Any reported difference clears the matched flag on both sides; only
                            // the None outcome sets it.
                            leftObject.EquivalentObjectIsMatched = false;
                            rightEquivalent.EquivalentObjectIsMatched = false;
                        }
                        else
                        {
                            schemaDifferences.Add(new SchemaDifference(leftObject, rightEquivalent,
                                SchemaDifferenceType.None, null));

                            leftObject.EquivalentObjectIsMatched = true;
                            rightEquivalent.EquivalentObjectIsMatched = true;
                        }
                    }
                    else
                    {
                        // The loop runs backwards so that RemoveAt does not shift fields it has
                        // not yet visited. Each SchemaID or PrincipalID field becomes its own
                        // SchemaDifference, so [Name, SchemaID, PrincipalID] adds OwnerDiffers and
                        // then SchemaDiffers and leaves [Name].
                        for(int i = differenceFields.Count - 1; i >= 0; --i)
                        {
                            switch(differenceFields[i].FieldName)
                            {
                                case("SchemaID"):
                                    schemaDifferences.Add(new SchemaDifference(leftObject, rightEquivalent,
                                        SchemaDifferenceType.SchemaDiffers, new[] { differenceFields[i] }));
                                    differenceFields.RemoveAt(i);
                                    // Inside the switch, continue moves on to the next field of
                                    // the for loop.
                                    continue;
                                case("PrincipalID"):
                                    schemaDifferences.Add(new SchemaDifference(leftObject, rightEquivalent,
                                        SchemaDifferenceType.OwnerDiffers, new[] { differenceFields[i] }));
                                    differenceFields.RemoveAt(i);
                                    continue;
                            }
                        }

                        // For constraints, a lone remaining Name field is classed as a rename
                        // rather than as a general difference.
                        if(differenceFields.Count == 1 && differenceFields[0].FieldName == "Name" && leftObject is SysConstraint)
                        {
                            schemaDifferences.Add(new SchemaDifference(leftObject, rightEquivalent,
                                SchemaDifferenceType.NameDiffers, new[] { differenceFields[0] }));

                            leftObject.EquivalentObjectIsMatched = false;
                            rightEquivalent.EquivalentObjectIsMatched = false;
                        }
                        else if(differenceFields.Count > 0)
                        {
                            // When both sides have non-blank definitions that match after CREATE
                            // is turned into ALTER, the object name is replaced by a placeholder
                            // and all whitespace is removed, the pair is classed as DBDiffers
                            // instead of Differs.
                            var noDbcc = false;

                            var dbLeft = leftObject as IDefinableObject;
                            var dbRight = rightEquivalent as IDefinableObject;

                            // The null-conditional access lets entries that are not
                            // IDefinableObject fall through to Differs.
                            if(!string.IsNullOrWhiteSpace(dbLeft?.Definition))
                            {
                                if(!string.IsNullOrWhiteSpace(dbRight?.Definition))
                                {
                                    var dbLeftDefinition = GenerationHelper.ChangeCreateToAlter(dbLeft.Definition);
                                    dbLeftDefinition = GenerationHelper.FixDefinableObjectName(dbLeftDefinition, "namePlaceholder");
                                    var dbRightDefinition = GenerationHelper.ChangeCreateToAlter(dbRight.Definition);
                                    dbRightDefinition = GenerationHelper.FixDefinableObjectName(dbRightDefinition, "namePlaceholder");

                                    if(string.Equals(ComparisonHelper.RemoveWhitespace(dbLeftDefinition), ComparisonHelper.RemoveWhitespace(dbRightDefinition)))
                                    {
                                        noDbcc = true;
                                    }
                                }
                            }

                            SchemaDifferenceType schemaDifferenceType = noDbcc ? SchemaDifferenceType.DBDiffers : SchemaDifferenceType.Differs;
                            schemaDifferences.Add(new SchemaDifference(leftObject, rightEquivalent,
                                schemaDifferenceType, differenceFields));

                            leftObject.EquivalentObjectIsMatched = false;
                            rightEquivalent.EquivalentObjectIsMatched = false;
                        }
                        else if(!string.Equals(leftObject.ObjectName, rightEquivalent.ObjectName, System.StringComparison.Ordinal))
                        {
                            differenceFields.Add(new SchemaDifferenceField("Name", "name", leftObject.ObjectName,
                                rightEquivalent.ObjectName,
                                FieldDifferenceType.MainEntry));

                            schemaDifferences.Add(new SchemaDifference(leftObject, rightEquivalent,
                                SchemaDifferenceType.NameDiffers, differenceFields));

                            leftObject.EquivalentObjectIsMatched = false;
                            rightEquivalent.EquivalentObjectIsMatched = false;
                        }
                        else
                        {
                            // In this branch, an object whose schema or owner fields were split
                            // off above also gets a None entry, for example SchemaDiffers plus
                            // None when only SchemaID differed and the names match.
                            schemaDifferences.Add(new SchemaDifference(leftObject, rightEquivalent,
                                SchemaDifferenceType.None, null));

                            leftObject.EquivalentObjectIsMatched = true;
                            rightEquivalent.EquivalentObjectIsMatched = true;
                        }
                    }
                }
            }

            //look for objects from the right hand container that don't have a corresponding object in the left hand container
            IEnumerable<SysEntry> inRightButNotLeft = 
                rightEntries.Where(o => o.IsComparable && o.GetObjectByEquivalent(leftContainer, options) == null);

            // Only comparable right entries that have no equivalent in the left container are
            // added here; right entries that do have one were already reported from the left side.
            schemaDifferences.AddRange(inRightButNotLeft.Select(rightHandObject =>
                                                                new SchemaDifference(null, rightHandObject,
                                                                    SchemaDifferenceType.ExistsOnlyInRight, null)));

            // The list holds every classified pair, including the None entries.
            return schemaDifferences;
        }
    }
}
