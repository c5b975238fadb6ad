/*
 * Turns SSIS data-flow metadata into a tree of Carbon objects. BuildComponentObject models one
 * component with its custom properties, inputs, outputs and runtime connections, and each input
 * and output carries its own columns, external metadata columns and custom properties.
 * BuildPathObject models a path between components. Every child collection goes through
 * SsisTaskCatalog.CreateObjectTree with a builder delegate, a key made from the child's numeric ID
 * as an invariant string, and the same filter provider passed down at each level. Component names
 * and versions come from a static table of installed pipeline components, with fallbacks for
 * script and unregistered components.
 */
#define CODE_ANALYSIS
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Helper;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
namespace App
{
/// <summary>
/// All members are static; the only shared state is the component table, which is not modified
/// after type initialization.
/// </summary>
internal static class PipelineComponentMapper
{
/// <summary>
/// Name of the custom property read when a component's class ID is not in the table; its value is
/// then looked up as a component ID.
/// </summary>
const string UserComponentTypeName = "UserComponentTypeName";
const string ScriptComponentName = "Script Component";
/// <summary>
/// Name of the script component custom property whose array value is unpacked into file triples.
/// </summary>
const string ComponentSourceCode = "SourceCode";
/// <summary>
/// Filled once during type initialization by querying the SSIS runtime, so a failure there surfaces
/// as a TypeInitializationException on the first call to any member.
/// </summary>
static readonly Dictionary<string, ComponentInfo> ComponentInfos =
PopulateComponents();
static Dictionary<string, ComponentInfo> PopulateComponents()
{
// Keys are compared case-insensitively, so class ID strings that differ only in the case of their
// hex digits match the same entry.
var dict = new Dictionary<string, ComponentInfo>(
StringComparer.OrdinalIgnoreCase);
var app = new Application();
// When two registered components share an ID, the indexer assignment keeps the last one enumerated
// instead of throwing as Add would.
app.PipelineComponentInfos.OfType<PipelineComponentInfo>().Each(piplineInfo =>
dict[piplineInfo.ID] = ComponentInfo.FromDtsName(piplineInfo));
return dict;
}
/// <summary>
/// Build an <see cref="ICarbonObject"/> representing
/// the path information.
/// </summary>
/// <param name="dtsPath">The path.</param>
/// <returns>The <see cref="ICarbonObject"/>.</returns>
public static ICarbonObject BuildPathObject(IDTSPath100 dtsPath)
{
// The path's numeric ID, formatted with the invariant culture, is the key, which matches how the
// child trees in this class are keyed.
var pathCarbon = new CarbonObject(
dtsPath.ID.ToString(CultureInfo.InvariantCulture),
dtsPath.GetType());
ICarbonPropertySet properties = pathCarbon.Properties;
// EndPointID and StartPointID are the IDs of the input and output the path joins; these IDs link
// the path object to the component trees.
properties.Set("EndPointID", dtsPath.EndPoint.ID);
properties.Set("Description", dtsPath.Description);
properties.Set("ID", dtsPath.ID);
properties.Set("Name", dtsPath.Name);
properties.Set("StartPointID", dtsPath.StartPoint.ID);
return pathCarbon;
}
/// <summary>
/// Build an <see cref="ICarbonObject"/> representing
/// the component.
/// </summary>
/// <param name="componentData">Our data about the component.</param>
/// <returns>The <see cref="ICarbonObject"/>.</returns>
public static ICarbonObject BuildComponentObject(
IDTSComponentMetaData100 componentData,
IFilterProvider filterProvider)
{
// Resolved first because its Name decides how custom properties are read and its Version becomes
// ComponentVersion.
var componentInfo = GetComponentInfo(componentData);
var isScriptComponent = componentInfo.Name.Equals(
ScriptComponentName,
StringComparison.OrdinalIgnoreCase);
// The cast on the first arm gives the conditional expression a delegate type, because two bare
// method groups have no common type for the ?: operator.
var customProperties =
SsisTaskCatalog.CreateObjectTree<IDTSCustomProperty100>(
componentData.CustomPropertyCollection,
"CustomProperties",
isScriptComponent
? (Func<IDTSCustomProperty100, ICarbonObject>)BuildModeledScriptProperty
: BuildModeledProperty,
p => p.ID.ToString(CultureInfo.InvariantCulture),
filterProvider);
// The object takes the instance's name, and the resolved component name is its second argument,
// where the other builders pass a runtime type.
var modeledComponentInfo =
new CarbonObject(componentData.Name, componentInfo.Name);
modeledComponentInfo.Add(customProperties);
modeledComponentInfo.Add(
SsisTaskCatalog.CreateObjectTree<IDTSInput100>(
componentData.InputCollection,
"Inputs",
input => BuildModeledInput(input, filterProvider),
input => input.ID.ToString(CultureInfo.InvariantCulture),
filterProvider));
modeledComponentInfo.Add(
SsisTaskCatalog.CreateObjectTree<IDTSOutput100>(
componentData.OutputCollection,
"Outputs",
output => BuildModeledOutput(output, filterProvider),
output =>
output.ID.ToString(CultureInfo.InvariantCulture),
filterProvider));
modeledComponentInfo.Add(
SsisTaskCatalog.CreateObjectTree<IDTSRuntimeConnection100>(
componentData.RuntimeConnectionCollection,
"RuntimeConnections",
BuildModeledRuntimeConnection,
runtimeConnection => runtimeConnection.ID.ToString(
CultureInfo.InvariantCulture),
filterProvider));
// Version is the instance's own metadata version, while ComponentVersion comes from the
// installed-component table.
ICarbonPropertySet properties = modeledComponentInfo.Properties;
properties.Set(
"ComponentClassID",
componentData.ComponentClassID);
properties.Set(
"ContactInfo",
componentData.ContactInfo);
properties.Set(
"Description",
componentData.Description);
properties.Set(
"ID",
componentData.ID);
properties.Set(
"IsDefaultLocale",
componentData.IsDefaultLocale);
properties.Set(
"LocaleID",
componentData.LocaleID);
properties.Set(
"UsesDispositions",
componentData.UsesDispositions);
properties.Set(
"ValidateExternalMetadata",
componentData.ValidateExternalMetadata);
properties.Set(
"Version",
componentData.Version);
properties.Set(
"ComponentVersion",
componentInfo.Version);
return modeledComponentInfo;
}
/// <summary>
/// Resolution order: the class ID in the installed-component table, then the UserComponentTypeName
/// custom property in the same table, then that property's value as a name with an empty version,
/// and finally the ProgID registered for the class ID. Example: an unregistered class ID with
/// UserComponentTypeName "My.Comp" that is also missing from the table yields Name "My.Comp" and
/// Version "".
/// </summary>
static ComponentInfo GetComponentInfo(
IDTSComponentMetaData100 componentData)
{
ComponentInfo componentInfo;
if (ComponentInfos.TryGetValue(
componentData.ComponentClassID,
out componentInfo))
return componentInfo;
// Useful for Script Components, where the component class ID is
// the same regardless.
var userComponentTypeName =
ConvertValueOrDefault(
componentData.CustomPropertyCollection,
UserComponentTypeName,
string.Empty);
if (ComponentInfos.TryGetValue(
userComponentTypeName,
out componentInfo))
return componentInfo;
// A blank or missing UserComponentTypeName falls through to the COM lookup, because the default
// passed above is an empty string.
if (!string.IsNullOrWhiteSpace(userComponentTypeName))
return new ComponentInfo(userComponentTypeName, string.Empty);
return GetComponentInfoFromClsid(componentData.ComponentClassID);
}
/// <summary>
/// Returns the Value of the first IDTSCustomProperty100 whose Name matches exactly (case-sensitive
/// ordinal comparison), converted to T with the invariant culture. Items of other types are
/// skipped, and defaultValue is returned when no item matches. Convert.ChangeType throws when the
/// value cannot be converted to T.
/// </summary>
static T ConvertValueOrDefault<T>(
IEnumerable customProperties,
string propertyName,
T defaultValue)
where T : IConvertible
{
foreach (var property in customProperties.OfType<IDTSCustomProperty100>())
{
if (property.Name == propertyName)
return (T)Convert.ChangeType(
property.Value,
typeof(T),
CultureInfo.InvariantCulture);
}
return defaultValue;
}
/// <summary>
/// Build an <see cref="ICarbonObject"/> representing a runtime
/// connection.
/// </summary>
/// <param name="runtimeConnection">Our data about the
/// runtime connection.</param>
/// <returns>The <see cref="ICarbonObject"/>.</returns>
static ICarbonObject BuildModeledRuntimeConnection(
IDTSRuntimeConnection100 runtimeConnection)
{
// Maps only identity fields; ConnectionManagerID ties this connection to a package-level
// connection manager.
var modeledRuintimeConnection =
new CarbonObject(
runtimeConnection.Name,
runtimeConnection.GetType());
ICarbonPropertySet properties =
modeledRuintimeConnection.Properties;
properties.Set(
"ConnectionManagerID",
runtimeConnection.ConnectionManagerID);
properties.Set(
"Description",
runtimeConnection.Description);
properties.Set(
"ID",
runtimeConnection.ID);
return modeledRuintimeConnection;
}
/// <summary>
/// Has the same shape as BuildModeledInput, with output columns in place of input columns and extra
/// output flags such as IsErrorOut, ExclusionGroup and SynchronousInputID.
/// </summary>
static ICarbonObject BuildModeledOutput(
IDTSOutput100 output,
IFilterProvider filterProvider)
{
var modeledOutput = new CarbonObject(output.Name, output.GetType());
modeledOutput.Add(
SsisTaskCatalog.CreateObjectTree<IDTSCustomProperty100>(
output.CustomPropertyCollection,
"CustomProperties",
BuildModeledProperty, p =>
p.ID.ToString(CultureInfo.InvariantCulture),
filterProvider));
modeledOutput.Add(
SsisTaskCatalog.CreateObjectTree<IDTSExternalMetadataColumn100>(
output.ExternalMetadataColumnCollection,
"ExternalMetadataColumns",
externalMetadataColumn =>
BuildModeledExternalMetadataColumn(
externalMetadataColumn, filterProvider),
externalMetadataColumn => externalMetadataColumn.ID.ToString(CultureInfo.InvariantCulture),
filterProvider));
modeledOutput.Add(
SsisTaskCatalog.CreateObjectTree<IDTSOutputColumn100>(
output.OutputColumnCollection,
"OutputColumns",
outputColumn =>
BuildModeledOutputColumn(
outputColumn, filterProvider),
outputColumn => outputColumn.ID.ToString(CultureInfo.InvariantCulture),
filterProvider));
ICarbonPropertySet properties =
modeledOutput.Properties;
properties.Set(
"Dangling",
output.Dangling);
properties.Set(
"DeleteOutputOnPathDetached",
output.DeleteOutputOnPathDetached);
properties.Set(
"Description",
output.Description);
properties.Set(
"ErrorOrTruncationOperation",
output.ErrorOrTruncationOperation);
// SetEnum handles the enumeration-typed dispositions and data types, and Set handles plain
// integers, booleans and strings.
properties.SetEnum(
"ErrorRowDisposition",
output.ErrorRowDisposition);
properties.Set(
"ExclusionGroup",
output.ExclusionGroup);
properties.Set(
"HasSideEffects",
output.HasSideEffects);
properties.Set(
"ID",
output.ID);
properties.Set(
"IsErrorOut",
output.IsErrorOut);
properties.Set(
"SynchronousInputID",
output.SynchronousInputID);
properties.Set(
"IsSorted",
output.IsSorted);
properties.SetEnum(
"TruncationRowDisposition",
output.TruncationRowDisposition);
return modeledOutput;
}
/// <summary>
/// Every getter here is read directly, so an exception from any of them propagates to the caller,
/// unlike BuildModeledInputColumn, which guards each read with Attempt.
/// </summary>
static ICarbonObject BuildModeledOutputColumn(
IDTSOutputColumn100 outputColumn,
IFilterProvider filterProvider)
{
var modeledOutputColumn =
new CarbonObject(outputColumn.Name, outputColumn.GetType());
modeledOutputColumn.Add(
SsisTaskCatalog.CreateObjectTree<IDTSCustomProperty100>(
outputColumn.CustomPropertyCollection,
"CustomProperties",
BuildModeledProperty, p =>
p.ID.ToString(CultureInfo.InvariantCulture),
filterProvider));
ICarbonPropertySet properties = modeledOutputColumn.Properties;
// All output columns have these.
properties.Set(
"CodePage",
outputColumn.CodePage);
properties.Set(
"ComparisonFlags",
outputColumn.ComparisonFlags);
properties.SetEnum(
"DataType",
outputColumn.DataType);
properties.Set(
"Description",
outputColumn.Description);
properties.Set(
"ErrorOrTruncationOperation",
outputColumn.ErrorOrTruncationOperation);
properties.SetEnum(
"ErrorRowDisposition",
outputColumn.ErrorRowDisposition);
properties.Set(
"ExternalMetadataColumnID",
outputColumn.ExternalMetadataColumnID);
properties.Set(
"ID",
outputColumn.ID);
properties.Set(
"Length",
outputColumn.Length);
properties.Set(
"LineageID",
outputColumn.LineageID);
properties.Set(
"MappedColumnID",
outputColumn.MappedColumnID);
properties.Set(
"Precision",
outputColumn.Precision);
properties.Set(
"Scale",
outputColumn.Scale);
properties.Set(
"SortKeyPosition",
outputColumn.SortKeyPosition);
properties.Set(
"SpecialFlags",
outputColumn.SpecialFlags);
properties.SetEnum(
"TruncationRowDisposition",
outputColumn.TruncationRowDisposition);
return modeledOutputColumn;
}
/// <summary>
/// Shared by inputs and outputs; models the column as the external source or destination describes
/// it.
/// </summary>
static ICarbonObject BuildModeledExternalMetadataColumn(
IDTSExternalMetadataColumn100
externalMetadataColumn,
IFilterProvider filterProvider)
{
var modeledExternalMetadataColumn =
new CarbonObject(externalMetadataColumn.Name, externalMetadataColumn.GetType());
modeledExternalMetadataColumn.Add(
SsisTaskCatalog.CreateObjectTree<IDTSCustomProperty100>(
externalMetadataColumn.CustomPropertyCollection,
"CustomProperties",
BuildModeledProperty, p =>
p.ID.ToString(CultureInfo.InvariantCulture),
filterProvider));
// All properties here.
var properties = modeledExternalMetadataColumn.Properties;
properties.Set(
"CodePage",
externalMetadataColumn.CodePage);
properties.SetEnum(
"DataType",
externalMetadataColumn.DataType);
properties.Set(
"Description",
externalMetadataColumn.Description);
properties.Set(
"ID",
externalMetadataColumn.ID);
properties.Set(
"Length",
externalMetadataColumn.Length);
properties.Set(
"MappedColumnID",
externalMetadataColumn.MappedColumnID);
properties.Set(
"Precision",
externalMetadataColumn.Precision);
properties.Set(
"Scale",
externalMetadataColumn.Scale);
return modeledExternalMetadataColumn;
}
static ICarbonObject BuildModeledInput(
IDTSInput100 input,
IFilterProvider filterProvider)
{
var modeledInput = new CarbonObject(input.Name, input.GetType());
modeledInput.Add(
SsisTaskCatalog.CreateObjectTree<IDTSCustomProperty100>(
input.CustomPropertyCollection,
"CustomProperties",
BuildModeledProperty, p =>
p.ID.ToString(CultureInfo.InvariantCulture),
filterProvider));
modeledInput.Add(
SsisTaskCatalog.CreateObjectTree<IDTSExternalMetadataColumn100>(
input.ExternalMetadataColumnCollection,
"ExternalMetadataColumns",
externalMetadataColumn =>
BuildModeledExternalMetadataColumn(
externalMetadataColumn, filterProvider),
name => name.ID.ToString(CultureInfo.InvariantCulture),
filterProvider));
modeledInput.Add(
SsisTaskCatalog.CreateObjectTree<IDTSInputColumn100>(
input.InputColumnCollection,
"InputColumns",
inputColumn => BuildModeledInputColumn(
inputColumn, filterProvider),
inputColumn => inputColumn.ID.ToString(CultureInfo.InvariantCulture),
filterProvider));
ICarbonPropertySet properties = modeledInput.Properties;
properties.Set(
"Dangling",
input.Dangling);
properties.Set(
"Description",
input.Description);
properties.Set(
"ErrorOrTruncationOperation",
input.ErrorOrTruncationOperation);
properties.SetEnum(
"ErrorRowDisposition",
input.ErrorRowDisposition);
properties.Set(
"HasSideEffects",
input.HasSideEffects);
properties.Set(
"ID",
input.ID);
properties.Set(
"SourceLocale",
input.SourceLocale);
properties.SetEnum(
"TruncationRowDisposition",
input.TruncationRowDisposition);
return modeledInput;
}
/// <summary>
/// Each property read is wrapped in Attempt, so a throwing getter leaves only that property unset
/// and the rest are still recorded. The custom-property tree added first is not guarded.
/// </summary>
static ICarbonObject BuildModeledInputColumn(
IDTSInputColumn100 inputColumn,
IFilterProvider filterProvider)
{
var modeledInputColumn =
new CarbonObject(inputColumn.Name, inputColumn.GetType());
modeledInputColumn.Add(
SsisTaskCatalog.CreateObjectTree<IDTSCustomProperty100>(
inputColumn.CustomPropertyCollection,
"CustomProperties",
BuildModeledProperty, p =>
p.ID.ToString(CultureInfo.InvariantCulture),
filterProvider));
var properties = modeledInputColumn.Properties;
// All input columns have these.
Attempt(() =>
properties.Set(
"CodePage",
inputColumn.CodePage));
Attempt(() =>
properties.Set(
"ComparisonFlags",
inputColumn.ComparisonFlags));
Attempt(() =>
properties.SetEnum(
"DataType",
inputColumn.DataType));
Attempt(() =>
properties.Set(
"Description",
inputColumn.Description));
Attempt(() =>
properties.Set(
"ErrorOrTruncationOperation",
inputColumn.ErrorOrTruncationOperation));
Attempt(() =>
properties.SetEnum(
"ErrorRowDisposition",
inputColumn.ErrorRowDisposition));
Attempt(() =>
properties.Set(
"ExternalMetadataColumnID",
inputColumn.ExternalMetadataColumnID));
Attempt(() =>
properties.Set(
"ID",
inputColumn.ID));
Attempt(() =>
properties.Set(
"Length",
inputColumn.Length));
Attempt(() =>
properties.Set(
"LineageID",
inputColumn.LineageID));
Attempt(() =>
properties.Set(
"MappedColumnID",
inputColumn.MappedColumnID));
Attempt(() =>
properties.Set(
"Precision",
inputColumn.Precision));
Attempt(() =>
properties.Set(
"Scale",
inputColumn.Scale));
Attempt(() =>
properties.Set(
"SortKeyPosition",
inputColumn.SortKeyPosition));
Attempt(() =>
properties.SetEnum(
"TruncationRowDisposition",
inputColumn.TruncationRowDisposition));
Attempt(() =>
properties.SetEnum(
"UsageType",
inputColumn.UsageType));
return modeledInputColumn;
}
/// <summary>
/// Runs the action and discards any exception except OutOfMemoryException, which the bare throw
/// rethrows with its original stack.
/// </summary>
[SuppressMessage("Microsoft.Design",
"CA1031:DoNotCatchGeneralExceptionTypes",
Justification = "Point here is to catch all exceptions.")]
private static void Attempt(Action action)
{
try
{
action ();
}
catch (OutOfMemoryException)
{
// Don't swallow some bad exception types.
throw;
}
catch (Exception)
{
}
}
/// <summary>
/// This overload and the one below take a single argument so that they fit the
/// Func&lt;IDTSCustomProperty100, ICarbonObject&gt; delegate that CreateObjectTree expects.
/// </summary>
static ICarbonObject BuildModeledProperty(IDTSCustomProperty100 cp)
{
return BuildModeledProperty(cp, isScriptComponent: false);
}
static ICarbonObject BuildModeledScriptProperty(IDTSCustomProperty100 cp)
{
return BuildModeledProperty(cp, isScriptComponent: true);
}
static ICarbonObject BuildModeledProperty(IDTSCustomProperty100 cp, bool isScriptComponent)
{
var modeledCustomProperty = new CarbonObject(cp.Name, cp.GetType());
ICarbonPropertySet properties = modeledCustomProperty.Properties;
properties.Set("ContainsID", cp.ContainsID);
properties.Set("Description", cp.Description);
properties.Set("EncryptionRequired", cp.EncryptionRequired);
properties.SetEnum("ExpressionType", cp.ExpressionType);
properties.Set("ID", cp.ID);
properties.SetEnum("State", cp.State);
properties.Set("Description", cp.Description);
// Strings implement IEnumerable over their characters, so isString keeps a string as a single
// Value property instead of one child per character.
var value = cp.Value as IEnumerable;
var isString = cp.Value is string;
if (value != null && !isString)
{
// Collection values go into a child "Values" object rather than into a Value property.
var virtualValueCollection = new CarbonObject(
"Values",
"Carbon.Virtual.Ssis.ValueCollection");
modeledCustomProperty.Add(virtualValueCollection);
// Only a script component's SourceCode property is split into file triples; every other collection
// value, including SourceCode on a non-script component, is listed item by item.
if (isScriptComponent && cp.Name.Equals(ComponentSourceCode, StringComparison.OrdinalIgnoreCase))
{
// Use 3 entries each for name, encoding, and content.
var entries = new List<string>();
foreach (var entry in value)
entries.Add(entry != null ? entry.ToString() : string.Empty);
// The Count - 2 bound stops before an incomplete triple. With 7 entries the loop runs for i = 0
// and i = 3, which makes two files and drops the seventh entry; with fewer than 3 entries no file
// is made. Null entries were turned into empty strings above, so they keep their positions.
for (var i = 0; i < entries.Count - 2; i += 3)
{
var name = entries[i];
var encoding = entries[i + 1];
var content = entries[i + 2];
var source = new CarbonObject(
name,
"Carbon.Virtual.Ssis.File");
source.Properties.Set("Name", name);
source.Properties.Set("Encoding", encoding);
source.Properties.Set("Content", content);
virtualValueCollection.Add(source);
}
}
else
{
// Items are named "Value 1", "Value 2" and so on, counting from 1. The property records the item's
// runtime type with its text, and a null item is stored as an empty string.
var i = 1;
foreach (var item in value)
{
var virtualValue = new CarbonObject(
"Value " + i,
"Carbon.Virtual.Ssis.ValueCollection");
if (item != null)
virtualValue.Properties.Set(new CarbonProperty(
"Value",
item.GetType(),
item.ToString()));
else
virtualValue.Properties.Set("Value", string.Empty);
virtualValueCollection.Add(virtualValue);
i++;
}
}
}
else
{
// Scalars and strings are stored as text; a null value also becomes an empty string, so it cannot
// be told apart from an actual empty string.
properties.Set("Value",
cp.Value == null
? string.Empty
: cp.Value.ToString());
}
return modeledCustomProperty;
}
/// <summary>
/// A small class used for determining whether a component is a script.
/// </summary>
private class ComponentInfo
{
public ComponentInfo(string name, string version)
{
Name = name;
Version = version;
}
public string Name { get; private set; }
public string Version { get; private set; }
/// <summary>
/// When CreationName ends in a dot and digits, such as "Vendor.Comp.3", the suffix is removed to
/// give the name "Vendor.Comp" and the digits "3" become the version. Otherwise the name is Name if
/// it is not blank, else the first non-blank token of CreationName split on commas and spaces. In
/// that case the version is read from a "Version=" part of CreationName.
/// </summary>
public static ComponentInfo FromDtsName(IDTSName pipelineInfo)
{
const string versionPattern = @"\.(\d+)$";
Match m = Regex.Match(pipelineInfo.CreationName, versionPattern, RegexOptions.IgnoreCase);
var name = m.Success
? Regex.Replace(pipelineInfo.CreationName, versionPattern, string.Empty, RegexOptions.IgnoreCase)
: !string.IsNullOrWhiteSpace(pipelineInfo.Name) ? pipelineInfo.Name : pipelineInfo.CreationName.Split(new [] {',', ' '})
.FirstOrDefault(x => !string.IsNullOrWhiteSpace(x))
?? pipelineInfo.Name;
var version = m.Success
? m.Groups[1].Value
: GetVersion(pipelineInfo.CreationName);
return new ComponentInfo(name, version);
}
private static string GetVersion(string creationName)
{
if (string.IsNullOrWhiteSpace(creationName))
return string.Empty;
const string versionPattern = @"version=(\d+\.\d+\.\d+\.\d+)";
Match m = Regex.Match(creationName, versionPattern, RegexOptions.IgnoreCase);
if (!m.Success)
return string.Empty;
return m.Groups[1].Value;
}
}
[STAThread]
private static ComponentInfo GetComponentInfoFromClsid(string clsid)
{
// The Guid constructor throws FormatException when the class ID is not in a GUID format, and that
// exception reaches the caller of GetComponentInfo.
var guid = new Guid(clsid);
string progId;
// A return value of 0 counts as success. For any other value the class ID string itself becomes
// the name, and the version is empty in both cases.
var success =
ShellNativeMethods.ProgIDFromCLSID(
ref guid,
out progId) == 0;
return
success
? new ComponentInfo(progId, string.Empty)
: new ComponentInfo(clsid, string.Empty);
}
}
}
