/*
 * Turns SSIS runtime objects, and an X509 certificate, into CarbonObject property bags whose
 * values are stored under fixed property names. Each method stands alone and shares no state: it
 * takes one source object, builds or obtains a result object, copies selected members into its
 * Properties and returns it. Some methods create a new CarbonObject named after the source kind.
 * Others start from the object returned by GetDtsNameObject and add properties to it. Most return
 * null for a null input, and enum values are stored as their names together with their enum type.
 */
#region Namespaces
using System;
using System.Globalization;
using System.Linq;
using System.Security.Cryptography.X509Certificates;

using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

using GarbeNix.CarbonFramework;
#endregion

namespace GarbeNix.Common.Providers.Ssis2017
{
  /// <summary>
  /// Convert methods for Carbon Objects utilized in SSIS 2017
  /// </summary>
  internal static class Converters
  {
    /// <summary>
    /// Converts an X509Certificate into an ICarbonObject
    /// </summary>
    /// <param name="certificate">X509Certificate containing information about a certificate</param>
    /// <returns>Populated X509Certificate ICarbonObject</returns>
    public static ICarbonObject X509Certificate(X509Certificate certificate)
    {
      // A null certificate yields null rather than an empty object, so the caller gets no node at
      // all.
      if (certificate == null)
      {
        return null;
      }

      // The type is taken from the runtime object, so a derived certificate class is recorded as
      // itself rather than as the base X509Certificate.
      var result = new CarbonObject("X509Certificate", certificate.GetType());

      ICarbonPropertySet properties = result.Properties;

      // Values are stored as the strings the certificate API returns, so the hash, public key and
      // serial number end up as hexadecimal text, and the dates as formatted date strings rather
      // than DateTime values.
      properties.Set("CertHash", certificate.GetCertHashString());
      properties.Set("EffectiveDate", certificate.GetEffectiveDateString());
      properties.Set("ExpirationDate", certificate.GetExpirationDateString());
      properties.Set("KeyAlgorithm", certificate.GetKeyAlgorithm());
      properties.Set("KeyAlgorithmParameters", certificate.GetKeyAlgorithmParametersString());
      properties.Set("PublicKey", certificate.GetPublicKeyString());
      properties.Set("SerialNumber", certificate.GetSerialNumberString());

      // Issuer and Subject are distinguished-name strings kept exactly as the certificate reports
      // them.
      properties.Set("Issuer", certificate.Issuer);
      properties.Set("Subject", certificate.Subject);

      return result;
    }

    /// <summary>
    /// Converts a Configuration into an ICarbonObject
    /// </summary>
    /// <param name="configuration">Configuration containing information about a configuration</param>
    /// <returns>Populated Configuration ICarbonObject</returns>
    public static ICarbonObject Configuration(Configuration configuration)
    {
      if (configuration == null)
      {
        return null;
      }

      // The result comes from GetDtsNameObject instead of a new CarbonObject, and the properties
      // below are added to that object.
      ICarbonObject result = configuration.GetDtsNameObject();

      ICarbonPropertySet properties = result.Properties;
      properties.Set("ConfigurationString", configuration.ConfigurationString);
      // The enum is stored as its name string paired with typeof(DTSConfigurationType), so a
      // reader of the property knows which enum the name belongs to.
      properties.Set(new CarbonProperty("ConfigurationType", typeof(DTSConfigurationType), configuration.ConfigurationType.ToString()));
      properties.Set("CreationName", configuration.CreationName);
      properties.Set("Description", configuration.Description);
      properties.Set("ID", configuration.ID);
      properties.Set("Name", configuration.Name);
      properties.Set("PackagePath", configuration.PackagePath);

      return result;
    }

    /// <summary>
    /// Converts a PackageUpgradeOptions into an ICarbonObject
    /// </summary>
    /// <param name="packageUpgradeOptions">PackageUpgradeOptions containing information about a packageUpgradeOptions</param>
    /// <returns>Populated PackageUpgradeOptions ICarbonObject</returns>
    public static ICarbonObject PackageUpgradeOptions(PackageUpgradeOptions packageUpgradeOptions)
    {
      if (packageUpgradeOptions == null)
      {
        return null;
      }

      var result = new CarbonObject("PackageUpgradeOptions", packageUpgradeOptions.GetType());

      ICarbonPropertySet properties = result.Properties;
      // Both values are copied as they are from the upgrade options, with no conversion.
      properties.Set("RegeneratePackageID", packageUpgradeOptions.RegeneratePackageID);
      properties.Set("UpgradeConnectionProviders", packageUpgradeOptions.UpgradeConnectionProviders);

      return result;
    }

    /// <summary>
    /// Applies EventInfo information to a CarbonObject
    /// </summary>
    /// <param name="eventInfo">EventInfo containing information about an EventInfo</param>
    /// <returns>Populated EventInfo ICarbonObject</returns>
    public static ICarbonObject EventInfo(EventInfo eventInfo)
    {
      if (eventInfo == null)
      {
        return null;
      }
      // As with Configuration, the event's own name object is the base, and parameters are hung
      // beneath it as children.
      ICarbonObject result = eventInfo.GetDtsNameObject();

      ICarbonPropertySet properties = result.Properties;
      properties.Set("AllowEventHandlers", eventInfo.AllowEventHandlers);
      properties.Set("CreationName", eventInfo.CreationName);
      properties.Set("Description", eventInfo.Description);
      properties.Set("ID", eventInfo.ID);
      properties.Set("Name", eventInfo.Name);
      properties.Set("ParameterCount", eventInfo.ParameterCount);

      // ParameterCount bounds the loop, and index i pairs entries across ParameterNames,
      // ParameterTypes and ParameterDescriptions, so those three arrays are expected to hold at
      // least ParameterCount items in matching order.
      for (int i = 0; i < eventInfo.ParameterCount; i++)
      {
        // Each parameter gets its own object named by its position, e.g. "Parameter0",
        // "Parameter1"; each filled object is added to the result as a child.
        var eventInfoParameter = new CarbonObject("Parameter" + i, "EventInfoParameters");
        eventInfoParameter.Properties.Set("Name", eventInfo.ParameterNames[i]);
        // The TypeCode is stored by name, for example TypeCode.Int32 becomes "Int32", with
        // typeof(TypeCode) recording which enum it is.
        eventInfoParameter.Properties.Set(new CarbonProperty("TypeCode", typeof(TypeCode), eventInfo.ParameterTypes[i].ToString()));
        eventInfoParameter.Properties.Set("Description", eventInfo.ParameterDescriptions[i]);
        result.AddIfNotNull(eventInfoParameter);
      }

      return result;
    }

    /// <summary>
    /// Converts an LogEntryInfo into an ICarbonObject
    /// </summary>
    /// <param name="logEntryInfo">LogEntryInfo containing information about a logEntryInfo</param>
    /// <returns>Populated LogEntryInfo ICarbonObject</returns>
    public static ICarbonObject LogEntryInfo(LogEntryInfo logEntryInfo)
    {
      if (logEntryInfo == null)
      {
        return null;
      }

      ICarbonObject result = logEntryInfo.GetDtsNameObject();

      ICarbonPropertySet properties = result.Properties;
      properties.Set("CreationName", logEntryInfo.CreationName);
      properties.Set("Description", logEntryInfo.Description);
      // Here the property type comes from the value's runtime type instead of a fixed typeof, so
      // it follows whatever enum FrequencyHint actually holds.
      properties.Set(new CarbonProperty("FrequencyHint", logEntryInfo.FrequencyHint.GetType(), logEntryInfo.FrequencyHint.ToString()));
      properties.Set("ID", logEntryInfo.ID);
      properties.Set("Name", logEntryInfo.Name);

      return result;
    }

    /// <summary>
    /// Converts an LoggingOptions into an ICarbonObject
    /// </summary>
    /// <param name="loggingOptions">LoggingOptions containing information about a loggingOptions</param>
    /// <returns>Populated LoggingOptions ICarbonObject</returns>
    public static ICarbonObject LoggingOptions(LoggingOptions loggingOptions, IFilterProvider filterProvider)
    {
      if (loggingOptions == null)
      {
        return null;
      }

      var result = new CarbonObject("LoggingOptions", loggingOptions.GetType());

      // The selected providers become one child named "SelectedLogProviders". Each provider is
      // converted through GetDtsNameObject and keyed by its ID formatted with the invariant
      // culture, so the key text does not depend on the current culture. filterProvider is passed
      // through unchanged.
      result.AddIfNotNull(loggingOptions.SelectedLogProviders.CreateWithChildren<LogProvider>("SelectedLogProviders", x => { return x.GetDtsNameObject(); }, x => { return x.ID.ToString(CultureInfo.InvariantCulture); }, filterProvider));

      ICarbonPropertySet properties = result.Properties;
      properties.Set(new CarbonProperty("EventFilterKind", loggingOptions.EventFilterKind.GetType(), loggingOptions.EventFilterKind.ToString()));
      // The check is needed because Aggregate without a seed throws on an empty sequence, so an
      // empty filter is written as an empty string instead.
      if (loggingOptions.EventFilter.Length > 0)
      {
        // Sorting before joining makes the same set of events produce the same text in any order,
        // for example {"OnWarning","OnError"} becomes "OnError,OnWarning".
        properties.Set("EventFilter", loggingOptions.EventFilter.OrderBy(x => { return x; }).Aggregate((x, y) => { return x + "," + y; }));
      }
      else
      {
        properties.Set("EventFilter", string.Empty);
      }

      return result;
    }

    /// <summary>
    /// Converts a ForEachVariableMapping into an ICarbonObject
    /// </summary>
    /// <param name="forEachVariableMapping">ForEachVariableMapping containing information about a forEachVariableMapping</param>
    /// <returns>Populated ForEachVariableMapping ICarbonObject</returns>
    public static ICarbonObject ForEachVariableMapping(ForEachVariableMapping forEachVariableMapping)
    {
      if (forEachVariableMapping == null)
      {
        return null;
      }

      // The mapping's name object is the base, and the general DTS members are copied onto it
      // first.
      ICarbonObject result = forEachVariableMapping.GetDtsNameObject();

      ICarbonPropertySet properties = result.Properties;
      properties.Set("CreationName", forEachVariableMapping.CreationName);
      properties.Set("Description", forEachVariableMapping.Description);
      properties.Set("ID", forEachVariableMapping.ID);
      properties.Set("Name", forEachVariableMapping.Name);

      properties.Set("VariableName", forEachVariableMapping.VariableName);
      // A null ValueIndex is stored as an empty string, so the padding below always has a string
      // to work with.
      string valueIndex = forEachVariableMapping.ValueIndex != null ? forEachVariableMapping.ValueIndex.ToString() : string.Empty;
      properties.Set("ValueIndex", valueIndex);
      // Left-pads the index to six characters so text sorting matches numeric order. For example,
      // "7" gives "0000007", and Substring(1) leaves "000007". An empty index gives "000000".
      // Without the padding, "10" would sort before "2".
      properties.Set("SortableValueIndex", ("000000" + valueIndex).Substring(valueIndex.Length));

      return result;
    }

    /// <summary>
    /// Converts an ExtendedProperty into an ICarbonObject
    /// </summary>
    /// <param name="extendedProperty">ExtendedProperty containing information about an extendedProperty</param>
    /// <returns>Populated ExtendedProperty ICarbonObject</returns>
    public static ICarbonObject ExtendedProperty(ExtendedProperty extendedProperty)
    {
      if (extendedProperty == null)
      {
        return null;
      }

      // The property's name object is the base, and its own members are added next.
      ICarbonObject result = extendedProperty.GetDtsNameObject();

      ICarbonPropertySet properties = result.Properties;
      properties.Set("CreationName", extendedProperty.CreationName);
      properties.Set("DataType", extendedProperty.DataType);
      properties.Set("Description", extendedProperty.Description);
      properties.Set("ID", extendedProperty.ID);
      properties.Set("Name", extendedProperty.Name);
      properties.Set("Namespace", extendedProperty.Namespace);
      // Value is an object, so it is stored through ToString, and a null value becomes an empty
      // string.
      properties.Set("Value", extendedProperty.Value != null ? extendedProperty.Value.ToString() : string.Empty);

      return result;
    }

    /// <summary>
    /// Converts a PrecedenceConstraint into an ICarbonObject
    /// </summary>
    /// <param name="precedenceConstraint">PrecedenceConstraint containing information about a precedenceConstraint</param>
    /// <returns>Populated PrecedenceConstraint ICarbonObject</returns>
    public static ICarbonObject PrecedenceConstraint(PrecedenceConstraint precedenceConstraint)
    {
      // Unlike the methods above, this one goes straight to GetDtsNameObject with no null test on
      // its argument.
      ICarbonObject result = precedenceConstraint.GetDtsNameObject();

      ICarbonPropertySet properties = result.Properties;
      properties.Set("CreationName", precedenceConstraint.CreationName);
      properties.Set("Description", precedenceConstraint.Description);
      // EvalOp and Value are stored through SetEnum with explicit enum types, for the same reason
      // other methods pair enum names with their type.
      properties.SetEnum<DTSPrecedenceEvalOp>("EvalOp", precedenceConstraint.EvalOp);
      properties.Set("EvaluatesTrue", precedenceConstraint.EvaluatesTrue);
      properties.Set("Expression", precedenceConstraint.Expression);
      properties.Set("ID", precedenceConstraint.ID);
      properties.Set("LogicalAnd", precedenceConstraint.LogicalAnd);
      properties.Set("Name", precedenceConstraint.Name);
      properties.SetEnum<DTSExecResult>("Value", precedenceConstraint.Value);
      // Executables are recorded only by ID. The as cast gives null when the executable is absent
      // or does not implement IDTSName, and in that case ConstrainedExecutableID is simply not
      // set.
      var constrainedExecutable = precedenceConstraint.ConstrainedExecutable as IDTSName;

      if (constrainedExecutable != null)
      {
        properties.Set("ConstrainedExecutableID", constrainedExecutable.ID);
      }

      // The same rule applies to the upstream executable, so PrecedenceExecutableID appears only
      // when an IDTSName can be read from it.
      var precedenceExecutable = precedenceConstraint.PrecedenceExecutable as IDTSName;

      if (precedenceExecutable != null)
      {
        properties.Set("PrecedenceExecutableID", precedenceExecutable.ID);
      }

      return result;
    }

    /// <summary>
    /// Converts a PropertyExpression into an ICarbonObject
    /// </summary>
    /// <param name="propertyExpression">PropertyExpression containing information about a propertyExpression</param>
    /// <returns>Populated PropertyExpression ICarbonObject</returns>
    public static ICarbonObject PropertyExpression(PropertyExpression propertyExpression)
    {
      // Every expression object gets the same name and kind, "Expression", and only the target
      // property name and the expression text are kept.
      var result = new CarbonObject("Expression", "Expression");

      ICarbonPropertySet properties = result.Properties;
      properties.Set("Property", propertyExpression.Property);
      properties.Set("Expression", propertyExpression.Expression);

      return result;
    }
  }
}
