/*
 * Defines a test action that, in generated test code, reads property values out of a loaded
 * package and keeps each one as a test resource. Its option group holds a package holder key and a
 * list of property access items. CreateStatements first emits the statements that bring the
 * package and its action provider into variables named "package" and "actionProvider". It then
 * emits one GetProperty call for each item and stores the result under that item's
 * ValueOrResourceKey. GeneratedTestResources advertises those same keys, so later actions can
 * select them.
 */
namespace GarbeNix.LegiTest.Ssis
{
  using System;
  using System.CodeDom;
  using System.Collections.Generic;
  using System.Linq;
  using GarbeNix.Common.Options;
  using GarbeNix.LegiTest.Contracts.Core;
  using GarbeNix.LegiTest.Contracts.Generation;
  using GarbeNix.LegiTest.Core.Elements;
  using GarbeNix.LegiTest.Core.Options;

  /// <summary>
  /// An action for obtaining some properties from a loaded package
  /// </summary>
  public class GetPropertiesAction : PropertiesAction
  {
    /// <summary>
    /// The display name of the action
    /// </summary>
    internal const string ActionDisplayName = "Get Properties";

    /// <summary>
    /// The unique action type id
    /// </summary>
    public static readonly Guid UniqueActionTypeId = new Guid("B149B9DD-DBB8-4378-A058-E58CA6D41D29");

    /// <summary>
    /// Initializes a new instance of the <see cref="GetPropertiesAction"/> class.
    /// </summary>
    public GetPropertiesAction()
      : base(UniqueActionTypeId, CreateOptionGroupMetadata(), ActionDisplayName)
    {
      this.IconGeometry = "M9.1086607,0.00074791336 C9.7491512,-0.0055996696 10.39075,0.11421869 10.993,0.36000003 L7.8909998,3.4619998 C7.3509998,4.0009999 7.724,4.7849998 8.4689999,5.5300001 9.2159996,6.2769999 9.9989996,6.6490001 10.539,6.1100001 L13.641,3.0079998 C14.357,4.7600002 14.003,6.8449997 12.582,8.2659997 11.199,9.6520004 9.1809998,10.023 7.4590001,9.3780002 L7.4530001,9.3739995 C6.6409998,10.189 3.2509999,13.576 3.2509999,13.576 2.4790001,14.347 1.1950001,13.936 0.63000011,13.371 0.064000003,12.806 -0.347,11.521 0.42399991,10.749 0.42399999,10.749 3.813,7.361 4.625,6.5479998 L4.6220002,6.5419997 C4.4390001,6.052 4.3470001,5.539 4.3280001,5.0229997 L5.2849998,4.0669998 5.2849998,1.9389999 C5.421,1.7579999 5.5689998,1.5829999 5.7340002,1.4179999 6.6671877,0.48481243 7.8859053,0.012866142 9.1086607,0.00074791336 z M1.3350002,0 L2.7,0 2.7,2.6609999 4.0339999,1.3229999 4.0339999,3.549 2.0179999,5.5640001 0,3.5469999 0.00099992997,1.3229999 1.3350002,2.6609999 z";
    }

    /// <summary>Creates the option group metadata.</summary>
    /// <returns>OptionGroup.</returns>
    private static IOptionGroup CreateOptionGroupMetadata()
    {
      var metadataGroup = new OptionGroup(
        "GetPropertiesAction", ActionDisplayName, "Get properties from an SSIS Package");

      // Only resources whose type name equals the full name of PackageHolder can be picked, the
      // same filter the SSIS editor view model applies.
      metadataGroup.Add(
        new TestResourceOption(
          "PackageHolderKey",
          "Package",
          "The loaded package from which to get properties",
          new[] { typeof(PackageHolder).FullName }));

      // This option starts as an empty list, so a new action yields no property reads until items
      // are added.
      metadataGroup.Add(
        new ListOfPropertyAccessItemOption(
          "Properties", "Properties", "The property references to get"));

      return metadataGroup;
    }

    /// <summary>
    /// Creates the statements.
    /// </summary>
    /// <param name="container">The container.</param>
    /// <param name="context">The context.</param>
    /// <returns>IEnumerable&lt;CodeStatement&gt;.</returns>
    public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
    {
      // The two variable names passed here must stay identical to the ones referenced in the loop
      // below, or the generated GetProperty calls would point at undeclared variables.
      foreach (var statement in PackageHolder.GetResourceWithActionProvider(context, this.PackageHolderKey, "package", "actionProvider"))
      {
        yield return statement;
      }

      // One store statement is emitted per item, in list order; an empty list leaves only the
      // setup statements.
      foreach (var propertyAccessItem in this.Properties)
      {
        var actionProviderVariableReferenceExpression = new CodeVariableReferenceExpression("actionProvider");
        var packageVariableReferenceExpression = new CodeVariableReferenceExpression("package");
        var codeExpression = new CodePrimitiveExpression(propertyAccessItem.Path);
        // The generated call is actionProvider.GetProperty(package, "<item path>"), with the path
        // embedded as a string literal.
        var methodInvokeExpression = new CodeMethodInvokeExpression(actionProviderVariableReferenceExpression, "GetProperty", packageVariableReferenceExpression, codeExpression);
        yield return context.TestResources.Store(propertyAccessItem.ValueOrResourceKey, methodInvokeExpression);
      }
    }

    /// <summary>
    /// Creates the user editor control
    /// </summary>
    /// <returns>ElementEditor.</returns>
    public override ElementEditor CreateUserEditorControl()
    {
      return new PropertyAccessEditor(false);
    }

    /// <summary>
    /// Generated TestResources are to be provided by this instance
    /// </summary>
    public sealed override IEnumerable<ITestResource> GeneratedTestResources
    {
      get
      {
        // New resource objects are built on every read, one per item. An item whose TypeName is
        // null or whitespace is typed as System.Object, so a key "Count" with no type becomes an
        // object-typed resource.
        return this.Properties.Select(
          x => new TestResource(
            this, x.ValueOrResourceKey, string.IsNullOrWhiteSpace(x.TypeName) ? typeof(object).FullName : x.TypeName, "Package property value"));
      }
    }
  }
}
