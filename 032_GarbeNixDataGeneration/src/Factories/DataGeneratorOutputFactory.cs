using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Composition;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.DefaultDataGenerator.Settings;

namespace GarbeNix.DataGeneration.Factories
{
    /// <summary>
    /// A composable factory type that handles the various generator output types that are made available.
    /// </summary>
    /// <remarks>
    /// The generator output types are handled by an imported set of <see cref="IDataGeneratorOutput"/> values.
    /// </remarks>
    [SuppressMessage("Microsoft.Design", "CA1052:StaticHolderTypesShouldBeSealed",
        Justification = "False positive. Can't inherit as a static and there's a private instance constructor.")]
    public class DataGeneratorOutputFactory : ComposableFactory<IDataGeneratorOutput>
    {
        /// <summary>
        /// Same lazy, locked singleton pattern as the generator factory, kept apart so outputs and
        /// output settings import separately.
        /// </summary>
        private static readonly object Lock = new object();
        private static DataGeneratorOutputFactory _instance;

        /// <summary>
        /// Prevents a default instance of the <see cref="DataGeneratorOutputFactory"/> class from being created.
        /// </summary>
        private DataGeneratorOutputFactory()
        {
        }

        private static DataGeneratorOutputFactory Instance
        {
            get
            {
                lock (Lock)
                {
                    return _instance ?? (_instance = new DataGeneratorOutputFactory());
                }
            }
        }

        /// <summary>
        /// Gets the imported Data Generator Output entries from this instance.
        /// </summary>
        /// <value>The entries.</value>
        private static IEnumerable<IDataGeneratorOutput> DataGeneratorOutputs
        {
            // A null Entries means nothing was imported; lookups then find nothing and return null
            // instead of throwing.
            get { return Instance.Entries ?? Enumerable.Empty<IDataGeneratorOutput>(); }
        }

        /// <summary>
        /// Creates the generator output from an <see cref="XElement" />.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <returns><c>null</c> if no matching generator output could be created; otherwise, an <see cref="IDataGeneratorOutput" />.</returns>
        public static IDataGeneratorOutput CreateGeneratorOutputFromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // This stays null unless the Id child attribute parses as a Guid and matches an
            // imported output.
            IDataGeneratorOutput output = null;

            // First find the output id within the settings.
            element.ParseChildAttribute("Id", XAttributeParsers.Guid(id =>
            {
                var dataGeneratorOutput = DataGeneratorOutputs.FirstOrDefault(x => x.Id == id);
                if (dataGeneratorOutput != null)
                {
                    // The imported output is cloned so the XML fills a separate copy; the "as"
                    // cast leaves output null if the clone is not an IDataGeneratorOutput.
                    output = dataGeneratorOutput.Clone() as IDataGeneratorOutput;
                }
            }));

            // Without a matching Id the rest of the element is ignored and null is returned.
            if (output != null)
            {
                // Now pass the element to the output to handle the rest of it.
                output.FromXElement(element);
            }

            return output;
        }
    }

    /// <summary>
    /// A composable factory type that handles the various generator output settings types that are made available.
    /// </summary>
    /// <remarks>
    /// The generator output settings types are handled by an imported set of <see cref="IDataGeneratorOutputSettings"/>
    /// values.
    /// </remarks>
    [SuppressMessage("Microsoft.Design", "CA1052:StaticHolderTypesShouldBeSealed",
        Justification = "False positive. Can't inherit as a static and there's a private instance constructor.")]
    public class DataGeneratorOutputSettingsFactory : ComposableFactory<IDataGeneratorOutputSettings>
    {
        private static readonly object Lock = new object();
        private static DataGeneratorOutputSettingsFactory _instance;

        /// <summary>
        /// Prevents a default instance of the <see cref="DataGeneratorOutputSettingsFactory"/> class from being created.
        /// </summary>
        private DataGeneratorOutputSettingsFactory()
        {
        }

        private static DataGeneratorOutputSettingsFactory Instance
        {
            get
            {
                lock (Lock)
                {
                    return _instance ?? (_instance = new DataGeneratorOutputSettingsFactory());
                }
            }
        }

        /// <summary>
        /// Gets the imported data generator output settings entries from this instance.
        /// </summary>
        /// <value>The entries.</value>
        private static IEnumerable<IDataGeneratorOutputSettings> DataGeneratorOutputs
        {
            get { return Instance.Entries ?? Enumerable.Empty<IDataGeneratorOutputSettings>(); }
        }

        /// <summary>
        /// Creates the generator output settings from an <see cref="XElement" />.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <returns><c>null</c> if an <see cref="IDataGeneratorOutputSettings" /> could not be deserialized; otherwise, an <see cref="IDataGeneratorOutputSettings" />.</returns>
        public static IDataGeneratorOutputSettings CreateGeneratorOutputSettingsFromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // This stays null unless the Id child attribute parses as a Guid and matches an
            // imported settings type.
            IDataGeneratorOutputSettings settings = null;

            // First find the output id within the settings.
            element.ParseChildAttribute("Id", XAttributeParsers.Guid(id =>
            {
                var dataGeneratorOutput = DataGeneratorOutputs.FirstOrDefault(x => x.Id == id);
                if (dataGeneratorOutput != null)
                {
                    // The imported settings prototype is cloned so each deserialization gets its
                    // own copy and the shared entry keeps its defaults.
                    settings = dataGeneratorOutput.Clone() as IDataGeneratorOutputSettings;
                }
            }));

            // If no settings matched, the element's other content is never read.
            if (settings != null)
            {
                // Now pass the element to the output to handle the rest of it.
                settings.FromXElement(element);
            }

            return settings;
        }

        /// <summary>
        /// Creates the output settings from the given type.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <returns>The default settings for the given type.</returns>
        internal static IDataGeneratorOutputSettings CreateOutputSettings(Type type)
        {
            #region String

            // Types are matched exactly with ==, so subclasses and unlisted types such as uint,
            // sbyte or TimeSpan fall through to null.
            if (type == typeof(string))
            {
                return new StringSettings();
            }

            #endregion

            #region Numeric (Nullable)

            // Nullable and non-nullable forms are distinct Type objects, so each needs its own
            // branch; int? never matches the int branch.
            if (type == typeof(int?))
            {
                return new NullableIntSettings();
            }

            if (type == typeof(double?))
            {
                return new NullableDoubleSettings();
            }

            if (type == typeof(decimal?))
            {
                return new NullableDecimalSettings();
            }

            if (type == typeof(long?))
            {
                return new NullableLongSettings();
            }

            if (type == typeof(short?))
            {
                return new NullableShortSettings();
            }

            if (type == typeof(float?))
            {
                return new NullableFloatSettings();
            }

            if (type == typeof(byte?))
            {
                return new NullableByteSettings();
            }

            #endregion

            #region Numeric (Non-Nullable)

            if (type == typeof(int))
            {
                return new IntSettings();
            }

            if (type == typeof(double))
            {
                return new DoubleSettings();
            }

            if (type == typeof(long))
            {
                return new LongSettings();
            }

            if (type == typeof(short))
            {
                return new ShortSettings();
            }

            if (type == typeof(decimal))
            {
                return new DecimalSettings();
            }

            if (type == typeof(float))
            {
                return new FloatSettings();
            }

            if (type == typeof(byte))
            {
                return new ByteSettings();
            }

            #endregion

            #region Bool (Nullable)

            if (type == typeof(bool?))
            {
                return new NullableBoolSettings();
            }

            #endregion

            #region Bool (Non-Nullable)

            if (type == typeof(bool))
            {
                return new BoolSettings();
            }

            #endregion

            #region Character (Nullable)

            if (type == typeof(char?))
            {
                return new NullableCharSettings();
            }

            #endregion

            #region Character (Non-Nullable)

            if (type == typeof(char))
            {
                return new CharSettings();
            }

            #endregion

            #region DateTime (Nullable)

            if (type == typeof(DateTime?))
            {
                return new NullableDateTimeSettings();
            }

            #endregion

            #region DateTime (Non-Nullable)

            if (type == typeof(DateTime))
            {
                return new DateTimeSettings();
            }

            #endregion

            #region Guid (Nullable)

            if (type == typeof(Guid?))
            {
                return new NullableGuidSettings();
            }

            #endregion

            #region Guid (Non-Nullable)

            if (type == typeof(Guid))
            {
                return new GuidSettings();
            }

            #endregion

            #region Custom

            // The custom ASCII wrappers get their own settings because they are classes and would
            // not match string or char.
            if (type == typeof(CustomDataTypes.AsciiChar))
            {
                return new AsciiCharSettings();
            }

            if (type == typeof(CustomDataTypes.AsciiString))
            {
                return new AsciiStringSettings();
            }

            #endregion

            // Callers get null for any type with no default settings and must handle it.
            return null;
        }

        /// <summary>
        /// Gets an <see cref="IDataGeneratorOutputSettings"/> from XElements.
        /// </summary>
        /// <param name="elements">The XElements. Should have one child matching a known <see cref="IDataGeneratorOutputSettings"/> type.</param>
        /// <returns>The created <see cref="IDataGeneratorOutputSettings"/> or <c>null</c>, if one could not be generated. </returns>
        public static IDataGeneratorOutputSettings GetSettingsFromXElement(IEnumerable<XElement> elements)
        {
            // A null sequence throws, while an empty one just gives null from FirstOrDefault.
            if (elements == null)
            {
                throw new ArgumentNullException("elements");
            }

            // This judicious use of Select will only execute the X Element creation while iterating.
            // Effectively, FirstOrDefault will only call the Select until the condition is satisfied.
            return
                elements.Select(CreateGeneratorOutputSettingsFromXElement)
                    .FirstOrDefault(settings => settings != null);
        }
    }
}
