/*
 * Holds one user-defined key/value filter pair and checks that its key does not collide with a
 * fixed table of reserved filter names, each mapped to a localized description string. The Key and
 * Value setters store new text and notify only when it differs. IsValid and ValidationMessage
 * change only through Validate, which callers must invoke after editing Key, because nothing
 * re-runs it automatically. Until the first Validate call IsValid is false and ValidationMessage
 * is null. GetReservedKeys exposes the same shared table for listing.
 */
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;
using System.Globalization;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Schema
{
    /// <summary>
    /// A key value pair that can be used when filtering datasets
    /// </summary>
    public class TestSuiteCustomKey : Contracts.Core.ITestSuiteCustomKey
    {
        #region Members

        /// <summary>
        /// Each name constant is the string sent with the change notification for its property, so
        /// it must match that property's name exactly for listeners keyed on the name.
        /// </summary>
        private const string KeyPropertyName = "Key";
        private string _key;
        private const string ValuePropertyName = "Value";
        private string _value;
        private const string IsValidPropertyName = "IsValid";
        private bool _isValid;
        private const string ValidationMessagePropertyName = "ValidationMessage";
        private string _validationMessage;

        #endregion // Members

        #region Construction

        /// <summary>
        /// Leaves every field at its default: null Key and Value, IsValid false and a null message.
        /// </summary>
        public TestSuiteCustomKey()
        {
        }

        /// <summary>
        /// Assigns through the property setters, so their change notifications fire here too,
        /// before any caller can have subscribed.
        /// </summary>
        public TestSuiteCustomKey(string key, string value)
        {
            Key = key;
            Value = value;
        }

        #endregion // Construction

        #region Reserved filters

        /// <summary>
        /// Filters that are used only be LegiTest
        /// </summary>
        static readonly IDictionary<string, string> ReservedKeys = new Dictionary<string, string>
        {
            { "Id", Strings.TestSuiteCustomKey_ReservedCustomKeys__305 },
            { "ParentId", Strings.TestSuiteCustomKey_ReservedCustomKeys__null },
            { "StartTime", Strings.TestSuiteCustomKey_ReservedCustomKeys__7_15_2015_5_05_03_PM },
            { "EndTime", Strings.TestSuiteCustomKey_ReservedCustomKeys__7_15_2015_5_07_42_PM },
            { "RunTimeInSeconds", Strings.TestSuiteCustomKey_ReservedCustomKeys__159_02 },
            { "TestObjectStatus", Strings.TestSuiteCustomKey_ReservedCustomKeys_Failed },
            { "TestObjectId", Strings.TestSuiteCustomKey_ReservedCustomKeys__42 },
            { "TestObjectUniqueId", Strings.TestSuiteCustomKey_ReservedCustomKeys_d91ad7a2_738d_4b64_896a_e48b6a279afc },
            { "TestObjectName", Strings.TestSuiteCustomKey_ReservedCustomKeys_Demo_Data_Testing_Assembly },
            { "TestObjectType", Strings.TestSuiteCustomKey_ReservedCustomKeys_Assembly },
            { "TestStepType", Strings.TestSuiteCustomKey_ReservedCustomKeys_None },
            { "TestSuiteRevision", Strings.TestSuiteCustomKey_ReservedCustomKeys__7 },
            { "MachineName", Strings.TestSuiteCustomKey_ReservedCustomKeys_WC_DEV_BILL_002},
            { "TestAssemblyVersion", Strings.TestSuiteCustomKey_ReservedKeys__1_0_104_20214},
            { "OSVersion", Strings.TestSuiteCustomKey_ReservedCustomKeys_Microsoft_Windows_10 },
            { "UserName", Strings.TestSuiteCustomKey_ReservedCustomKeys_BLumbergh },
            { "UserDomain", Strings.TestSuiteCustomKey_ReservedCustomKeys_WigitechCorp },
            { "EventName", Strings.TestSuiteCustomKey_ReservedCustomKeys_LegiTest_Failed },
            { "Timestamp", Strings.TestSuiteCustomKey_ReservedCustomKeys__7_15_2015_5_07_42_PM },
            { "WorkbenchServerAddress", Strings.TestSuiteCustomKey_ReservedCustomKeys_http___wigitechcorp_workbenchserver_ }
        };

        #endregion // Reserved filters

        #region Properties

        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Gets or sets the key.
        /// </summary>
        public string Key
        {
            get { return _key; }
            set
            {
                // Ordinal, case-sensitive comparison: changing "id" to "Id" counts as a change and
                // notifies, while assigning the same string again does nothing.
                if (_key == value)
                {
                    return;
                }
                _key = value;
                // Notification only; the key is not rechecked against the reserved table here, so
                // IsValid can go stale until Validate is called.
                PropertyChanged.Raise(this, KeyPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        public string Value
        {
            get { return _value; }
            set
            {
                // Same guard as Key; Validate never examines Value, so any text, including null,
                // is accepted.
                if (_value == value)
                {
                    return;
                }
                _value = value;
                PropertyChanged.Raise(this, ValuePropertyName);
            }
        }
        
        /// <summary>
        /// Gets or sets a value indicating whether this instance is valid.
        /// </summary>
        public bool IsValid
        {
            get
            {
                return _isValid;
            }

            // Private setter: outside code sees the result of Validate but cannot set it directly.
            private set
            {
                // Skips the notification when Validate reaches the same verdict twice, so
                // revalidating an unchanged key stays silent.
                if (_isValid == value)
                {
                    return;
                }

                _isValid = value;
                PropertyChanged.Raise(this, IsValidPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the validation message.
        /// </summary>
        public string ValidationMessage
        {
            get
            {
                return _validationMessage;
            }
            private set
            {
                if (_validationMessage == value)
                {
                    return;
                }

                _validationMessage = value;
                PropertyChanged.Raise(this, ValidationMessagePropertyName);
            }
        }

        #endregion // Properties

        /// <summary>
        /// Determines if the set of keys in is a valid state
        /// </summary>
        public void Validate()
        {
            // Case-insensitive search over the reserved names; for Key "machinename" it finds
            // "MachineName". A null Key matches nothing, because the string comparison returns
            // false for a null argument, so a null key passes as valid.
            var conflictingKey = ReservedKeys.Keys.FirstOrDefault(x => x.Equals(Key, System.StringComparison.OrdinalIgnoreCase));
            if (conflictingKey != null)
            {
                IsValid = false;
                // The message uses the reserved table's own spelling, for example "MachineName"
                // rather than the user's "machinename".
                ValidationMessage = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.TestSuiteCustomKey_Validate_Key_conflicts_with_reserved_filter_key___0__, conflictingKey);
                return;
            }

            // After a passing check the message is an empty string, not null, so a key that was
            // never validated (null message) can be told apart from one that passed.
            IsValid = true;
            ValidationMessage = string.Empty;
        }

        /// <summary>
        /// Gets LegiTest reserved keys
        /// </summary>
        /// <returns>A dictionary of keys and descriptions</returns>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Not appropriate here.")]
        public static IEnumerable<KeyValuePair<string, string>> GetReservedKeys()
        {
            // Returns the static table itself, typed as a sequence of name/description pairs, so
            // every instance and caller share it.
            return ReservedKeys;
        }
    }
}
