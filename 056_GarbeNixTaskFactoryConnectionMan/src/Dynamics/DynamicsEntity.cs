/*
 * Represents one Microsoft Dynamics CRM record as a named, ordered set of typed properties and
 * builds the CRM web-service entity that carries them. AddEntityProperty creates an
 * EntityProperty, whose SetType picks the matching CRMService property class and marks its value
 * as null. The property is then recorded twice: by name in a hashtable and by position in an array
 * list. Setting Value converts the input to that property's CRM type and writes it into the same
 * raw property object. CreateEntityWithProperties collects those raw objects into a DynamicEntity,
 * so values set after it is built still show up in it. SetType must run before any value is set.
 */
using Microsoft.SqlServer.Dts.Runtime;
using CRMService = GarbeNix.TaskFactory.Dynamics.CRMService;
using GarbeNix.TaskFactory.Dynamics.MetadataService;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    /// <summary>
    /// This class is an encapsulation of a Microsoft Dynamics CRM 'entity' (or record)
    /// </summary>
    public class DynamicsEntity : IDynamicsEntity
    {
        #region Internal Types

        /// <summary>
        /// This class represents a 'property' of a Microsoft Dynamics CRM entity. 
        /// </summary>
        private class EntityProperty
        {
            #region Members

            /// <summary>
            /// Represents the underlying property of the Microsoft Dynamics CRM library
            /// </summary>
            private CRMService.Property m_property;

            /// <summary>
            /// The type of the property.
            /// </summary>
            private AttributeType _type = AttributeType.Internal;

            /// <summary>
            /// The value of the property.
            /// </summary>
            private Object _value;

            /// <summary>
            /// The name of the property.
            /// </summary>
            public string Name = string.Empty;

            /// <summary>
            /// The reference type of the property that is used for customer and lookup fields.
            /// </summary>
            private string _reference = string.Empty;

            #endregion

            #region Private Methods

            /// <summary>
            /// Gets the party list. This is a one-to-many relationship.
            /// </summary>
            /// <returns></returns>
            private CRMService.DynamicEntity[] _GetPartyList()
            {
                // The array is only allocated once the entry count is known; the empty case
                // returns early below.
                CRMService.DynamicEntity[] list = null;

                // The stored value must be a string, or this cast throws InvalidCastException.
                // Null or empty text gives no entries. Splitting on ';' drops empty pieces, so
                // "a;;b;" yields two entries, not four.
                var values = string.IsNullOrEmpty((string)_value) ? new string[] { }
                    : ((string)_value).Split(new string[] { ";" }, StringSplitOptions.RemoveEmptyEntries);
                var count = values.Length;

                // Returning an empty array rather than null means the raw party-list property
                // always holds an array.
                if (count == 0)
                {
                    return new CRMService.DynamicEntity[] { };
                }

                list = new CRMService.DynamicEntity[count];

                for (var idx = 0; idx < count; idx++)
                {
                    // Each entry is split on ':' with empty pieces kept. For example,
                    // "account:<guid>" gives two parts and becomes a lookup, while plain text with
                    // no colon gives one part and becomes a string. With three or more parts,
                    // everything after the second is ignored.
                    var subValues = values[idx].Split(new string[] { ":" }, StringSplitOptions.None);

                    //create the new party entry.
                    var party = new CRMService.DynamicEntity()
                    {
                        Name = CRMService.EntityName.activityparty.ToString()
                    };

                    // Each party entity gets exactly one property, chosen by the number of parts.
                    CRMService.Property prop = null;

                    //check to see if to guid or a string value.
                    if (subValues.Length == 1)
                    {
                        //just a string if all there is is one.
                        //Create the propety.
                        prop = new CRMService.StringProperty()
                        {
                            Name = "addressused",
                            Value = subValues[0]
                        };
                    }
                    else
                    {
                        //create the lookup value
                        var lookupProp = new CRMService.LookupProperty();

                        // The first part, trimmed, becomes the lookup's entity type, and the
                        // second part becomes its id.
                        lookupProp.Name = "partyid";

                        lookupProp.Value = new CRMService.Lookup();

                        //First value is the type. Second is the ID
                        lookupProp.Value.type = subValues[0].Trim();
                        // Text that is not a valid GUID makes the Guid constructor throw
                        // FormatException. That error reaches SetEntityPropertyValue, which
                        // rewraps it with the attribute name.
                        lookupProp.Value.Value = new Guid(subValues[1].Trim());

                        prop = lookupProp;
                    }

                    //Set the party list value
                    party.Properties = new CRMService.Property[] { prop };

                    //add it to the list
                    list[idx] = party;
                }

                // Holds one activityparty entity per non-empty entry, in the order they appeared
                // in the text.
                return list;
            }

            #endregion

            #region Public Methods

            /// <summary>
            /// Gets the type of the attribute.
            /// </summary>
            /// <returns>Returns the attribute type.</returns>
            public AttributeType GetAttributeType()
            {
                // Stays Internal until SetType has assigned a type.
                return _type;
            }

            /// <summary>
            /// Gets the reference value that is used for customers and lookup fields.
            /// </summary>
            /// <returns>Returns the reference value.</returns>
            public String GetReferenceValue()
            {
                // Holds whatever SetType received, which may be null or empty for types that have
                // no reference.
                return _reference;
            }

            /// <summary>
            /// Sets the property type.
            /// </summary>
            /// <param name="type">The type of the property.</param>
            /// <param name="reference">In case the type is a Customer or Lookup this value is used. Otherwise it can be null or string.Empty.</param>
            public void SetType(AttributeType type, String reference)
            {
                // Both fields are assigned before the switch. If the default case throws, _type
                // keeps the new value while m_property keeps whatever it held before.
                _type = type;
                _reference = reference;

                // Each case creates a new CRMService property wrapping a value object flagged as
                // null through IsNull and IsNullSpecified. The Value setter later casts m_property
                // to the class chosen here, so the cases in both switches must stay in step.
                switch (_type)
                {
                    case AttributeType.Boolean:
                        // A Boolean starts flagged as null rather than as false, so no value is
                        // sent until one is set.
                        m_property = new CRMService.CrmBooleanProperty()
                        {
                            Value = new CRMService.CrmBoolean()
                        };
                        (m_property as CRMService.CrmBooleanProperty).Value.IsNull = true;
                        (m_property as CRMService.CrmBooleanProperty).Value.IsNullSpecified = true;
                        break;

                    case AttributeType.Customer:
                        // For Customer, Lookup and Owner, the reference string becomes the value's
                        // entity type, and the id is filled in later by the Value setter.
                        m_property = new CRMService.CustomerProperty()
                        {
                            Value = new CRMService.Customer()
                        };
                        (m_property as CRMService.CustomerProperty).Value.type = reference;
                        (m_property as CRMService.CustomerProperty).Value.IsNull = true;
                        (m_property as CRMService.CustomerProperty).Value.IsNullSpecified = true;
                        break;

                    case AttributeType.DateTime:
                        // A DateTime starts null. Its value is later stored as text, not as a
                        // DateTime.
                        m_property = new CRMService.CrmDateTimeProperty()
                        {
                            Value = new CRMService.CrmDateTime()
                        };
                        (m_property as CRMService.CrmDateTimeProperty).Value.IsNull = true;
                        (m_property as CRMService.CrmDateTimeProperty).Value.IsNullSpecified = true;
                        break;

                    case AttributeType.Decimal:
                        m_property = new CRMService.CrmDecimalProperty()
                        {
                            Value = new CRMService.CrmDecimal()
                        };
                        (m_property as CRMService.CrmDecimalProperty).Value.IsNull = true;
                        (m_property as CRMService.CrmDecimalProperty).Value.IsNullSpecified = true;
                        break;

                    case AttributeType.Float:
                        m_property = new CRMService.CrmFloatProperty()
                        {
                            Value = new CRMService.CrmFloat()
                        };
                        (m_property as CRMService.CrmFloatProperty).Value.IsNull = true;
                        (m_property as CRMService.CrmFloatProperty).Value.IsNullSpecified = true;
                        break;

                    case AttributeType.Integer:
                        m_property = new CRMService.CrmNumberProperty()
                        {
                            Value = new CRMService.CrmNumber()
                        };
                        (m_property as CRMService.CrmNumberProperty).Value.IsNull = true;
                        (m_property as CRMService.CrmNumberProperty).Value.IsNullSpecified = true;
                        break;

                    case AttributeType.Lookup:
                        // This is the same pattern as Customer, but it uses the Lookup value
                        // class.
                        m_property = new CRMService.LookupProperty()
                        {
                            Value = new CRMService.Lookup()
                        };
                        (m_property as CRMService.LookupProperty).Value.type = reference;
                        (m_property as CRMService.LookupProperty).Value.IsNull = true;
                        (m_property as CRMService.LookupProperty).Value.IsNullSpecified = true;
                        break;

                    case AttributeType.Memo:
                        // Memo and String both map to StringProperty and start as an empty string,
                        // which carries no null flag.
                        m_property = new CRMService.StringProperty()
                        {
                            Value = string.Empty
                        };
                        break;

                    case AttributeType.Money:
                        m_property = new CRMService.CrmMoneyProperty()
                        {
                            Value = new CRMService.CrmMoney()
                        };
                        (m_property as CRMService.CrmMoneyProperty).Value.IsNull = true;
                        (m_property as CRMService.CrmMoneyProperty).Value.IsNullSpecified = true;
                        break;

                    case AttributeType.Owner:
                        m_property = new CRMService.OwnerProperty()
                        {
                            Value = new CRMService.Owner()
                        };
                        (m_property as CRMService.OwnerProperty).Value.type = reference;
                        (m_property as CRMService.OwnerProperty).Value.IsNull = true;
                        (m_property as CRMService.OwnerProperty).Value.IsNullSpecified = true;
                        break;

                    case AttributeType.PartyList:
                        // A party list starts as an empty array, and _GetPartyList replaces it
                        // whenever a value is set.
                        m_property = new CRMService.DynamicEntityArrayProperty()
                        {
                            Value = new CRMService.DynamicEntity[]{}
                        };
                        break;

                    case AttributeType.Picklist:
                        // A picklist named objecttypecode, in any letter case, is built as an
                        // entity-name reference instead. This depends on Name already being set,
                        // which AddEntityProperty does in its object initializer before calling
                        // SetType.
                        if (!Name.Equals("objecttypecode", StringComparison.OrdinalIgnoreCase))
                        {
                            m_property = new CRMService.PicklistProperty()
                            {
                                Value = new CRMService.Picklist()
                            };
                            (m_property as CRMService.PicklistProperty).Value.IsNull = true;
                            (m_property as CRMService.PicklistProperty).Value.IsNullSpecified = true;
                        }
                        else
                        {
                            m_property = new CRMService.EntityNameReferenceProperty()
                            {
                                Value = new CRMService.EntityNameReference()
                            };
                            (m_property as CRMService.EntityNameReferenceProperty).Value.IsNull = true;
                            (m_property as CRMService.EntityNameReferenceProperty).Value.IsNullSpecified = true;
                        }
                        break;

                    case AttributeType.PrimaryKey:
                        // Key values carry no null flags here. The Value setter fills in
                        // Guid.Empty when the value is null.
                        m_property = new CRMService.KeyProperty()
                        {
                            Value = new CRMService.Key()
                        };
                        break;

                    case AttributeType.State:
                        // StateProperty holds plain text, so it starts empty rather than flagged
                        // as null.
                        m_property = new CRMService.StateProperty()
                        {
                            Value = string.Empty
                        };
                        break;

                    case AttributeType.Status:
                        m_property = new CRMService.StatusProperty()
                        {
                            Value = new CRMService.Status()
                        };
                        (m_property as CRMService.StatusProperty).Value.IsNull = true;
                        (m_property as CRMService.StatusProperty).Value.IsNullSpecified = true;
                        break;

                    case AttributeType.String:
                        m_property = new CRMService.StringProperty()
                        {
                            Value = string.Empty
                        };
                        break;

                    case AttributeType.UniqueIdentifier:
                        m_property = new CRMService.UniqueIdentifierProperty()
                        {
                            Value = new CRMService.UniqueIdentifier()
                        };
                        (m_property as CRMService.UniqueIdentifierProperty).Value.IsNull = true;
                        (m_property as CRMService.UniqueIdentifierProperty).Value.IsNullSpecified = true;
                        break;

                    default:
                        // This catches Internal and any value with no case above. When called from
                        // AddEntityProperty, the exception stops the property from being recorded.
                        throw new Exception(string.Format("Unhandled entity type ({0}).", _type));
                }

                // The name is copied once, here. Changing Name afterwards does not rename the raw
                // property.
                m_property.Name = Name;
            }

            /// <summary>
            /// Gets the actual property of the Microsoft Dynamics CRM library.
            /// </summary>
            public CRMService.Property RawProperty
            {
                get
                {
                    // Stays null until SetType has completed without throwing.
                    return m_property;
                }
            }

            /// <summary>
            /// Gets or sets the value for the property.
            /// </summary>
            public object Value
            {
                get
                {
                    return _value;
                }
                set
                {
                    // This compares object references. Setting the very same reference again does
                    // nothing, but a freshly boxed number always counts as different and is
                    // converted again. On a new property, setting null first is skipped, so the
                    // raw property keeps the null state that SetType gave it.
                    if (_value != value)
                    {
                        // The new value is stored before conversion. If a conversion below throws,
                        // the getter returns the new value while the raw property still holds the
                        // old content.
                        _value = value;

                        //convert this value to the right datatype.
                        switch (_type)
                        {
                            case AttributeType.Internal:
                                // Internal properties only store the value; there is no raw
                                // property to update.
                                break;

                            case AttributeType.Boolean:
                                // The cast succeeds only if SetType built this class. That holds
                                // as long as _type and m_property were set together.
                                CRMService.CrmBooleanProperty booleanProperty = (CRMService.CrmBooleanProperty)m_property;
                                if (_value != null)
                                {
                                    // A real value clears both null flags. The null branch below
                                    // sets both flags again and resets Value to a default.
                                    booleanProperty.Value.IsNull = false;
                                    booleanProperty.Value.IsNullSpecified = false;
                                    // Convert.ToBoolean accepts booleans, numbers (non-zero means
                                    // true) and the strings "True" or "False" in any case. Other
                                    // text throws FormatException.
                                    booleanProperty.Value.Value = Convert.ToBoolean(_value);
                                }
                                else
                                {
                                    booleanProperty.Value.IsNull = true;
                                    booleanProperty.Value.IsNullSpecified = true;
                                    booleanProperty.Value.Value = false;
                                }
                                break;

                            case AttributeType.Customer:
                                CRMService.CustomerProperty customerProperty = (CRMService.CustomerProperty)m_property;
                                if (_value != null)
                                {
                                    customerProperty.Value.IsNull = false;
                                    customerProperty.Value.IsNullSpecified = false;
                                    // The value is turned into text and parsed as a GUID, so
                                    // either a Guid or GUID-formatted text works; anything else
                                    // throws FormatException.
                                    customerProperty.Value.Value = new Guid(_value.ToString());
                                }
                                else
                                {
                                    customerProperty.Value.IsNull = true;
                                    customerProperty.Value.IsNullSpecified = true;
                                    customerProperty.Value.Value = Guid.Empty;
                                }
                                break;

                            case AttributeType.DateTime:
                                CRMService.CrmDateTimeProperty dateTimeProperty = (CRMService.CrmDateTimeProperty)m_property;
                                if (_value != null)
                                {
                                    dateTimeProperty.Value.IsNull = false;
                                    dateTimeProperty.Value.IsNullSpecified = false;
                                    // This is an unboxing cast, so the value must be a DateTime; a
                                    // date string throws InvalidCastException. The "s" pattern
                                    // writes the value as yyyy-MM-ddTHH:mm:ss with no offset.
                                    dateTimeProperty.Value.Value = ((DateTime)_value).ToString("s");
                                }
                                else
                                {
                                    dateTimeProperty.Value.IsNull = true;
                                    dateTimeProperty.Value.IsNullSpecified = true;
                                    dateTimeProperty.Value.Value = null;
                                }
                                break;

                            case AttributeType.Decimal:
                                CRMService.CrmDecimalProperty decimalProperty = (CRMService.CrmDecimalProperty)m_property;
                                if (_value != null)
                                {
                                    decimalProperty.Value.IsNull = false;
                                    decimalProperty.Value.IsNullSpecified = false;
                                    // Convert.ToDecimal accepts numbers and numeric strings parsed
                                    // in the current culture.
                                    decimalProperty.Value.Value = Convert.ToDecimal(_value);
                                }
                                else
                                {
                                    decimalProperty.Value.IsNull = true;
                                    decimalProperty.Value.IsNullSpecified = true;
                                    decimalProperty.Value.Value = Decimal.Zero;
                                }
                                break;

                            case AttributeType.Float:
                                CRMService.CrmFloatProperty floatProperty = (CRMService.CrmFloatProperty)m_property;
                                if (_value != null)
                                {
                                    floatProperty.Value.IsNull = false;
                                    floatProperty.Value.IsNullSpecified = false;
                                    floatProperty.Value.Value = Convert.ToDouble(_value);
                                }
                                else
                                {
                                    floatProperty.Value.IsNull = true;
                                    floatProperty.Value.IsNullSpecified = true;
                                    floatProperty.Value.Value = 0d;
                                }
                                break;

                            case AttributeType.Integer:
                                CRMService.CrmNumberProperty numberProperty = (CRMService.CrmNumberProperty)m_property;
                                if (_value != null)
                                {
                                    numberProperty.Value.IsNull = false;
                                    numberProperty.Value.IsNullSpecified = false;
                                    // Convert.ToInt32 rounds fractional input to the nearest even
                                    // integer, so 2.5 becomes 2 and 3.5 becomes 4. Values outside
                                    // the Int32 range throw OverflowException.
                                    numberProperty.Value.Value = Convert.ToInt32(_value);
                                }
                                else
                                {
                                    numberProperty.Value.IsNull = true;
                                    numberProperty.Value.IsNullSpecified = true;
                                    numberProperty.Value.Value = 0;
                                }
                                break;

                            case AttributeType.Lookup:
                                CRMService.LookupProperty lookupProperty = (CRMService.LookupProperty)m_property;
                                if (_value != null)
                                {
                                    lookupProperty.Value.IsNull = false;
                                    lookupProperty.Value.IsNullSpecified = false;
                                    // This is the same GUID parsing as the Customer case, applied
                                    // to the lookup id.
                                    lookupProperty.Value.Value = new Guid(_value.ToString());
                                }
                                else
                                {
                                    lookupProperty.Value.IsNull = true;
                                    lookupProperty.Value.IsNullSpecified = true;
                                    lookupProperty.Value.Value = Guid.Empty;
                                }
                                break;

                            case AttributeType.Memo:
                                CRMService.StringProperty stringProperty = (CRMService.StringProperty)m_property;
                                if (_value == null)
                                {
                                    // Null is replaced in _value itself, so afterwards the getter
                                    // returns an empty string instead of null.
                                    _value = string.Empty;
                                }
                                stringProperty.Value = Convert.ToString(_value);
                                break;

                            case AttributeType.Money:
                                CRMService.CrmMoneyProperty moneyProperty = (CRMService.CrmMoneyProperty)m_property;
                                if (_value != null)
                                {
                                    moneyProperty.Value.IsNull = false;
                                    moneyProperty.Value.IsNullSpecified = false;
                                    // Money is converted exactly like Decimal, then wrapped in the
                                    // money value class.
                                    moneyProperty.Value.Value = Convert.ToDecimal(_value);
                                }
                                else
                                {
                                    moneyProperty.Value.IsNull = true;
                                    moneyProperty.Value.IsNullSpecified = true;
                                    moneyProperty.Value.Value = Decimal.Zero;
                                }
                                break;

                            case AttributeType.Owner:
                                CRMService.OwnerProperty prop10 = (CRMService.OwnerProperty)m_property;
                                if (_value != null)
                                {
                                    prop10.Value.IsNull = false;
                                    prop10.Value.IsNullSpecified = false;
                                    // The owner id is parsed from the value's text, exactly as for
                                    // Customer and Lookup.
                                    prop10.Value.Value = new Guid(_value.ToString());
                                }
                                else
                                {
                                    prop10.Value.IsNull = true;
                                    prop10.Value.IsNullSpecified = true;
                                    prop10.Value.Value = Guid.Empty;
                                }
                                break;

                            case AttributeType.PartyList:
                                (m_property as CRMService.DynamicEntityArrayProperty).Value = _GetPartyList();
                                break;

                            case AttributeType.Picklist:
                                // The branch must match the class SetType chose for this same
                                // name.
                                if (!Name.Equals("objecttypecode", StringComparison.OrdinalIgnoreCase))
                                {
                                    CRMService.PicklistProperty prop11 = (CRMService.PicklistProperty)m_property;

                                    if (_value == null)
                                    {
                                        prop11.Value.IsNull = true;
                                        prop11.Value.IsNullSpecified = true;
                                        prop11.Value.Value = 0;
                                    }
                                    else
                                    {
                                        prop11.Value.IsNull = false;
                                        prop11.Value.IsNullSpecified = false;
                                        // The text is kept as the option name first. For example,
                                        // "3" parses, so Value becomes 3 and name is cleared.
                                        // "Red" does not parse, so name stays "Red" and Value
                                        // keeps whatever an earlier set left there.
                                        prop11.Value.name = _value.ToString();

                                        int integerValue = 0;

                                        if (int.TryParse(prop11.Value.name, out integerValue))
                                        {
                                            prop11.Value.name = string.Empty;
                                            prop11.Value.Value = integerValue;
                                        }
                                    }
                                }
                                else
                                {
                                    CRMService.EntityNameReferenceProperty prop13 = (CRMService.EntityNameReferenceProperty)m_property;

                                    if (_value != null)
                                    {
                                        prop13.Value.IsNull = false;
                                        prop13.Value.IsNullSpecified = false;
                                        // The value's text is stored as the referenced entity
                                        // name.
                                        prop13.Value.Value = _value.ToString();
                                    }
                                    else
                                    {
                                        prop13.Value.IsNull = true;
                                        prop13.Value.IsNullSpecified = true;
                                        prop13.Value.Value = null;
                                    }
                                }
                                break;

                            case AttributeType.PrimaryKey:
                                CRMService.KeyProperty prop12 = (CRMService.KeyProperty)m_property;
                                // Null becomes Guid.Empty, and non-null text must parse as a GUID.
                                prop12.Value.Value = (_value != null) ? new Guid(_value.ToString()) : Guid.Empty;
                                break;

                            case AttributeType.State:
                                CRMService.StateProperty prop14 = (CRMService.StateProperty)m_property;
                                if (_value == null)
                                {
                                    // As with Memo, null is replaced with an empty string in the
                                    // stored value as well.
                                    _value = string.Empty;
                                }
                                prop14.Value = Convert.ToString(_value);
                                break;

                            case AttributeType.Status:
                                CRMService.StatusProperty prop15 = (CRMService.StatusProperty)m_property;
                                if (_value != null)
                                {
                                    prop15.Value.IsNull = false;
                                    prop15.Value.IsNullSpecified = false;
                                    // Status converts to Int32 with the same rounding and overflow
                                    // rules as Integer.
                                    prop15.Value.Value = Convert.ToInt32(_value);
                                }
                                else
                                {
                                    prop15.Value.IsNull = true;
                                    prop15.Value.IsNullSpecified = true;
                                    prop15.Value.Value = 0;
                                }
                                break;

                            case AttributeType.String:
                                CRMService.StringProperty prop16 = (CRMService.StringProperty)m_property;
                                if (_value == null)
                                {
                                    // Null is replaced with an empty string, which the getter then
                                    // returns.
                                    _value = string.Empty;
                                }
                                prop16.Value = Convert.ToString(_value);
                                break;

                            case AttributeType.UniqueIdentifier:
                                CRMService.UniqueIdentifierProperty prop17 = (CRMService.UniqueIdentifierProperty)m_property;
                                if (_value != null)
                                {
                                    prop17.Value.IsNull = false;
                                    prop17.Value.IsNullSpecified = false;
                                    // The value is parsed from its text just as in the other
                                    // GUID-based cases.
                                    prop17.Value.Value = new Guid(_value.ToString());
                                }
                                else
                                {
                                    prop17.Value.IsNull = true;
                                    prop17.Value.IsNullSpecified = true;
                                    prop17.Value.Value = Guid.Empty;
                                }
                                break;
                        }
                    }
                }
            }

            #endregion
        }

        #endregion

        #region Members

        /// <summary>
        /// The name of this entity.
        /// </summary>
        private string _name;

        /// <summary>
        /// The primary key of this entity.
        /// </summary>
        private string _primaryKey;

        /// <summary>
        /// Maps the names of the entity properties to the actual property object.
        /// </summary>
        private Hashtable _nameToProp = new Hashtable();

        /// <summary>
        /// An index of entity properties. Sequential.
        /// </summary>
        private ArrayList _props = new ArrayList();

        #endregion

        #region Construction and Destruction

        /// <summary>
        /// Constructor
        /// </summary>
        public DynamicsEntity(string name)
        {
            //set the member
            _name = name;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Determines whether or not a property exist.
        /// </summary>
        /// <param name="property">The name of the property to check.</param>
        /// <returns>Returns whether or not a property exist.</returns>
        public bool DoesPropertyExist(string property)
        {
            // The Hashtable uses default string equality, so names are case-sensitive: "Name" and
            // "name" are different properties. A null name throws ArgumentNullException.
            return _nameToProp.Contains(property);
        }

        /// <summary>
        /// Adds a new property.
        /// </summary>
        /// <param name="name">The name of the property.</param>
        /// <param name="attributeType">The type of the attribute.</param>
        /// <param name="reference">If the type is a customer or lookup use this otherwise it can be null.</param>
        /// <returns>Returns the index of the new property.</returns>
        public int AddEntityProperty(string name, int attributeType, string reference)
        {
            //create a new entity
            EntityProperty prop = new EntityProperty()
            {
                Name = name,
            };

            //init the property
            prop.SetType((AttributeType)attributeType, reference);

            //record it.
            _nameToProp[name] = prop;

            //add it.
            return _props.Add(prop);
        }

        /// <summary>
        /// Creates the schema for an entity based on the set of attributes it has had added.
        /// </summary>
        /// <returns>Microsoft Dynamics CRM dynamic entity that can be used to create this entity.</returns>
        public object CreateEntityWithProperties(string primaryKeyToIgnore
            )
        {
            //Create the entity.
            CRMService.DynamicEntity ent = new CRMService.DynamicEntity()
            {
                Name = this._name,
            };

            //create a list of properties
            ArrayList propList = new ArrayList();

            //iterate thought each one.
            foreach (EntityProperty val in _props)
            {
                // A null or empty name excludes nothing here. Otherwise the property whose name
                // matches, ignoring case, is left out.
                if (string.IsNullOrEmpty(primaryKeyToIgnore) 
                    || !val.Name.Equals(primaryKeyToIgnore, StringComparison.OrdinalIgnoreCase))
                {
                    // statecode and statuscode, in any letter case, are always left out of the
                    // built entity, whatever their type.
                    if (!val.Name.Equals("statecode", StringComparison.OrdinalIgnoreCase)
                        && !val.Name.Equals("statuscode", StringComparison.OrdinalIgnoreCase))
                    {
                        //Add the property to the list.
                        propList.Add(val.RawProperty);
                    }
                }
            }

            //set the list of properties
            ent.Properties = (CRMService.Property[])propList.ToArray(typeof(CRMService.Property));

            //return the entity
            return ent;
        }

        /// <summary>
        /// Creates a new copy of this entity with the same schema.
        /// </summary>
        /// <returns>Returns a new entity that has the same schema and values.</returns>
        public IDynamicsEntity Clone()
        {
            // The copy keeps the entity name but not PrimaryKey.
            DynamicsEntity ret = new DynamicsEntity(Name);

            //clone the properties
            foreach (EntityProperty prop in _props)
            {
                // Properties are re-added in their original order, so each index in the copy
                // matches the source.
                int index = ret.AddEntityProperty(prop.Name, (int)prop.GetAttributeType(), prop.GetReferenceValue());

                // The copy receives the same value reference and converts it again, so the copy
                // gets new raw objects. Properties never set stay in their initial null state,
                // because setting null is skipped.
                ret.SetEntityPropertyValue(index, prop.Value);
            }

            // The source and the copy share no raw property objects.
            return ret;
        }

        /// <summary>
        /// Gets the count of entity properties that exist for this entity.
        /// </summary>
        /// <returns>The count of entity properties.</returns>
        public int GetEntityPropertiesCount()
        {
            // Duplicate names are counted once for each time they were added, because the list
            // keeps every entry.
            return _props.Count;
        }

        /// <summary>
        /// Gets the entity property value.
        /// </summary>
        /// <param name="index">The zero-based index of the property.</param>
        /// <returns>The value of the property.</returns>
        public Object GetEntityPropertyValue(int index)
        {
            // An index outside 0 to Count-1 makes ArrayList throw ArgumentOutOfRangeException.
            return (_props[index] as EntityProperty).Value;
        }

        /// <summary>
        /// Gets the entity property value.
        /// </summary>
        /// <param name="name">The name of the property.</param>
        /// <returns>The value of the property.</returns>
        public object GetEntityPropertyValue(string name)
        {
            // An unknown name returns null, the same result as an existing property whose value is
            // null.
            object ret = null;

            if (_nameToProp.Contains(name))
            {
                // When a name was added more than once, the hashtable holds the latest entry, so
                // that entry is the one read.
                ret = (_nameToProp[name] as EntityProperty).Value;
            }

            return ret;
        }

        /// <summary>
        /// Gets an array of properties that are considered to be the primary keys.
        /// </summary>
        /// <returns>Gets the primary key properties.</returns>
        public string[] GetPrimaryKeyProperties()
        {
            // Names are returned in the order they were added. The result is empty when no
            // PrimaryKey-typed property exists, and it does not depend on the PrimaryKey member.
            List<string> ret = new List<string>();

            //get only primary key properties.
            foreach (EntityProperty prop in _props)
            {
                // Only the declared attribute type decides membership, not the property name.
                if (prop.GetAttributeType() == AttributeType.PrimaryKey)
                {
                    // Names keep the exact spelling given to AddEntityProperty.
                    ret.Add(prop.Name);
                }
            }

            // A new array is built on each call, so changing it does not affect this entity.
            return ret.ToArray();
        }

        /// <summary>
        /// Sets an entity property value.
        /// </summary>
        /// <param name="index">The index of the property to set.</param>
        /// <param name="value">The value to set.</param>
        public void SetEntityPropertyValue(int index, Object value)
        {
            // A bad index throws here, before the try, so that error is not rewrapped.
            EntityProperty prop = (_props[index] as EntityProperty);

            // Every conversion error from the Value setter passes through this block.
            try
            {
                // This assigns through the setter, which converts the value and updates the raw
                // property.
                prop.Value = value;
            }
            catch (Exception ex)
            {
                // The message includes the attribute name, the value's text and the original
                // message. The original exception is not attached, so callers see only a general
                // Exception.
                throw new Exception(string.Format("Could not set attribute '{0}' with value of '{1}'. Error was: {2}.", prop.Name, value, ex.Message));
            }
        }

        /// <summary>
        /// Sets an entity property value.
        /// </summary>
        /// <param name="name">The name of the property to set.</param>
        /// <param name="value">The value to set.</param>
        public void SetEntityPropertyValue(string name, Object value)
        {
            // An unknown name is ignored without any error, unlike the index overload, which
            // throws.
            if (_nameToProp.Contains(name))
            {
                // With duplicate names, the hashtable entry is the one most recently added.
                EntityProperty prop = (_nameToProp[name] as EntityProperty);
                try
                {
                    // Conversion happens in the setter, and failures become the formatted
                    // exception below.
                    prop.Value = value;
                }
                catch (Exception ex)
                {
                    // Uses the same message format as the index overload, so the failing attribute
                    // is named either way.
                    throw new Exception(string.Format("Could not set attribute '{0}' with value of '{1}'. Error was: {2}.", prop.Name, value, ex.Message));
                }
            }
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the name of the entity.
        /// </summary>
        public string Name
        {
            get
            {
                // Set only in the constructor, and used as the entity name when the entity is
                // built.
                return _name;
            }
        }

        /// <summary>
        /// Gets or sets the primary key.
        /// </summary>
        public String PrimaryKey
        {
            get
            {
                // Only stored and returned. Nothing else in this class reads it, and Clone does
                // not copy it.
                return _primaryKey;
            }
            set
            {
                // Any string, including null, is accepted without checks.
                _primaryKey = value;
            }
        }

        #endregion
    }
}
