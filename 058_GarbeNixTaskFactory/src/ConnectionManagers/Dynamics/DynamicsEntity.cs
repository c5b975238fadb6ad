/*
 * Turns named, typed field values into a DynamicEntity, the record object that the CRM web service
 * proxy accepts, for one entity type. Each field lives in a private DynamicsProperty that pairs
 * the raw value with a typed Property object. Once the field's attribute type is fixed, the Value
 * setter keeps that Property object in step with every assignment. Callers declare all fields with
 * AddEntityProperty first, then read and write values by the returned index or by name.
 * CreateEntityWithProperties gathers the typed Property objects into a DynamicEntity, and Clone
 * rebuilds the field list and replays each value through the same setters.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using GarbeNix.TaskFactory.Dynamics.MetadataService;
    using GarbeNix.TaskFactory.Dynamics.CRMService;

    /// <summary>
    /// AddEntityProperty is the only place that adds fields, and it puts each new DynamicsProperty
    /// into both collections below.
    /// </summary>
    public class DynamicsEntity : IDynamicsEntity
    {
        /// <summary>
        /// Set once by the constructor; it becomes the Name of the DynamicEntity built in
        /// CreateEntityWithProperties and is passed on by Clone.
        /// </summary>
        private string entityName;

        /// <summary>
        /// Maps a field name to its DynamicsProperty for the name-based lookups. A Hashtable with
        /// string keys compares them case-sensitively, so "Name" and "name" are separate entries.
        /// </summary>
        private Hashtable propertiesHashTable = new Hashtable();

        /// <summary>
        /// Holds the fields in the order they were added, so a field's position is the index that
        /// AddEntityProperty returns. This order also decides the order of properties in the
        /// created entity.
        /// </summary>
        private ArrayList propertiesArray = new ArrayList();

        #region Private DynamicsProperty Class
        /// <summary>
        /// Wraps one field: its raw value, its declared attribute type and the typed Property
        /// object that is sent to the service. CreateRequestedPropertyType must run before Value is
        /// set; until then the typed object is null and the setter only stores the value.
        /// </summary>
        private class DynamicsProperty
        {
            /// <summary>
            /// Holds the reference passed to CreateRequestedPropertyType. It becomes the type of
            /// Customer, Lookup and Owner values, and GerReference hands it back so Clone can
            /// rebuild the field.
            /// </summary>
            private string UnknownType = string.Empty;

            /// <summary>
            /// Starts as Internal, which CreateRequestedPropertyType rejects. The Value setter has
            /// no case for it, so a value set before the type is chosen is stored and nothing more
            /// happens.
            /// </summary>
            private AttributeType requestedPropertyType = AttributeType.Internal;

            /// <summary>
            /// Built by CreateRequestedPropertyType and then changed in place by the Value setter.
            /// The same object is handed out by GetDynamicsProperty, so later assignments also
            /// change entities that were already built.
            /// </summary>
            private Property DynamicsPropertyObject;

            /// <summary>
            /// The value as the caller gave it. For Memo, State and String fields a null is
            /// replaced by an empty string, so the getter then returns "" rather than null.
            /// </summary>
            private object value;
            
            /// <summary>
            /// Must be set before CreateRequestedPropertyType runs. That method copies it onto the
            /// typed Property and checks it against "ownerid" for Picklist fields.
            /// </summary>
            public string name = string.Empty;

            #region Private Properties
            /// <summary>
            /// Parses the raw string of a PartyList field into activityparty entities. Entries are
            /// split on "|", with empty entries dropped, so "a||b" gives two entities. Each entry
            /// is then split on ",". A single piece becomes a partyid string, while "type, guid"
            /// becomes a partyid lookup; pieces after the second are ignored.
            /// </summary>
            private DynamicEntity[] partyListArray()
            {
                //We are splitting by the pipe for the array and by the comma for the object definition
                DynamicEntity[] DynamicEntityObject = null;
              
                // A null or empty value yields an empty array. A value that is not a string makes
                // the cast throw InvalidCastException.
                string[] array = string.IsNullOrEmpty((string) this.value)? new string[0] : ((string) this.value).Split(new string[] { "|" }, StringSplitOptions.RemoveEmptyEntries);
                int arrayLen = array.Length;

                if (arrayLen == 0)
                {
                    return new DynamicEntity[0];
                }
                
                DynamicEntityObject = new DynamicEntity[arrayLen];

                for (int index = 0; index < arrayLen; index++)
                {
                    // StringSplitOptions.None keeps empty pieces, so "contact," has two pieces.
                    // The second piece is then empty, and new Guid throws FormatException.
                    string[] val = array[index].Split(new string[] { "," }, StringSplitOptions.None);

                    DynamicEntity DynEntity = new DynamicEntity();

                    // Each party is a separate activityparty DynamicEntity with a single partyid
                    // property.
                    DynEntity.Name = EntityName.activityparty.ToString();

                    Property partyListProperty = null;

                    // if the array size is one, then we are just using a string property. This is for the sendto and fields as they only have the GUID
                    if (val.Length == 1)
                    {
                        StringProperty stringProperty = new StringProperty()
                        {
                            Name = "partyid",
                            Value = val[0],
                        };

                        partyListProperty = stringProperty;
                    }
                    else
                    {
                        LookupProperty lookup = new LookupProperty();
                        lookup.Name = "partyid";
                        lookup.Value = new Lookup();
                        // Both halves are trimmed, so "contact , <guid>" and "contact,<guid>" give
                        // the same lookup.
                        lookup.Value.type = val[0].Trim();
                        lookup.Value.Value = new Guid(val[1].Trim());
                        partyListProperty = lookup;
                    }
                    
                    // Every party entity carries exactly one property, built by the branch above.
                    DynEntity.Properties = new Property[] { partyListProperty };

                    DynamicEntityObject[index] = DynEntity;
                
                }
                          
              
                return DynamicEntityObject;
            }
            #endregion

            /// <summary>
            /// Lets Clone read back the declared type so it can rebuild an equal field on the copy.
            /// </summary>
            public AttributeType GetRequestedPropertyType()
            {
                return requestedPropertyType;
            }

            /// <summary>
            /// Returns the reference given to CreateRequestedPropertyType, which Clone passes back
            /// in unchanged.
            /// </summary>
            public string GerReference()
            {
                return UnknownType;
            }

            /// <summary>
            /// Fixes the field's attribute type and builds the matching Property object in its
            /// empty state. Most value types start with IsNull and IsNullSpecified set to true.
            /// Memo, String and State start as empty strings, PrimaryKey as an empty Key, and
            /// PartyList as an empty array. Calling it again replaces the typed object, but the
            /// stored raw value is not reapplied to the new object.
            /// </summary>
            public void CreateRequestedPropertyType(AttributeType requestedPropertyType, string UnknownType)
            {
                this.requestedPropertyType = requestedPropertyType;
                this.UnknownType = UnknownType;
                switch (this.requestedPropertyType)
                {
                    case AttributeType.Boolean:
                        CrmBooleanProperty booleanProperty = new CrmBooleanProperty() { Value = new CrmBoolean() };
                        booleanProperty.Value.IsNull = true;
                        booleanProperty.Value.IsNullSpecified = true;

                        DynamicsPropertyObject = booleanProperty;

                        break;
                    // Customer, Lookup and Owner take the reference as their type, so that is the
                    // only place the reference has any effect.
                    case AttributeType.Customer:
                        CustomerProperty customerProperty = new CustomerProperty() { Value = new Customer() };
                        customerProperty.Value.type = UnknownType;
                        customerProperty.Value.IsNull = true;
                        customerProperty.Value.IsNullSpecified = true;

                        DynamicsPropertyObject = customerProperty;

                        break;
                    case AttributeType.DateTime:
                        CrmDateTimeProperty dateTimeProperty = new CrmDateTimeProperty() { Value = new CrmDateTime() };
                        dateTimeProperty.Value.IsNull = true;
                        dateTimeProperty.Value.IsNullSpecified = true;

                        DynamicsPropertyObject = dateTimeProperty;

                        break;
                    case AttributeType.Decimal:
                        CrmDecimalProperty decimalProperty = new CrmDecimalProperty() { Value = new CrmDecimal() };
                        decimalProperty.Value.IsNull = true;
                        decimalProperty.Value.IsNullSpecified = true;

                        DynamicsPropertyObject = decimalProperty;

                        break;
                    case AttributeType.Float:
                        CrmFloatProperty floatProperty = new CrmFloatProperty() { Value = new CrmFloat() };
                        floatProperty.Value.IsNull = true;
                        floatProperty.Value.IsNullSpecified = true;

                        DynamicsPropertyObject = floatProperty;

                        break;
                    case AttributeType.Integer:
                        CrmNumberProperty integerProperty = new CrmNumberProperty() { Value = new CrmNumber() };
                        integerProperty.Value.IsNull = true;
                        integerProperty.Value.IsNullSpecified = true;

                        DynamicsPropertyObject = integerProperty;

                        break;
                    case AttributeType.Lookup:
                        LookupProperty lookupProperty = new LookupProperty() { Value = new Lookup() };
                        lookupProperty.Value.type = UnknownType;
                        lookupProperty.Value.IsNull = true;
                        lookupProperty.Value.IsNullSpecified = true;

                        DynamicsPropertyObject = lookupProperty;

                        break;
                    // Memo is sent as a plain StringProperty, the same way as String.
                    case AttributeType.Memo:
                        StringProperty memoProperty = new StringProperty() { Value = string.Empty };

                        DynamicsPropertyObject = memoProperty;

                        break;
                    case AttributeType.Money:
                        CrmMoneyProperty moneyProperty = new CrmMoneyProperty() { Value = new CrmMoney() };
                        moneyProperty.Value.IsNull = true;
                        moneyProperty.Value.IsNullSpecified = true;

                        DynamicsPropertyObject = moneyProperty;

                        break;
                    case AttributeType.Owner:
                        OwnerProperty ownerProperty = new OwnerProperty() { Value = new Owner() };
                        ownerProperty.Value.type = UnknownType;
                        ownerProperty.Value.IsNull = true;
                        ownerProperty.Value.IsNullSpecified = true;

                        DynamicsPropertyObject = ownerProperty;

                        break;
                    case AttributeType.PartyList:
                        DynamicEntityArrayProperty partyListProp = new DynamicEntityArrayProperty() { Value = new DynamicEntity[0] };

                        DynamicsPropertyObject = partyListProp;

                        break;
                    // A Picklist field named "ownerid" in any letter case is built as an
                    // EntityNameReferenceProperty instead of a PicklistProperty. The Value setter
                    // repeats the same name test so that its casts match what was built here.
                    case AttributeType.Picklist:
                        
                        if (!this.name.Equals("ownerid", StringComparison.OrdinalIgnoreCase))
                        {
                            PicklistProperty picklistProperty = new PicklistProperty() { Value = new Picklist()};
                            picklistProperty.Value.IsNull = true;
                            picklistProperty.Value.IsNullSpecified = true;

                            DynamicsPropertyObject = picklistProperty;
                        }
                        else
                        {
                            EntityNameReferenceProperty ownerIdProp = new EntityNameReferenceProperty() {Value = new EntityNameReference()};
                            ownerIdProp.Value.IsNull = true;
                            ownerIdProp.Value.IsNullSpecified = true;

                            DynamicsPropertyObject = ownerIdProp;
                        }
                        
                        break;
                    case AttributeType.PrimaryKey:
                        KeyProperty primaryKeyProperty = new KeyProperty() { Value = new Key() };

                        DynamicsPropertyObject = primaryKeyProperty;

                        break;
                    case AttributeType.State:
                        StateProperty stateProperty = new StateProperty() { Value = string.Empty };

                        DynamicsPropertyObject = stateProperty;

                        break;
                    case AttributeType.Status:
                        StatusProperty statusProperty = new StatusProperty() { Value = new Status() };
                        statusProperty.Value.IsNull = true;
                        statusProperty.Value.IsNullSpecified = true;

                        DynamicsPropertyObject = statusProperty;

                        break;
                    case AttributeType.String:
                        StringProperty stringProperty = new StringProperty() { Value = string.Empty };

                        DynamicsPropertyObject = stringProperty;

                        break;
                    case AttributeType.UniqueIdentifier:
                        UniqueIdentifierProperty uniqueIdentifierProperty = new UniqueIdentifierProperty() { Value = new UniqueIdentifier() };
                        uniqueIdentifierProperty.Value.IsNull = true;
                        uniqueIdentifierProperty.Value.IsNullSpecified = true;

                        DynamicsPropertyObject = uniqueIdentifierProperty;

                        break;
                    // Internal, and any integer that AddEntityProperty casts to a value with no
                    // case here, ends in this exception. The field is then never added, because
                    // AddEntityProperty stores it only after this call returns.
                    default: // requestedPropertyType == AttributeType.Internal
                        throw new Exception(string.Format("{0} is not supported", requestedPropertyType));
                }

                // Every case that does not throw has assigned DynamicsPropertyObject, so this line
                // always has an object to name.
                DynamicsPropertyObject.Name = name;
            }

            /// <summary>
            /// Returns the live object rather than a copy, so CreateEntityWithProperties and the
            /// entities it builds share it with this field.
            /// </summary>
            public Property GetDynamicsProperty()
            {
                return DynamicsPropertyObject;
            }

            /// <summary>
            /// Setting a value also writes it into the typed Property object in the form that the
            /// declared attribute type needs. Conversion failures surface as exceptions, which
            /// SetEntityPropertyValue wraps with the column name.
            /// </summary>
            public object Value 
            {
                get 
                {
                    return value;
                }
                set 
                {
                    // The comparison is between object references. Assigning the same string
                    // instance again changes nothing, while a newly boxed number of equal value is
                    // converted and applied again.
                    if (this.value != value)
                    {
                        this.value = value;

                        // Each nullable value type follows the same pattern. A non-null value
                        // clears both null flags and stores the converted value; null sets both
                        // flags and resets the value to its default.
                        switch (requestedPropertyType)
                        {
                            case AttributeType.Boolean:
                                CrmBooleanProperty booleanProperty = (CrmBooleanProperty)DynamicsPropertyObject;

                                if (value != null)
                                {
                                    booleanProperty.Value.IsNull = false;
                                    booleanProperty.Value.IsNullSpecified = false;
                                    // Convert.ToBoolean accepts true or false, the strings "True"
                                    // and "False" in any case, and numbers, where any nonzero
                                    // number is true. Other strings throw FormatException.
                                    booleanProperty.Value.Value = Convert.ToBoolean(value);
                                }
                                else
                                {
                                    booleanProperty.Value.IsNull = true;
                                    booleanProperty.Value.IsNullSpecified = true;
                                    booleanProperty.Value.Value = false;
                                }

                                break;
                            case AttributeType.Customer:
                                CustomerProperty customerProperty = (CustomerProperty)DynamicsPropertyObject;

                                if (value != null)
                                {
                                    customerProperty.Value.IsNull = false;
                                    customerProperty.Value.IsNullSpecified = false;
                                    // The value goes through ToString, so either a Guid or a
                                    // string in any format Guid can parse is accepted.
                                    customerProperty.Value.Value = new Guid(value.ToString());
                                }
                                else
                                {
                                    customerProperty.Value.IsNull = true;
                                    customerProperty.Value.IsNullSpecified = true;
                                    customerProperty.Value.Value = Guid.Empty;
                                }

                                break;
                            case AttributeType.DateTime:
                                CrmDateTimeProperty dateTimeProperty = (CrmDateTimeProperty)DynamicsPropertyObject;

                                if (value != null)
                                {
                                    dateTimeProperty.Value.IsNull = false;
                                    dateTimeProperty.Value.IsNullSpecified = false;
                                    // The value must be a boxed DateTime; a string throws
                                    // InvalidCastException. T and Z are copied as literal letters,
                                    // and the time is written as stored, with no conversion of
                                    // time zone.
                                    dateTimeProperty.Value.Value = ((DateTime)value).ToString("yyyy-MM-ddTHH:mm:ssZ");
                                }
                                else
                                {
                                    dateTimeProperty.Value.IsNull = true;
                                    dateTimeProperty.Value.IsNullSpecified = true;
                                    dateTimeProperty.Value.Value = null;
                                }

                                break;
                            case AttributeType.Decimal:
                                CrmDecimalProperty decimalProperty = (CrmDecimalProperty)DynamicsPropertyObject;

                                if (value != null)
                                {
                                    decimalProperty.Value.IsNull = false;
                                    decimalProperty.Value.IsNullSpecified = false;
                                    // Convert.ToDecimal parses strings with the current culture,
                                    // so a string such as "1,5" can be read differently on
                                    // different machines.
                                    decimalProperty.Value.Value = Convert.ToDecimal(value);
                                }
                                else
                                {
                                    decimalProperty.Value.IsNull = true;
                                    decimalProperty.Value.IsNullSpecified = true;
                                    decimalProperty.Value.Value = decimal.Zero;
                                }

                                break;
                            case AttributeType.Float:
                                CrmFloatProperty floatProperty = (CrmFloatProperty)DynamicsPropertyObject;

                                if (value != null)
                                {
                                    floatProperty.Value.IsNull = false;
                                    floatProperty.Value.IsNullSpecified = false;
                                    floatProperty.Value.Value = Convert.ToDouble(value);
                                }
                                else
                                {
                                    floatProperty.Value.IsNull = true;
                                    floatProperty.Value.IsNullSpecified = true;
                                    floatProperty.Value.Value = 0;
                                }

                                break;
                            case AttributeType.Integer:
                                CrmNumberProperty integerProperty = (CrmNumberProperty)DynamicsPropertyObject;

                                if (value != null)
                                {
                                    integerProperty.Value.IsNull = false;
                                    integerProperty.Value.IsNullSpecified = false;
                                    // Convert.ToInt32 rounds a fractional number to the nearest
                                    // even integer, so 2.5 gives 2 and 3.5 gives 4. A string such
                                    // as "2.5" throws FormatException instead.
                                    integerProperty.Value.Value = Convert.ToInt32(value);
                                }
                                else
                                {
                                    integerProperty.Value.IsNull = true;
                                    integerProperty.Value.IsNullSpecified = true;
                                    integerProperty.Value.Value = 0;
                                }

                                break;
                            case AttributeType.Lookup:
                                LookupProperty lookupProperty = (LookupProperty)DynamicsPropertyObject;

                                if (value != null)
                                {
                                    lookupProperty.Value.IsNull = false;
                                    lookupProperty.Value.IsNullSpecified = false;
                                    lookupProperty.Value.Value = new Guid(value.ToString());
                                }
                                else
                                {
                                    lookupProperty.Value.IsNull = true;
                                    lookupProperty.Value.IsNullSpecified = true;
                                    lookupProperty.Value.Value = Guid.Empty;
                                }

                                break;
                            case AttributeType.Memo:
                                StringProperty memoProperty = (StringProperty)DynamicsPropertyObject;

                                // A null memo is stored back as an empty string in the raw value
                                // too, so the getter and the typed object agree.
                                if (this.value == null)
                                {
                                    this.value = string.Empty;
                                }

                                memoProperty.Value = Convert.ToString(this.value);

                                break;
                            case AttributeType.Money:
                                CrmMoneyProperty moneyProperty = (CrmMoneyProperty)DynamicsPropertyObject;

                                if (value != null)
                                {
                                    moneyProperty.Value.IsNull = false;
                                    moneyProperty.Value.IsNullSpecified = false;
                                    // Money uses the same decimal conversion as Decimal, with the
                                    // same culture rule for strings.
                                    moneyProperty.Value.Value = Convert.ToDecimal(value);
                                }
                                else
                                {
                                    moneyProperty.Value.IsNull = true;
                                    moneyProperty.Value.IsNullSpecified = true;
                                    moneyProperty.Value.Value = decimal.Zero;
                                }

                                break;
                            case AttributeType.Owner:
                                OwnerProperty ownerProperty = (OwnerProperty) DynamicsPropertyObject;

                                if (value != null)
                                {
                                    ownerProperty.Value.IsNull = false;
                                    ownerProperty.Value.IsNullSpecified = false;
                                    ownerProperty.Value.Value = new Guid(value.ToString());
                                }
                                else
                                {
                                    ownerProperty.Value.IsNull = true;
                                    ownerProperty.Value.IsNullSpecified = true;
                                    ownerProperty.Value.Value = Guid.Empty;
                                }

                                break;
                            case AttributeType.PartyList:
                                DynamicEntityArrayProperty dynamicsEntityArrayProperty = (DynamicEntityArrayProperty)DynamicsPropertyObject;

                                // The whole party array is rebuilt from the raw string on each
                                // change, replacing any earlier array.
                                dynamicsEntityArrayProperty.Value = partyListArray();

                                break;
                            case AttributeType.Picklist:

                                // This test must match the one in CreateRequestedPropertyType;
                                // otherwise the cast below would fail.
                                if (!this.name.Equals("ownerid", StringComparison.OrdinalIgnoreCase))
                                {
                                    PicklistProperty picklistProperty = (PicklistProperty)DynamicsPropertyObject;

                                    if (value == null)
                                    {
                                        picklistProperty.Value.IsNull = true;
                                        picklistProperty.Value.IsNullSpecified = true;

                                        picklistProperty.Value.Value = 0;
                                    }
                                    else
                                    {
                                        picklistProperty.Value.IsNull = false;
                                        picklistProperty.Value.IsNullSpecified = false;
                                      
                                        //default to using the int, but if we can not parse on load, then
                                        // we must be testing in CRM online and want to use the string value
                                        picklistProperty.Value.name = value.ToString();

                                        int returnedValue = 0;
                                        if (int.TryParse(picklistProperty.Value.name, out returnedValue))
                                        {
                                          picklistProperty.Value.name = string.Empty;
                                          picklistProperty.Value.Value = returnedValue;
                                        }
                                    }
                                }
                                else
                                {
                                    // For ownerid, the value's text is stored directly as the
                                    // entity name reference.
                                    EntityNameReferenceProperty ownerIdProp = (EntityNameReferenceProperty)DynamicsPropertyObject;

                                    if (value != null)
                                    {
                                        ownerIdProp.Value.IsNull = false;
                                        ownerIdProp.Value.IsNullSpecified = false;
                                        ownerIdProp.Value.Value = value.ToString();
                                    }
                                    else
                                    {
                                        ownerIdProp.Value.IsNull = true;
                                        ownerIdProp.Value.IsNullSpecified = true;
                                        ownerIdProp.Value.Value = null;
                                    }
                                }

                                break;
                            case AttributeType.PrimaryKey:
                                KeyProperty primaryKeyProperty = (KeyProperty)DynamicsPropertyObject;

                                // Primary keys have no null flags; null becomes Guid.Empty.
                                primaryKeyProperty.Value.Value = value != null ? new Guid(value.ToString()) : Guid.Empty;
                                break;

                            case AttributeType.State:
                                StateProperty stateProperty = (StateProperty)DynamicsPropertyObject;

                                // State is handled like Memo: null becomes an empty string in both
                                // the raw value and the typed object.
                                if (this.value == null)
                                {
                                    this.value = string.Empty;
                                }

                                stateProperty.Value = Convert.ToString(this.value);

                                break;
                            case AttributeType.Status:
                                StatusProperty statusProperty = (StatusProperty)DynamicsPropertyObject;

                                if (value != null)
                                {
                                    statusProperty.Value.IsNull = false;
                                    statusProperty.Value.IsNullSpecified = false;
                                    // Status codes use the same Int32 conversion and rounding as
                                    // Integer.
                                    statusProperty.Value.Value = Convert.ToInt32(value);
                                }
                                else
                                {
                                    statusProperty.Value.IsNull = true;
                                    statusProperty.Value.IsNullSpecified = true;
                                    statusProperty.Value.Value = 0;
                                }

                                break;
                            case AttributeType.String:
                                StringProperty stringProperty = (StringProperty)DynamicsPropertyObject;

                                // A null string is kept as "" so that the service receives an
                                // empty value rather than a missing one.
                                if (this.value == null)
                                {
                                    this.value = string.Empty;
                                }

                                stringProperty.Value = Convert.ToString(this.value);

                                break;
                            case AttributeType.UniqueIdentifier:
                                UniqueIdentifierProperty uniqueIdentifierProperty = (UniqueIdentifierProperty)DynamicsPropertyObject;

                                if (value != null)
                                {
                                    uniqueIdentifierProperty.Value.IsNull = false;
                                    uniqueIdentifierProperty.Value.IsNullSpecified = false;
                                    // Uses the same Guid parsing as Lookup; a string that is not a
                                    // Guid throws FormatException.
                                    uniqueIdentifierProperty.Value.Value = new Guid(value.ToString());
                                }
                                else
                                {
                                    uniqueIdentifierProperty.Value.IsNull = true;
                                    uniqueIdentifierProperty.Value.IsNullSpecified = true;
                                    uniqueIdentifierProperty.Value.Value = Guid.Empty;
                                }
                                break;
                        }
                    }
                }
            }

        }
        #endregion

        
        /// <summary>
        /// Starts with no fields; add them with AddEntityProperty before setting any values.
        /// </summary>
        public DynamicsEntity(string name)
        {
            entityName = name;
        }

        /// <summary>
        /// The match is case-sensitive and uses the same key that AddEntityProperty stores, the
        /// name as given.
        /// </summary>
        public bool DoesPropertyExist(string property)
        {
            return propertiesHashTable.Contains(property);
        }

        /// <summary>
        /// Builds the field, fixes its type and then stores it, returning its position in
        /// propertiesArray. If the name already exists, the name entry points to the new field
        /// while the old one stays in the array, so index-based and name-based access can reach
        /// different fields.
        /// </summary>
        public int AddEntityProperty(string name, int attributeType, string reference)
        {
            // The name is set in the initializer because CreateRequestedPropertyType reads it
            // immediately.
            DynamicsProperty dynProp = new DynamicsProperty()
            { 
                name = name,
            };

            dynProp.CreateRequestedPropertyType((AttributeType)attributeType, reference);

            // The indexer replaces any earlier entry with the same name instead of throwing, as
            // Hashtable.Add would.
            propertiesHashTable[name] = dynProp;

            
            // ArrayList.Add returns the index of the new item: the first field is 0, the second is
            // 1, and so on.
            return propertiesArray.Add(dynProp);
        }
        
        /// <summary>
        /// Builds a new DynamicEntity from the current typed Property objects in the order they
        /// were added. A non-empty primaryKeyToIgnore drops the field with that name, matched in
        /// any letter case, and createdon and createdby are always left out.
        /// </summary>
        public object CreateEntityWithProperties(string primaryKeyToIgnore)
        {
            DynamicEntity CreateEntity = new DynamicEntity()
            {
                Name = entityName,
            };

            ArrayList dynamicProperties = new ArrayList();

            foreach (DynamicsProperty dynamicProperty in propertiesArray)
	        {
                // A null or empty primaryKeyToIgnore skips this test, so every field other than
                // the two audit fields is included.
                if (!string.IsNullOrEmpty(primaryKeyToIgnore) && dynamicProperty.name.Equals(primaryKeyToIgnore, StringComparison.OrdinalIgnoreCase))
                {
                    continue;
                }

                // If we are dealing with the createon or createdby fields, don't add them to the create request
	            if (!dynamicProperty.name.Equals("createdon", StringComparison.OrdinalIgnoreCase) && !dynamicProperty.name.Equals("createdby", StringComparison.OrdinalIgnoreCase))
                {
                    // Adds the shared Property object itself, so later value changes on this
                    // instance also show in the returned entity.
                    dynamicProperties.Add(dynamicProperty.GetDynamicsProperty());
                }
	        }

            // ToArray with typeof(Property) yields a typed Property[], which the Properties setter
            // needs; with no fields left it is an empty array.
            CreateEntity.Properties = (Property[])dynamicProperties.ToArray(typeof(Property));

            return CreateEntity;
        }

        /// <summary>
        /// Rebuilds each field with the same name, type and reference, then replays its raw value
        /// through the setter. The copy therefore gets new Property objects of its own. PrimaryKey
        /// is not copied and stays null on the clone.
        /// </summary>
        public IDynamicsEntity Clone()
        {
            DynamicsEntity clonedEntity = new DynamicsEntity(this.Name);

            foreach (DynamicsProperty dynamicProperty in this.propertiesArray)
            {
                // Fields are added in the original order, so each index on the clone matches the
                // index on the source.
                int propertyIndex = clonedEntity.AddEntityProperty(dynamicProperty.name, (int)dynamicProperty.GetRequestedPropertyType(), dynamicProperty.GerReference());

                // Going through the setter rebuilds the typed object from the raw value. A null
                // value on a new field leaves the setter's reference check unchanged, so the field
                // stays in its empty state.
                clonedEntity.SetEntityPropertyValue(propertyIndex, dynamicProperty.Value);
            }

            return clonedEntity;
        }

        /// <summary>
        /// Counts the entries in propertiesArray, including any that share a name with a later
        /// field.
        /// </summary>
        public int GetEntityPropertiesCount()
        {
            return propertiesArray.Count;
        }

        /// <summary>
        /// An index outside 0 to count-1 makes ArrayList throw ArgumentOutOfRangeException.
        /// </summary>
        public object GetEntityPropertyValue(int index)
        {
            return ((DynamicsProperty)propertiesArray[index]).Value;
        }

        /// <summary>
        /// An unknown name returns null, the same result as a known field whose value is null.
        /// </summary>
        public object GetEntityPropertyValue(string name)
        {
            object outputValue = null;

            if (propertiesHashTable.Contains(name))
            {
                outputValue = ((DynamicsProperty)propertiesHashTable[name]).Value;
            }

            return outputValue;
        }

        /// <summary>
        /// Lists the names of PrimaryKey-typed fields in the order they were added; the list is
        /// empty when there are none.
        /// </summary>
        public string[] GetPrimaryKeyProperties()
        {
            List<string> primaryKeyProperties = new List<string>();

            foreach (DynamicsProperty dynamicsProperty in propertiesArray)
            {
                if (dynamicsProperty.GetRequestedPropertyType() == AttributeType.PrimaryKey)
                {
                    primaryKeyProperties.Add(dynamicsProperty.name);
                }
            }

            return primaryKeyProperties.ToArray();
        }

        /// <summary>
        /// Assigns through the field's Value setter and rethrows any conversion error as a plain
        /// Exception. The new exception's message names the column and value and copies the
        /// original message text.
        /// </summary>
        public void SetEntityPropertyValue(int index, object value)
        {
            DynamicsProperty dynamicsProperty = (DynamicsProperty)propertiesArray[index];

            try
            { 
                dynamicsProperty.Value = value;
            }
            catch (Exception e)
            {
                throw new Exception(string.Format("There was a problem setting column {0} to a value of {1}.\r\n{2}", dynamicsProperty.name, value, e.Message));
            }
        }

        /// <summary>
        /// An unknown name is ignored without error, unlike the index overload, which throws on a
        /// bad index.
        /// </summary>
        public void SetEntityPropertyValue(string name, object value)
        {
            if (propertiesHashTable.Contains(name))
            {
                DynamicsProperty dynamicsProperty = (DynamicsProperty)propertiesHashTable[name];

                try
                { 
                    dynamicsProperty.Value = value;
                }
                catch (Exception e)
                {
                    throw new Exception(string.Format("There was a problem setting column {0} to a value of {1}.\r\n{2}", dynamicsProperty.name, value, e.Message));
                }
            }
        }

        public string Name
        {
            get
            {
                return entityName;
            }
        }

        /// <summary>
        /// Only this getter and setter use primaryKey; nothing else in this class reads it.
        /// </summary>
        private string primaryKey;
        public string PrimaryKey
        {
            get
            {
                return primaryKey;
            }
            set
            {
                primaryKey = value;
            }
        }
    }
}
