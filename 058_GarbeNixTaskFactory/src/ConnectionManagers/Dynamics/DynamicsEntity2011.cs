/*
 * Holds one CRM 2011 entity as an ordered list of named properties and turns it into an
 * organization service Entity. Each property keeps an attribute type code, an optional target
 * entity name for lookups, and a raw value. AddEntityProperty returns the position that the
 * index-based getters and setters use. The same object also goes into a name table, so setting a
 * value by index or by name reaches the same property. Values are stored unconverted and are only
 * turned into CRM types when CreateEntityWithProperties reads each property's Attribute, so a
 * value that cannot be converted fails there rather than when it is set.
 */
using System;
using System.Collections;
using GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    public class DynamicsEntity2011 : IDynamicsEntity
    {
        private string mName;
        private DynamicsConnection mConnection;
        private string mPrimaryKey;
        /// <summary>
        /// Both collections hold the same EntityProperty objects. The list keeps insertion order
        /// and supplies indexes, while the Hashtable keys by exact, case-sensitive name.
        /// </summary>
        private Hashtable mPropertiesByName = new Hashtable();
        private ArrayList mProperties = new ArrayList();

        /// <summary>
        /// The connection is kept and handed to each property, which uses it only when converting
        /// picklist, state and status values.
        /// </summary>
        public DynamicsEntity2011(string name, DynamicsConnection connection)
        {
            mConnection = connection;
            mName = name;
        }

        //--------------------------------------------------------------
        public int AddEntityProperty(string name, int attributeType, string reference)
        {
            // The property receives this entity's name, which its option set lookup needs later.
            EntityProperty property = new EntityProperty(mConnection, Name) { Name = name };
            // The int is cast to AttributeTypeCode without a range check; a code that matches no
            // case in Attribute leaves the value unconverted.
            property.SetAttributeType((AttributeTypeCode)attributeType, reference);
            // If the same name is added twice, the list holds both properties but name access
            // reaches only the later one.
            mPropertiesByName[name] = property;
            // ArrayList.Add returns the new element's zero-based position, which becomes the index
            // callers use later.
            return mProperties.Add(property);
        }

        //--------------------------------------------------------------
        public bool DoesPropertyExist(string property)
        {
            return mPropertiesByName.Contains(property);
        }

        //--------------------------------------------------------------
        public object CreateEntityWithProperties(string primaryKeyToIgnore)
        {
            Entity entity = new Entity() { LogicalName = mName };
            ArrayList attributes = new ArrayList();

            foreach (EntityProperty property in mProperties)
            {
                // A null or empty key skips nothing, and the match ignores case, so "AccountId"
                // leaves out a property named "accountid".
                if (!string.IsNullOrEmpty(primaryKeyToIgnore)
                    && property.Name.Equals(primaryKeyToIgnore, StringComparison.OrdinalIgnoreCase))
                {
                    continue;
                }

                // These two fixed names are never sent, whatever their case.
                if (!property.Name.Equals("<unreadable: first skipped attribute>", StringComparison.OrdinalIgnoreCase)
                    && !property.Name.Equals("<unreadable: second skipped attribute>", StringComparison.OrdinalIgnoreCase))
                {
                    // Reading Attribute runs the type conversion, so, for example, "abc" on an
                    // Integer property throws a FormatException here.
                    attributes.Add(property.Attribute);
                }
            }

            entity.Attributes = new AttributeCollection();
            // ArrayList.ToArray with a type unboxes each stored pair into a typed KeyValuePair
            // array for AddRange.
            entity.Attributes.AddRange((KeyValuePair<string, object>[])attributes.ToArray(typeof(KeyValuePair<string, object>)));
            return entity;
        }

        //--------------------------------------------------------------
        public IDynamicsEntity Clone()
        {
            // The clone shares the connection but gets its own list and name table. PrimaryKey is
            // not carried over, so the clone's is null until it is set.
            DynamicsEntity2011 clone = new DynamicsEntity2011(Name, mConnection);

            foreach (EntityProperty property in mProperties)
            {
                // The index returned by AddEntityProperty is used at once, so each value lands on
                // the matching property of the copy, in the same order.
                int index = clone.AddEntityProperty(property.Name, (int)property.GetAttributeType(), property.GetReference());
                clone.SetEntityPropertyValue(index, property.Value);
            }

            return clone;
        }

        //--------------------------------------------------------------
        public int GetEntityPropertiesCount()
        {
            return mProperties.Count;
        }

        //--------------------------------------------------------------
        public string[] GetPrimaryKeyProperties()
        {
            System.Collections.Generic.List<string> primaryKeys = new System.Collections.Generic.List<string>();
            return primaryKeys.ToArray();
        }

        //--------------------------------------------------------------
        public object GetEntityPropertyValue(int index)
        {
            // An index outside 0 to count-1 throws ArgumentOutOfRangeException from the ArrayList.
            return ((EntityProperty)mProperties[index]).Value;
        }

        //--------------------------------------------------------------
        public object GetEntityPropertyValue(string name)
        {
            object value = null;

            // An unknown name returns null, the same result as a known property whose value is
            // null.
            if (mPropertiesByName.Contains(name))
            {
                value = ((EntityProperty)mPropertiesByName[name]).Value;
            }

            return value;
        }

        //--------------------------------------------------------------
        public void SetEntityPropertyValue(int index, object value)
        {
            // The cast happens before the try, so a bad index throws ArgumentOutOfRangeException
            // without being wrapped.
            EntityProperty property = (EntityProperty)mProperties[index];

            try
            {
                property.Value = value;
            }
            catch (Exception ex)
            {
                // The new exception carries only the original message, not the original exception
                // as its inner exception.
                throw new Exception(string.Format("<unreadable: set property value error format>", property.Name, value, ex.Message));
            }
        }

        //--------------------------------------------------------------
        public void SetEntityPropertyValue(string name, object value)
        {
            // An unknown name is ignored without error, whereas the index-based overload throws on
            // a bad index.
            if (mPropertiesByName.Contains(name))
            {
                EntityProperty property = (EntityProperty)mPropertiesByName[name];

                try
                {
                    property.Value = value;
                }
                catch (Exception ex)
                {
                    throw new Exception(string.Format("<unreadable: set property value error format>", property.Name, value, ex.Message));
                }
            }
        }

        //--------------------------------------------------------------
        public string Name
        {
            get
            {
                return mName;
            }
        }

        //--------------------------------------------------------------
        public string PrimaryKey
        {
            get
            {
                return mPrimaryKey;
            }

            set
            {
                mPrimaryKey = value;
            }
        }

        //--------------------------------------------------------------
        private class EntityProperty
        {
            private DynamicsConnection mConnection;
            private string mEntityName;
            private AttributeTypeCode mAttributeType;
            /// <summary>
            /// The raw value exactly as it was set; conversion waits until Attribute is read.
            /// </summary>
            private object mValue;
            /// <summary>
            /// The logical name of the target entity, used as the EntityReference type for
            /// Customer, Lookup and Owner values.
            /// </summary>
            private string mReference = string.Empty;
            public string Name = string.Empty;

            public EntityProperty(DynamicsConnection connection, string entityName)
            {
                mConnection = connection;
                mEntityName = entityName;
            }

            // Builds the party list from the delimited value of the property
            private EntityCollection CreatePartyList()
            {
                EntityCollection parties = new EntityCollection() { EntityName = "<unreadable: party entity name>" };
                // Convert.ToString turns null into an empty string, so a null value yields an
                // empty collection rather than null.
                string text = Convert.ToString(mValue);
                string[] items = string.IsNullOrEmpty(text)
                    ? new string[0]
                    : text.Split(new string[] { "<unreadable: party separator>" }, StringSplitOptions.RemoveEmptyEntries);
                int count = items.Length;

                if (count == 0)
                {
                    parties.Entities = new Entity[0];
                    return parties;
                }

                parties.Entities = new Entity[count];

                for (int i = 0; i < count; i++)
                {
                    KeyValuePair<string, object> partyAttribute;
                    // Each item gives either one part, taken as an address, or two or more parts,
                    // taken as the entity name and id; any parts after the second are ignored.
                    string[] parts = items[i].Split(new string[] { "<unreadable: party part separator>" }, StringSplitOptions.None);
                    Entity party = new Entity() { LogicalName = parties.EntityName };

                    if (parts.Length == 1)
                    {
                        // With a single part, the item text is stored as the party's address,
                        // untrimmed.
                        partyAttribute = new KeyValuePair<string, object>("<unreadable: party address attribute>", parts[0]);
                    }
                    else
                    {
                        // The first part is trimmed and lower-cased, so " Contact " becomes
                        // "contact". The second part must parse as a Guid, or this throws
                        // FormatException.
                        EntityReference reference = new EntityReference()
                        {
                            LogicalName = parts[0].Trim().ToLower(),
                            Id = new Guid(parts[1].Trim())
                        };
                        partyAttribute = new KeyValuePair<string, object>("<unreadable: party reference attribute>", reference);
                    }

                    party.Attributes = new AttributeCollection();
                    party.Attributes.Add(partyAttribute);
                    parties.Entities[i] = party;
                }

                return parties;
            }

            public AttributeTypeCode GetAttributeType()
            {
                return mAttributeType;
            }

            public string GetReference()
            {
                return mReference;
            }

            public void SetAttributeType(AttributeTypeCode attributeType, string reference)
            {
                mAttributeType = attributeType;
                mReference = reference;
            }

            // The property as a CRM attribute with its value converted to the CRM type
            public KeyValuePair<string, object> Attribute
            {
                get
                {
                    object value = mValue;

                    // Blank text is treated as null, so an empty string on an Integer property
                    // gives a null attribute instead of a conversion error.
                    if (value != null && string.IsNullOrEmpty(Convert.ToString(value)))
                    {
                        value = null;
                    }

                    switch (mAttributeType)
                    {
                        case AttributeTypeCode.Boolean:
                            if (value != null)
                            {
                                value = Convert.ToBoolean(value);
                            }
                            break;

                        case AttributeTypeCode.Customer:
                        case AttributeTypeCode.Lookup:
                        case AttributeTypeCode.Owner:
                            if (value != null)
                            {
                                // The id text must be a Guid string. mReference supplies the
                                // target entity, and is empty unless SetAttributeType provided
                                // one.
                                value = new EntityReference()
                                {
                                    LogicalName = mReference,
                                    Id = new Guid(Convert.ToString(value))
                                };
                            }
                            break;

                        case AttributeTypeCode.DateTime:
                            if (value != null)
                            {
                                value = Convert.ToDateTime(value);
                            }
                            break;

                        case AttributeTypeCode.Integer:
                            if (value != null)
                            {
                                value = Convert.ToInt32(value);
                            }
                            break;

                        case AttributeTypeCode.Money:
                            if (value != null)
                            {
                                value = new Money() { Value = Convert.ToDecimal(value) };
                            }
                            break;

                        case AttributeTypeCode.PartyList:
                            // A party list is always built from the raw mValue and is never null;
                            // blank input gives an empty collection.
                            value = CreatePartyList();
                            break;

                        case AttributeTypeCode.Picklist:
                        case AttributeTypeCode.State:
                        case AttributeTypeCode.Status:
                            // The lookup runs even when the value is null. Its result, not the raw
                            // value, is what becomes the OptionSetValue, and a null result leaves
                            // the attribute null.
                            value = mConnection.GetOptionSetName_Crm2011(mEntityName, Name, value);
                            if (value != null)
                            {
                                value = new OptionSetValue() { Value = Convert.ToInt32(value) };
                            }
                            break;

                        case AttributeTypeCode.Uniqueidentifier:
                            // Unlike the other types, a missing value becomes Guid.Empty rather
                            // than null.
                            value = value == null ? Guid.Empty : new Guid(Convert.ToString(value));
                            break;

                        case AttributeTypeCode.BigInt:
                            if (value != null)
                            {
                                value = Convert.ToInt64(value);
                            }
                            break;
                    }

                    // Any type code without a case above passes its value through unchanged, apart
                    // from blank text having become null.
                    return new KeyValuePair<string, object>(Name, value);
                }
            }

            public object Value
            {
                get
                {
                    return mValue;
                }

                set
                {
                    mValue = value;
                }
            }
        }
    }
}
