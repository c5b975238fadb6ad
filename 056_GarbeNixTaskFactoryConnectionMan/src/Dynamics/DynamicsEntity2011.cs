/*
 * Collects the attributes of one named entity as typed properties holding raw values, and turns
 * them into an organization service Entity. AddEntityProperty registers each property with its
 * type code and lookup target and returns its position. Values are then set and read either by
 * that position or by name. CreateEntityWithProperties converts each included raw value according
 * to its type code, so values stay untyped until the Entity is built. Clone rebuilds the same
 * property list, with the same values, on a new instance that shares the connection.
 */
using System;
using System.Collections;
using GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    public class DynamicsEntity2011 : IDynamicsEntity
    {
        /// <summary>
        /// One attribute slot holding its name, type code, lookup target entity and raw value. It
        /// also keeps the entity name and connection, which are needed to resolve option set
        /// values.
        /// </summary>
        private class EntityProperty
        {
            private DynamicsConnection _connection;
            private string _entity;
            private AttributeTypeCode _type;
            private object _value;
            /// <summary>
            /// Logical name of the entity a lookup points to; it becomes the EntityReference
            /// logical name when the value is converted.
            /// </summary>
            private string _reference = String.Empty;

            public string Name = String.Empty;

            //--------------------------------------------------------------------
            public EntityProperty(DynamicsConnection connection, string entity)
            {
                _connection = connection;
                _entity = entity;
            }

            //--------------------------------------------------------------------
            private EntityCollection GetPartyList()
            {
                // Builds the activity party collection from a semicolon-separated list. For
                // example, "contact:<guid>;abc" yields two activityparty entities: one whose
                // partyid references that contact, and one whose addressused is "abc". A null or
                // empty value yields an empty collection.
                EntityCollection col = new EntityCollection();
                col.EntityName = Constants.ActivityPartyName;

                string strValue = Convert.ToString(_value);
                // RemoveEmptyEntries drops blanks left by doubled or trailing separators, so
                // "a;;b;" gives two items.
                string[] items = String.IsNullOrEmpty(strValue) ? new string[] { } : strValue.Split(new string[] { ";" }, StringSplitOptions.RemoveEmptyEntries);
                int length = items.Length;

                if (length == 0)
                {
                    col.Entities = new Entity[0];
                    return col;
                }

                col.Entities = new Entity[length];

                for (int i = 0; i < length; i++)
                {
                    KeyValuePair<string, object> party;
                    // see if this is just a token or 'key:value'
                    // key is entityname (accounts, users, contacts, etc.) or
                    // addressused (which is just the token selected from address used)
                    string[] parts = items[i].Split(new string[] { ":" }, StringSplitOptions.None);

                    Entity ent = new Entity();
                    ent.LogicalName = col.EntityName;

                    // An item with no colon is a plain token and is stored as the address used.
                    if (parts.Length == 1)
                    {
                        // this is the 'addressused' portion
                        party = new KeyValuePair<string, object>(Constants.AddressUsedName, parts[0]);
                    }
                    else
                    {
                        // The text before the first colon is trimmed and lower-cased as the entity
                        // name. The second part must parse as a GUID, or new Guid throws. Any text
                        // after a second colon is ignored.
                        EntityReference entityReference = new EntityReference();
                        entityReference.LogicalName = parts[0].Trim().ToLower();
                        entityReference.Id = new Guid(parts[1].Trim());    // guid (which is account id in the case above)
                        party = new KeyValuePair<string, object>(Constants.PartyIdName, entityReference);
                    }

                    ent.Attributes = new AttributeCollection();
                    ent.Attributes.Add(party);

                    col.Entities[i] = ent;
                }

                return col;
            }

            //====================================================================
            public KeyValuePair<string,object> EntityAttribute
            {
                // Converts the raw value into the type the organization service expects for this
                // property's type code, then pairs it with the attribute name.
                get
                {
                    // get the value and make changes so it can add to the entity
                    object value = _value;
                    // Empty strings are treated as null, so a blank input clears the attribute
                    // instead of failing conversion; for example, "" for an Integer gives null
                    // rather than a FormatException.
                    if (value != null && String.IsNullOrEmpty(Convert.ToString(value)))
                        value = null;

                    switch (_type)
                    {
                        case AttributeTypeCode.Boolean:
                            if (value != null) 
                                value = Convert.ToBoolean(value);
                            break;

                        case AttributeTypeCode.Customer:
                        case AttributeTypeCode.Lookup:
                        case AttributeTypeCode.Owner:
                            if (value != null)
                            {
                                // The value must be the record id as GUID text. It becomes a
                                // reference to the target entity that SetType stored.
                                EntityReference entityRef = new EntityReference();
                                entityRef.LogicalName = _reference;
                                entityRef.Id = new Guid(Convert.ToString(value));
                                value = entityRef;
                            }
                            break;

                        case AttributeTypeCode.DateTime:
                            if (value != null)
                                value = Convert.ToDateTime(value);
                            break;

                        case AttributeTypeCode.Integer:
                            if (value != null) 
                                value = Convert.ToInt32(value);
                            break;

                        case AttributeTypeCode.Money:
                            if (value != null)
                            {
                                Money money = new Money();
                                money.Value = Convert.ToDecimal(value);
                                value = money;
                            }
                            break;

                        // Party lists are rebuilt from the raw value every time, even when it is
                        // null, which produces an empty collection.
                        case AttributeTypeCode.PartyList:
                            value = GetPartyList();
                            break;

                        case AttributeTypeCode.Picklist:
                        case AttributeTypeCode.State:
                        case AttributeTypeCode.Status:
                            // The connection maps the raw value to an option code for this entity
                            // and attribute. A null result leaves the attribute null; otherwise
                            // the code is wrapped in an OptionSetValue.
                            value = _connection.GetAttributeCode(_entity, Name, value);
                            if (value != null)
                            {
                                OptionSetValue choice = new OptionSetValue();
                                choice.Value = Convert.ToInt32(value);
                                value = choice;
                            }
                            break;

                        case AttributeTypeCode.Uniqueidentifier:
                            // For unique identifiers, null becomes Guid.Empty instead of staying
                            // null.
                            value = value == null ? Guid.Empty : new Guid(Convert.ToString(value));
                            break;

                        case AttributeTypeCode.BigInt:
                            if (value != null)
                                value = Convert.ToInt64(value);
                            break;
                    }


                    // Types without a case above, such as strings and memos, pass the raw value
                    // through unchanged.
                    return new KeyValuePair<string, object>(Name, value);
                }
            }

            //--------------------------------------------------------------------
            public AttributeTypeCode GetAttributeTypeCode()
            {
                return _type;
            }

            //--------------------------------------------------------------------
            public string GetReferenceValue()
            {
                return _reference;
            }

            //--------------------------------------------------------------------
            public void SetType(AttributeTypeCode type, string reference)
            {
                // The type code drives conversion in EntityAttribute, and the reference supplies
                // the lookup target; Clone copies both.
                _type = type;
                _reference = reference;
            }

            //====================================================================
            public object Value
            {
                get { return _value; }
                set { _value = value; }
            }
        }

        //====================================================================
        private string _name;
        private DynamicsConnection _connection;
        /// <summary>
        /// Name index used by the by-name accessors, while _props keeps registration order for the
        /// index-based ones.
        /// </summary>
        private Hashtable _nameToProp = new Hashtable();
        private ArrayList _props = new ArrayList();
        private string _primaryKey;

        public DynamicsEntity2011(string name, DynamicsConnection connection)
        {
            _connection = connection;
            _name = name;
        }

        //====================================================================
        public int AddEntityProperty(string name, int attributeType, string reference)
        {
            EntityProperty prop = new EntityProperty(_connection, this.Name);
            prop.Name = name;
            prop.SetType((AttributeTypeCode)attributeType, reference);

            // A repeated name replaces the earlier entry in the name index, but both entries stay
            // in _props.
            _nameToProp[name] = prop;

            // ArrayList.Add returns the new element's position, which is the index later passed to
            // the index-based accessors.
            return _props.Add(prop);
        }

        //--------------------------------------------------------------------
        public bool DoesPropertyExist(string property)
        {
            return _nameToProp.Contains(property);
        }

        //--------------------------------------------------------------------
        public object CreateEntityWithProperties(string primaryKeyToIgnore)
        {
            Entity entity = new Entity();
            entity.LogicalName = _name;
            ArrayList attributes = new ArrayList();

            // go through all the props and add them to the entity
            foreach (EntityProperty prop in _props)
            {
                // Every property is included except one whose name matches primaryKeyToIgnore,
                // ignoring case; nothing is skipped when that argument is null or empty. Statecode
                // and statuscode are always left out.
                if (String.IsNullOrEmpty(primaryKeyToIgnore) 
                    || !prop.Name.Equals(primaryKeyToIgnore, StringComparison.OrdinalIgnoreCase))
                {
                    if (!prop.Name.Equals("statecode", StringComparison.OrdinalIgnoreCase) 
                        && !prop.Name.Equals("statuscode", StringComparison.OrdinalIgnoreCase))
                    {
                        // Conversion happens here, so a bad value, such as non-GUID text for a
                        // lookup, throws when the entity is built rather than when the value was
                        // set.
                        attributes.Add(prop.EntityAttribute);
                    }
                }
            }

            entity.Attributes = new AttributeCollection();
            // AttributeCollection.AddRange takes a typed array, so the ArrayList is first copied
            // into a KeyValuePair array.
            entity.Attributes.AddRange((KeyValuePair<string, object>[])attributes.ToArray(typeof(KeyValuePair<string, object>)));
            return entity;
        }

        public IDynamicsEntity Clone()
        {
            // The clone shares the connection and re-adds each property in order with its type
            // code, reference and raw value object. PrimaryKey is not carried over.
            DynamicsEntity2011 ent = new DynamicsEntity2011(Name, _connection);

            foreach (EntityProperty prop in _props)
            {
                int index = ent.AddEntityProperty(prop.Name, (int)prop.GetAttributeTypeCode(), prop.GetReferenceValue());
                ent.SetEntityPropertyValue(index, prop.Value);
            }

            return ent;
        }

        //--------------------------------------------------------------------
        public int GetEntityPropertiesCount()
        {
            return _props.Count;
        }

        //--------------------------------------------------------------------
        public string[] GetPrimaryKeyProperties()
        {
            System.Collections.Generic.List<string> pkeys = new System.Collections.Generic.List<string>();
            return pkeys.ToArray();
        }

        //--------------------------------------------------------------------
        public object GetEntityPropertyValue(int index)
        {
            // An index outside the registered range makes the ArrayList throw
            // ArgumentOutOfRangeException.
            EntityProperty prop = (EntityProperty)_props[index];
            return prop.Value;
        }

        //--------------------------------------------------------------------
        public object GetEntityPropertyValue(string name)
        {
            // An unknown name returns null, the same result as a registered property whose value
            // is null.
            object value = null;
            if (_nameToProp.Contains(name))
            {
                EntityProperty prop = (EntityProperty)_nameToProp[name];
                value = prop.Value;
            }
            return value;
        }

        //--------------------------------------------------------------------
        public void SetEntityPropertyValue(int index, object value)
        {
            EntityProperty prop = (EntityProperty)_props[index];
            // Any failure while assigning is rethrown as a plain Exception naming the attribute
            // and the value.
            try
            {
                prop.Value = value;
            }
            catch (Exception e)
            {
                throw new Exception(String.Format("Could not set attribute '{0}' with value of '{1}'. Error was: {2}.", prop.Name, value, e.Message));
            }
        }

        //--------------------------------------------------------------------
        public void SetEntityPropertyValue(string name, object value)
        {
            // An unknown name is ignored without error.
            if (_nameToProp.Contains(name))
            {
                EntityProperty prop = (EntityProperty)_nameToProp[name];
                try
                {
                    prop.Value = value;
                }
                catch (Exception e)
                {
                    throw new Exception(String.Format("Could not set attribute '{0}' with value of '{1}'. Error was: {2}.", prop.Name, value, e.Message));
                }
            }
        }

        //====================================================================
        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// Only stored and returned; nothing in this class reads it.
        /// </summary>
        public string PrimaryKey
        {
            get { return _primaryKey; }
            set { _primaryKey = value; }
        }
    }
}
