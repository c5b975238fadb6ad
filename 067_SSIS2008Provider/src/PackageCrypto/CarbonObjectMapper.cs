/*
 * Converts SSIS runtime objects and X509 certificates into property-bag objects whose named
 * properties copy values from the source, mostly as strings, numbers or booleans. Each method
 * stands alone: it builds one result object, either through SsisTaskCatalog.CreateCarbonObject or
 * directly with a fixed name and the source's runtime type, and then fills its property set. Enum
 * values are stored as their name text together with their type. A few mappers add child objects:
 * event parameters become one child each, and selected log providers become a child tree. The
 * class keeps no state, so the mappers can be called in any order.
 */
using System.Globalization;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.CarbonFramework;
using App;
using GarbeNix.Common.Providers.Ssis2017;

namespace PackageCrypto
{
    internal static class CarbonObjectMapper
    {
        public static ICarbonObject MapCertificate(X509Certificate x509Certificate)
        {
            if (x509Certificate == null)
                return null;

            // The object gets the fixed name "X509Certificate" and the certificate's runtime type.
            // Its properties hold the string forms that the certificate getters return.
            CarbonObject carbonObject = new CarbonObject("X509Certificate", x509Certificate.GetType());

            ICarbonPropertySet carbonProperties = carbonObject.Properties;
            carbonProperties.Set("CertHash", x509Certificate.GetCertHashString());
            carbonProperties.Set("EffectiveDate", x509Certificate.GetEffectiveDateString());
            carbonProperties.Set("ExpirationDate", x509Certificate.GetExpirationDateString());
            carbonProperties.Set("KeyAlgorithm", x509Certificate.GetKeyAlgorithm());
            carbonProperties.Set("KeyAlgorithmParameters", x509Certificate.GetKeyAlgorithmParametersString());
            carbonProperties.Set("PublicKey", x509Certificate.GetPublicKeyString());
            carbonProperties.Set("SerialNumber", x509Certificate.GetSerialNumberString());

            carbonProperties.Set("Issuer", x509Certificate.Issuer);
            carbonProperties.Set("Subject", x509Certificate.Subject);
            
            return carbonObject;
        }

        public static ICarbonObject MapConfiguration(Configuration configuration)
        {
            if (configuration == null)
                return null;

            ICarbonObject carbonObject = SsisTaskCatalog.CreateCarbonObject(configuration);

            ICarbonPropertySet carbonProperties = carbonObject.Properties;
            carbonProperties.Set("ConfigurationString", configuration.ConfigurationString);
            // The property stores the enum member's name as text, tagged with
            // DTSConfigurationType, so a reader knows which enum the text belongs to.
            carbonProperties.Set(new CarbonProperty("ConfigurationType", typeof(DTSConfigurationType), configuration.ConfigurationType.ToString()));
            carbonProperties.Set("CreationName", configuration.CreationName);
            carbonProperties.Set("Description", configuration.Description);
            carbonProperties.Set("ID", configuration.ID);
            carbonProperties.Set("Name", configuration.Name);
            carbonProperties.Set("PackagePath", configuration.PackagePath);

            return carbonObject;
        }

        public static ICarbonObject MapEventInfo(EventInfo configuration)
        {
            if (configuration == null)
                return null;

            ICarbonObject carbonObject = SsisTaskCatalog.CreateCarbonObject(configuration);

            ICarbonPropertySet carbonProperties = carbonObject.Properties;
            carbonProperties.Set("AllowEventHandlers", configuration.AllowEventHandlers);
            carbonProperties.Set("CreationName", configuration.CreationName);
            carbonProperties.Set("Description", configuration.Description);
            carbonProperties.Set("ID", configuration.ID);
            carbonProperties.Set("Name", configuration.Name);
            carbonProperties.Set("ParameterCount", configuration.ParameterCount);

            // This adds one child per parameter, named "Parameter0", "Parameter1" and so on. The
            // names, types and descriptions come from three arrays indexed by the same i, so each
            // array needs at least ParameterCount entries. A count of zero adds no children.
            for (int i = 0; i < configuration.ParameterCount; i++)
            {
                CarbonObject parameter = new CarbonObject("Parameter" + i, "EventInfoParameters");
                parameter.Properties.Set("Name", configuration.ParameterNames[i]);
                // The type code is kept as its member name, so TypeCode.Int32 is stored as
                // "Int32".
                parameter.Properties.Set(new CarbonProperty("TypeCode", typeof(System.TypeCode), configuration.ParameterTypes[i].ToString()));
                parameter.Properties.Set("Description", configuration.ParameterDescriptions[i]);
                carbonObject.Add(parameter);
            }

            return carbonObject;
        }

        public static ICarbonObject MapLogEntryInfo(LogEntryInfo configuration)
        {
            if (configuration == null)
                return null;

            ICarbonObject carbonObject = SsisTaskCatalog.CreateCarbonObject(configuration);
            
            ICarbonPropertySet carbonProperties = carbonObject.Properties;
            carbonProperties.Set("CreationName", configuration.CreationName);
            carbonProperties.Set("Description", configuration.Description);
            // The declared type here is the value's own runtime type rather than a type written in
            // the code.
            carbonProperties.Set(new CarbonProperty("FrequencyHint", configuration.FrequencyHint.GetType(), configuration.FrequencyHint.ToString()));
            carbonProperties.Set("ID", configuration.ID);
            carbonProperties.Set("Name", configuration.Name);
            
            return carbonObject;
        }

        public static ICarbonObject MapLoggingOptions(LoggingOptions configuration, IFilterProvider filters)
        {
            if (configuration == null)
                return null;

            CarbonObject carbonObject = new CarbonObject("LoggingOptions", configuration.GetType());
            // Selected log providers become a "SelectedLogProviders" subtree keyed by provider ID.
            // The IDs are formatted with the invariant culture so the keys do not change with the
            // machine's locale. The filters are passed through to the tree builder, and the
            // subtree is attached only when the builder returns an object.
            carbonObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<LogProvider>(configuration.SelectedLogProviders, "SelectedLogProviders", SsisTaskCatalog.CreateCarbonObject<LogProvider>, logProvider => logProvider.ID.ToString(CultureInfo.InvariantCulture), filters));
            
            ICarbonPropertySet carbonProperties = carbonObject.Properties;
            carbonProperties.Set(new CarbonProperty("EventFilterKind", configuration.EventFilterKind.GetType(), configuration.EventFilterKind.ToString()));
            // Event names are sorted before joining, so the same set gives the same text whatever
            // its stored order. For example, {"OnWarning","OnError"} becomes "OnError,OnWarning".
            // The length check is needed because Aggregate without a seed throws on an empty
            // sequence; an empty filter gives an empty string instead.
            carbonProperties.Set("EventFilter", configuration.EventFilter.Length == 0 ? string.Empty : configuration.EventFilter.OrderBy(x => x).Aggregate((x, y) => x + "," + y));

            return carbonObject;
        }

        public static ICarbonObject MapForEachVariableMapping(ForEachVariableMapping mapping)
        {
            if (mapping == null)
                return null;

            ICarbonObject carbonObject = SsisTaskCatalog.CreateCarbonObject(mapping);

            ICarbonPropertySet carbonProperties = carbonObject.Properties;
            carbonProperties.Set("CreationName", mapping.CreationName);
            carbonProperties.Set("Description", mapping.Description);
            carbonProperties.Set("ID", mapping.ID);
            carbonProperties.Set("Name", mapping.Name);
            carbonProperties.Set("VariableName", mapping.VariableName);
            // A missing index becomes an empty string rather than null, so the padding below
            // always has a string to work on.
            var valueIndex = mapping.ValueIndex == null ? string.Empty : mapping.ValueIndex.ToString();
            carbonProperties.Set("ValueIndex", valueIndex);
            // This left-pads the index with zeros to six characters so text ordering matches
            // numeric ordering. For example, "7" becomes "0000007", and Substring(1) leaves
            // "000006"... more precisely "000007"; "12" becomes "000012", and an empty index gives
            // "000000". A value longer than six characters keeps only its last six.
            carbonProperties.Set("SortableValueIndex", ("000000" + valueIndex).Substring(valueIndex.Length));

            return carbonObject;
        }

        public static ICarbonObject MapExtendedProperty(ExtendedProperty configuration)
        {
            if (configuration == null)
                return null;

            ICarbonObject carbonObject = SsisTaskCatalog.CreateCarbonObject(configuration);

            ICarbonPropertySet carbonProperties = carbonObject.Properties;
            carbonProperties.Set("CreationName", configuration.CreationName);
            carbonProperties.Set("DataType", configuration.DataType);
            carbonProperties.Set("Description", configuration.Description);
            carbonProperties.Set("ID", configuration.ID);
            carbonProperties.Set("Name", configuration.Name);
            carbonProperties.Set("Namespace", configuration.Namespace);
            // A null value is stored as an empty string; any other value is stored as its
            // ToString() text.
            carbonProperties.Set("Value", configuration.Value == null ? string.Empty : configuration.Value.ToString());

            return carbonObject;
        }

        public static ICarbonObject MapPackageUpgradeOptions(PackageUpgradeOptions configuration)
        {
            if (configuration == null)
                return null;

            // The object is named "PackageUpgradeOptions" directly instead of using the catalog
            // factory, and it carries only the two upgrade flags.
            CarbonObject carbonObject = new CarbonObject("PackageUpgradeOptions", configuration.GetType());

            ICarbonPropertySet carbonProperties = carbonObject.Properties;
            carbonProperties.Set("RegeneratePackageID", configuration.RegeneratePackageID);
            carbonProperties.Set("UpgradeConnectionProviders", configuration.UpgradeConnectionProviders);

            return carbonObject;
        }

        public static ICarbonObject MapPrecedenceConstraint(PrecedenceConstraint constraint)
        {
            ICarbonObject carbonObject = SsisTaskCatalog.CreateCarbonObject(constraint);

            ICarbonPropertySet carbonProperties = carbonObject.Properties;
            carbonProperties.Set("CreationName", constraint.CreationName);
            carbonProperties.Set("Description", constraint.Description);
            carbonProperties.SetEnum("EvalOp", constraint.EvalOp);
            carbonProperties.Set("EvaluatesTrue", constraint.EvaluatesTrue);
            carbonProperties.Set("Expression", constraint.Expression);
            carbonProperties.Set("ID", constraint.ID);
            carbonProperties.Set("LogicalAnd", constraint.LogicalAnd);
            carbonProperties.Set("Name", constraint.Name);
            carbonProperties.SetEnum("Value", constraint.Value);

            // The linked executables are recorded by ID, not as nested objects. Each ID property
            // is set only when that executable implements IDTSName; otherwise the property is left
            // out.
            IDTSName executableName = constraint.ConstrainedExecutable as IDTSName;

            if (executableName != null)
            {
                carbonProperties.Set("ConstrainedExecutableID", executableName.ID);
            }

            IDTSName precedenceName = constraint.PrecedenceExecutable as IDTSName;

            if (precedenceName != null)
            {
                carbonProperties.Set("PrecedenceExecutableID", precedenceName.ID);
            }

            return carbonObject;
        }

        public static ICarbonObject MapPropertyExpression(PropertyExpression expression)
        {
            // The object's name and kind are both the literal "Expression". It pairs the target
            // property's name with the expression text that is bound to it.
            CarbonObject carbonObject = new CarbonObject("Expression","Expression");
            ICarbonPropertySet carbonProperties = carbonObject.Properties;
            carbonProperties.Set("Property", expression.Property);
            carbonProperties.Set("Expression", expression.Expression);
            return carbonObject;
        }
    }
}
