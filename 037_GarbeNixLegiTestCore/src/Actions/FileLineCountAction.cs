using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.CodeDom;
using System.IO;
using System.Text.RegularExpressions;
using System.Diagnostics.CodeAnalysis;

using DotLiquid;

using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;

using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;

namespace GarbeNix.LegiTest.Core.Actions {
  public class FileLineCountAction : TestStepAction {
    /// <summary>
    /// This contains the count modes available.
    /// </summary>
    public enum Mode {
      /// <summary>
      /// Lines is the default set in CreateInitialParameters.
      /// </summary>
      Lines,
      Matches
    }

    /// <summary>
    /// The universally unique id for this action.
    /// </summary>
    public static readonly Guid UniqueActionTypeId =
        new Guid( "7C155361-F990-4431-A5E6-0CD0FEB5935F" );

    /// <summary>
    /// The name of the action.
    /// </summary>
    internal const string DisplayName = "File Line / Match Count";

    /// <summary>
    /// Default constructor.
    /// </summary>
    public FileLineCountAction()
      : base( UniqueActionTypeId, CreateInitialParameters() ) {
      Name = FileLineCountAction.DisplayName;
      TestCategory = FileTestCategory.Instance;
      IconGeometry = "M0,4.6339998 L5.5780001,4.6339998 5.5780001,5.5630002 0,5.5630002" +
        " z M0,2.283 L5.5780001,2.283 5.5780001,3.214" +
        " 0,3.214 z M7.5780001,1.779 L8.9040003,1.779 13.581,6.4569997" +
        " 13.581,13.991 2.586,13.991 2.586,7.5630002 4.165,7.5630002" +
        " 4.165,12.412 12.002,12.412 12.002,7.112 8.2489997,7.112" +
        " 8.2500001,3.3589999 7.5780001,3.3589999 7.5780001,2.93" +
        " 7.5780001,2.634 z M0,0 L5.5780001,0 5.5780001,0.9300001 0,0.9300001" +
        " z";
    }

    /// <summary>
    /// This gets a collection containing all property names available for use in a parameter.
    /// </summary>
    /// <value>
    /// This contains the list of parameter names.
    /// </value>
    public override IEnumerable<string> ParameterizablePropertyNames {
      get {
        // Taking names from expressions keeps this list in step if a property is renamed. Only
        // these three properties can be bound to parameters; the resource key and the mode cannot.
        yield return PropertyHelper.GetPropertyName( () => Target );
        yield return PropertyHelper.GetPropertyName( () => Pattern );
        yield return PropertyHelper.GetPropertyName( () => LineByLine );
      }
    }

    /// <summary>
    /// This helper method creates the initial set of parameters.
    /// </summary>
    /// <returns>The documented set.</returns>
    private static IOptionGroup CreateInitialParameters() {
      var group = new OptionGroup( "DirectoryCreate", "File line/match count",
          "Count the lines or matches in a file" );

      // These option names are the keys the property accessors use to read and write
      // CreationParameters. Renaming one here without changing the matching accessor breaks that
      // property.
      group.Add( new FileOption( "Target", "Target",
          "The name of the file in which to count lines/matches", string.Empty ) );
      group.Add( new BoolOption( "LineByLine", "LineByLine",
          "True if matches should be evaluated a line at a time", false ) );
      group.Add( new StringOption( "Pattern", "Pattern",
          "The regular expression for which to count matches", ".+" ) );
      group.Add( new GeneratedResourceKeyOption( "TargetResourceKey", "Resource key",
          "The key to give to the line/match count placed in the test resources" ) );
      group.Add( new EnumOption<Mode>( "OperationType", "OperationType",
          "Whether to count lines or matches", Mode.Lines ) );

      return group;
    }

    /// <summary>
    /// This is used to validate the parameters.
    /// </summary>
    /// <param name="parameterProvider">The parameter provider.</param>
    /// <returns>The validation results.</returns>
    [SuppressMessage( "Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults",
      MessageId = "System.Text.RegularExpressions.Regex", Justification="Object creation is for validation." )]
    protected override IValidationResult ValidateParameters(
        IParameterProvider parameterProvider ) {

      var results = ValidationResultFactory.Create( errors => {
        // Target and Pattern are read through the parameter provider, so values bound from
        // parameters are checked as well as values typed in directly.
        if ( string.IsNullOrWhiteSpace( parameterProvider.GetTypedParameter<string>(
            UniqueId, () => Target ) ) ) {
          errors.Add( "No target selected" );
        }

        var pattern = parameterProvider.GetTypedParameter<string>(
            UniqueId, () => Pattern );

        // A pattern is required only in Matches mode. Lines mode never passes the pattern to the
        // generated code, so an empty pattern is acceptable there.
        if ( OperationType == FileLineCountAction.Mode.Matches &&
            string.IsNullOrWhiteSpace( pattern ) ) {
          errors.Add( "No pattern specified" );
        }
        if ( string.IsNullOrWhiteSpace( TargetResourceKey ) ) {
          errors.Add( "No resource key specified" );
        }

        if ( OperationType == FileLineCountAction.Mode.Matches ) {
          try {
            // The Regex is built only so its constructor can reject a malformed pattern with an
            // ArgumentException. The object itself is discarded, which is why the CA1806 warning
            // is suppressed on this method.
            var patternRegex = new Regex( pattern );
          } catch ( ArgumentException ) {
            errors.Add( "Pattern specified is not valid" );
          }
        }
      } );

      return results;
    }

    #region Properties

    /// <summary>
    /// This gets/sets the target to be counted.
    /// </summary>
    public String Target {
      // The key must match the name of the FileOption added in CreateInitialParameters.
      get { return CreationParameters.StringOptions[ "Target" ]; }
      set {
        CreationParameters.StringOptions[ "Target" ] = value;
      }
    }

    /// <summary>
    /// This gets/sets flag to count match lines or not.
    /// </summary>
    [SuppressMessage( "Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly",
      MessageId="ByLine", Justification="Is correct." )]
    public Boolean LineByLine {
      get { return CreationParameters.BoolOptions[ "LineByLine" ]; }
      set {
        CreationParameters.BoolOptions[ "LineByLine" ] = value;
      }
    }

    /// <summary>
    /// This gets/sets the regular expression pattern for which to count matches.
    /// </summary>
    public String Pattern {
      get { return CreationParameters.StringOptions[ "Pattern" ]; }
      set {
        CreationParameters.StringOptions[ "Pattern" ] = value;
      }
    }

    /// <summary>
    /// This gets/sets the resource key for the created count.
    /// </summary>
    public String TargetResourceKey {
      get { return CreationParameters.StringOptions[ "TargetResourceKey" ]; }
      set {
        CreationParameters.StringOptions[ "TargetResourceKey" ] = value;
      }
    }

    /// <summary>
    /// This gets/sets the operation type.
    /// </summary>
    public Mode OperationType {
      get { return CreationParameters.EnumOptions<Mode>()[ "OperationType" ]; }
      set {
        CreationParameters.EnumOptions<Mode>()[ "OperationType" ] = value;
      }
    }

    #endregion Properties

    /// <summary>
    /// This creates the statements required to run the action.
    /// </summary>
    /// <param name="container">The container in which the action is running.</param>
    /// <param name="context">The generation context.</param>
    /// <returns>The statements.</returns>
    public override IEnumerable<CodeStatement> CreateStatements(
        ITestSuiteContainer container, IGenerationContext context ) {

      // Because this method is an iterator, this check runs on the first enumeration of the
      // result, not at the call itself.
      if ( context == null ) {
        throw new ArgumentNullException( "context" );
      }

      var fileHelperTypeReference = new CodeTypeReferenceExpression(
          typeof( FileHelper ) );

      // A parameter expression lets the path be supplied by a test parameter at run time instead
      // of being fixed when the code is generated.
      var pathString = this.GetParameterExpression( () => Target );

      // Lines mode generates a call with only the path. Matches mode also passes the pattern and
      // the LineByLine flag, in that order, and they must match the parameters of CountMatches.
      var testRunExpression = OperationType == Mode.Lines ?
          ( CodeExpression ) new CodeMethodInvokeExpression(
              fileHelperTypeReference, "CountLines", pathString ) :
          new CodeMethodInvokeExpression( fileHelperTypeReference, "CountMatches",
              pathString, this.GetParameterExpression( () => Pattern ),
              this.GetParameterExpression( () => LineByLine ) );

      // The count is stored under TargetResourceKey. Validation rejects a blank key, so a resource
      // is never stored without a name.
      yield return context.TestResources.Store( TargetResourceKey, testRunExpression );
    }

    /// <summary>
    /// This gets all asset unique IDs passed into this action.
    /// </summary>
    /// <returns>The asset unique IDs passed into this action.</returns>
    public override IEnumerable<Guid> GetUsedAssetUniqueIds() {
      // This action reads a file path and refers to no assets, so it yields nothing.
      yield break;
    }

    /// <summary>
    /// This gets all test resources generated by this action.
    /// </summary>
    /// <value>All test resources generated by this action.</value>
    public override IEnumerable<ITestResource> GeneratedTestResources {
      get {
        // The declared type name must agree with the value produced by the generated count,
        // because later steps read this resource under the type given here.
        yield return new TestResource( this, TargetResourceKey,
            typeof( Int64 ).FullName, "Integer" );
      }
    }
  }
}
