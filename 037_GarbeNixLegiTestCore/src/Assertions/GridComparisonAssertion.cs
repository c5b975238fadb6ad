/*
 * Defines a test assertion that compares two grid resources left by earlier test steps, using a
 * comparison manifest asset, and emits CodeDOM statements that run the comparison inside generated
 * test code. The constructor registers an option group, and each setting property reads and writes
 * `CreationParameters` under the same string key that `CreateOptions` gives its option.
 * `ValidateParameters` checks those settings at design time. `CreateStatements` emits code that
 * loads the manifest and both grids, builds a `GridComparer` in an outer using block, copies the
 * flags onto it and runs `Compare` in an inner using block. The statements that `CreateAssertions`
 * produces become the body of that inner block.
 */
using App.Validation;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Messages;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.DataComparison.Comparison;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.Core.Assertions
{
  public class GridComparisonAssertion : TestAssertion
  {
    /// <summary>
    /// The base constructor receives the shared type id and a fresh option group, so every option
    /// key that the properties look up exists before any accessor runs.
    /// </summary>
    public GridComparisonAssertion()
      : base(UniqueAssertionTypeId, CreateOptions())
    {
      Name = DefaultName;
      TestCategory = DataManagementTestCategory.Instance;

      IconGeometry = "M6.9439997,8.948 C6.7340002,8.948 6.5370001,9.0279999 6.387,9.1780005 6.0799999,9.4840002 6.0789999,9.9840002 6.3860001,10.291 6.5359997,10.441 6.7340002,10.522 6.9439997,10.522 7.1560001,10.522 7.355,10.44 7.5019998,10.293 7.651,10.144 7.7319998,9.9460001 7.7319998,9.7340002 7.7319998,9.5240002 7.651,9.3269997 7.4999999,9.1759996 7.354,9.0290003 7.157,8.9469995 6.9439997,8.948 z M6.9381251,7.3969998 C7.5370001,7.39675 8.1359996,7.625 8.5930004,8.0819998 9.3120002,8.8009996 9.4549999,9.8640003 9.0459995,10.732 9.0950002,10.761 9.1129999,10.777 9.1350002,10.801 9.1470003,10.812 10.699,12.365 11.031,12.698 11.295999,12.962 11.219,13.44 10.938,13.727 L10.934,13.728 C10.65,14.012 10.173,14.09 9.9709997,13.886 9.5860004,13.501 8.0640001,11.978 8.0100002,11.925 7.9879999,11.903 7.9710001,11.888 7.946,11.84 7.0749998,12.255 6.0040001,12.112 5.2839999,11.392 4.3699998,10.477 4.3709998,8.9960003 5.2839999,8.0830002 5.7404999,7.6260004 6.33925,7.3972502 6.9381251,7.3969998 z M7.1189999,1.666 L1.5549999,2.1800001 1.5549999,4.092 7.1189999,3.954 z M8.6739997,0 L8.6739997,6.6079998 C8.1999998,6.3439999 7.6729998,6.1890001 7.1189999,6.1609998 L7.1189999,5.2470002 1.5549999,5.2919998 1.5549999,7.1300001 4.361,7.243 C4.0279998,7.5869999 3.772,7.9840002 3.5999999,8.415 L1.5549999,8.3149996 1.5549999,10.371 3.4679999,10.619 C3.6029999,11.155 3.8629999,11.649 4.23,12.074 L0,11.558 0,0.76400006 z";
      // Registers a quick fix whose action is `EditInInteractiveComparison`, so users can reopen
      // this instance in the interactive editor.
      QuickFixes.Add(new Elements.QuickFix("GridComparisonAssertion.Edit", Strings.GridComparisonAssertion_GridComparisonAssertion_Edit_this_comparison_in_the_interactive_editor, EditInInteractiveComparison));
    }

    /// <summary>
    /// Passed to the base constructor as the assertion type id, so all instances of this class
    /// carry the same value.
    /// </summary>
    public static readonly Guid UniqueAssertionTypeId = new Guid("3F5C501A-2E36-46E8-A6F7-EC623798A515");

    /// <summary>
    /// Static and not readonly, read once in the constructor; changing it later affects only
    /// instances created afterwards.
    /// </summary>
    internal static string DefaultName = Strings.GridComparisonAssertion_DefaultName_Grid_Comparison;

    private void EditInInteractiveComparison()
    {
      // Sends a selection message with two nulls before opening the wizard on this instance.
      TestSuiteMessenger.SendDesignerMessage<SetDesignerSelectionsMessage>(this, new SetDesignerSelectionsMessage(null, null));
      InteractiveComparisonWizard.Modify(this);
    }

    private static IOptionGroup CreateOptions()
    {
      // The option keys added here are the exact strings the properties below index with; renaming
      // one side only would break the lookup.
      var optionGroup = new OptionGroup("GridComparison", Strings.GridComparisonAssertion_CreateOptions_Grid_comparison, Strings.GridComparisonAssertion_CreateOptions_Compare_two_grids);

      // Both grid options are tied to the full type name of `IGrid`, the same string
      // `ValidateParameters` compares resource type names against.
      optionGroup.Add(new TestResourceOption("LeftGridResourceKey",
          Strings.GridComparisonAssertion_CreateOptions_Left_grid,
          Strings.GridComparisonAssertion_CreateOptions_The_left_grid_for_comparison_by_the_assertion,
          typeof(IGrid).FullName));

      optionGroup.Add(new TestResourceOption("RightGridResourceKey",
          Strings.GridComparisonAssertion_CreateOptions_Right_grid,
          Strings.GridComparisonAssertion_CreateOptions_The_right_grid_for_comparison_by_the_assertion,
          typeof(IGrid).FullName));

      // The picker is limited to the comparison-manifest asset group and stores the chosen asset's
      // Guid under "ManifestAssetUniqueId".
      optionGroup.Add(new TestAssetPickerOption("ManifestAssetUniqueId",
          Strings.GridComparisonAssertion_CreateOptions_Comparison_manifest_asset,
          Strings.GridComparisonAssertion_CreateOptions_The_comparison_manifest_specifying_how_to_compare_the_grids,
          CoreAssetGroups.ComparisonManifests));

      // All four ignore flags default to false, so by default `CreateAssertions` emits every
      // check: different rows, left-only rows, right-only rows and aggregates.
      optionGroup.Add(new BoolOption("IgnoreLeftOnlyRows", Strings.GridComparisonAssertion_CreateOptions_Ignore_left_only_rows,
          Strings.GridComparisonAssertion_CreateOptions_True_if_the_rows_only_appearing_in_the_left_grid_should_be_ignored, false));

      optionGroup.Add(new BoolOption("IgnoreRightOnlyRows", Strings.GridComparisonAssertion_CreateOptions_Ignore_right_only_rows,
          Strings.GridComparisonAssertion_CreateOptions_True_if_the_rows_only_appearing_in_the_right_grid_should_be_ignored, false));

      optionGroup.Add(new BoolOption("IgnoreDifferentRows", Strings.GridComparisonAssertion_CreateOptions_Ignore_different_rows,
          Strings.GridComparisonAssertion_CreateOptions_True_if_the_rows_that_differ_should_be_ignored, false));

      optionGroup.Add(new BoolOption("IgnoreAggregates", Strings.GridComparisonAssertion_CreateOptions_Ignore_aggregates,
          Strings.GridComparisonAssertion_CreateOptions_True_if_the_aggregated_comparisons_should_be_ignored, false));

      optionGroup.Add(new BoolOption("IncludeEqualRows", Strings.GridComparisonAssertion_CreateOptions_Include_equal_rows,
          Strings.GridComparisonAssertion_CreateOptions_True_if_equal_rows_should_be_included_in_the_difference_log_sent_to_the_server,
          false));

      // Besides whatever the numbers 200, 5 and 50000 mean to `Int32Option`, `ValidateParameters`
      // adds its own error once this value is above 5000.
      optionGroup.Add(new Int32Option("DifferenceLogRowLimit",
          Strings.GridComparisonAssertion_CreateOptions_Difference_log_maximum_size,
          Strings.GridComparisonAssertion_CreateOptions_The_maximum_number_of_differences_to_send_to_LegiTest_server,
          200, 5, 50000));

      // A value of 0 makes `CreateAssertions` use a fixed "no differences" message instead of
      // formatting the logger's row description into the failure text.
      optionGroup.Add(new Int32Option("TestOutputMessageRowLimit",
          Strings.GridComparisonAssertion_CreateOptions_Test_output_message_row_limit,
          Strings.GridComparisonAssertion_CreateOptions_The_number_of_rows_which_were_different_that_will_included_in_the_test_runner_message_on_failure_, 10, 0, 50));

      return optionGroup;
    }

    /// <summary>
    /// Only the two row limits are listed as parameterizable. `DifferenceLogRowLimit` reaches
    /// generated code through `GetParameterExpression`, while `TestOutputMessageRowLimit` is
    /// written in as literals.
    /// </summary>
    public override IEnumerable<string> ParameterizablePropertyNames
    {
      get
      {
        yield return PropertyHelper.GetPropertyName(() => DifferenceLogRowLimit);
        yield return PropertyHelper.GetPropertyName(() => TestOutputMessageRowLimit);
      }
    }

    /// <summary>
    /// Gathers every problem into one result rather than stopping at the first. For example, an
    /// empty manifest id plus a missing left grid gives two errors; the asset lookup is skipped
    /// because the id is empty.
    /// </summary>
    protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
    {
      return ValidationResultFactory.Create(errors =>
      {
        if (ManifestAssetUniqueId == Guid.Empty)
        {
          errors.Add(Strings.GridComparisonAssertion_ValidateParameters_No_comparison_manifest_asset_selected);
        }
        else if (this.GetAsset(ManifestAssetUniqueId) == null)
        {
          errors.Add(Strings.GridComparisonAssertion_ValidateParameters_Comparison_manifest_asset_selected_could_not_be_found);
        }

        // Resource checks run only when the assertion belongs to a test; a detached assertion is
        // validated only on the manifest and the row limit.
        if (OwningTest != null)
        {
          // Materialized once because the list is searched up to four times below.
          var testResources = GetAvailableTestResources().ToList();

          // Existence is checked first, and only then the type of the first matching resource; if
          // several resources share the key, only the first one's type is compared.
          if (!testResources.Any(x => x.ResourceKey == LeftGridResourceKey))
            errors.Add(Strings.GridComparisonAssertion_ValidateParameters_Left_grid_resource_not_created_by_any_previous_test_actions);
          else if (testResources.First(x => x.ResourceKey == LeftGridResourceKey).TypeName != typeof(IGrid).FullName)
            errors.Add(Strings.GridComparisonAssertion_ValidateParameters_Left_grid_resource_not_of_the_correct_type);

          if (!testResources.Any(x => x.ResourceKey == RightGridResourceKey))
            errors.Add(Strings.GridComparisonAssertion_ValidateParameters_Right_grid_resource_not_created_by_any_previous_test_actions);
          else if (testResources.First(x => x.ResourceKey == RightGridResourceKey).TypeName != typeof(IGrid).FullName)
            errors.Add(Strings.GridComparisonAssertion_ValidateParameters_Right_grid_resource_not_of_the_correct_type);      
        }

        // A limit above 5000 is reported through the same error list, even though its message is a
        // performance warning.
        if (DifferenceLogRowLimit > 5000) { errors.Add(Strings.GridComparisonAssertion_ValidateParameters_Large_values_for_the_difference_log_row_limit_may_cause_performance_issues_when_sending_or_viewing_results); }
      });
    }

    /// <summary>
    /// This and the properties below are thin views over `CreationParameters`; each key must match
    /// an option name from `CreateOptions`.
    /// </summary>
    public string LeftGridResourceKey
    {
      get { return CreationParameters.ComposedOptions<string>()["LeftGridResourceKey"]; }
      set { CreationParameters.ComposedOptions<string>()["LeftGridResourceKey"] = value; }
    }

    public string RightGridResourceKey
    {
      get { return CreationParameters.ComposedOptions<string>()["RightGridResourceKey"]; }
      set { CreationParameters.ComposedOptions<string>()["RightGridResourceKey"] = value; }
    }

    public Guid ManifestAssetUniqueId
    {
      get { return CreationParameters.ComposedOptions<Guid>()["ManifestAssetUniqueId"]; }
      set { CreationParameters.ComposedOptions<Guid>()["ManifestAssetUniqueId"] = value; }
    }

    public bool IgnoreLeftOnlyRows
    {
      get { return CreationParameters.BoolOptions["IgnoreLeftOnlyRows"]; }
      set { CreationParameters.BoolOptions["IgnoreLeftOnlyRows"] = value; }
    }

    public bool IgnoreRightOnlyRows
    {
      get { return CreationParameters.BoolOptions["IgnoreRightOnlyRows"]; }
      set { CreationParameters.BoolOptions["IgnoreRightOnlyRows"] = value; }
    }

    public bool IgnoreDifferentRows
    {
      get { return CreationParameters.BoolOptions["IgnoreDifferentRows"]; }
      set { CreationParameters.BoolOptions["IgnoreDifferentRows"] = value; }
    }

    public bool IgnoreAggregates
    {
      get { return CreationParameters.BoolOptions["IgnoreAggregates"]; }
      set { CreationParameters.BoolOptions["IgnoreAggregates"] = value; }
    }

    public bool IncludeEqualRows
    {
      get { return CreationParameters.BoolOptions["IncludeEqualRows"]; }
      set { CreationParameters.BoolOptions["IncludeEqualRows"] = value; }
    }

    public int DifferenceLogRowLimit
    {
      get { return CreationParameters.Int32Options["DifferenceLogRowLimit"]; }
      set { CreationParameters.Int32Options["DifferenceLogRowLimit"] = value; }
    }

    public int TestOutputMessageRowLimit
    {
      get { return CreationParameters.Int32Options["TestOutputMessageRowLimit"]; }
      set { CreationParameters.Int32Options["TestOutputMessageRowLimit"] = value; }
    }

    /// <summary>
    /// Emits, in order: manifest loading, the two grid fetches, then the nested using blocks.
    /// Unlike `ValidateParameters`, it looks the manifest up in the container and throws
    /// `InvalidOperationException` if the container does not hold it.
    /// </summary>
    public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
    {
      var manifestAsset = container.GetAsset(ManifestAssetUniqueId);
      if (manifestAsset == null)
        throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, Strings.GridComparisonAssertion_CreateStatements_Cannot_create_grid_comparison_assertion_for_asset_not_contained_in_the_test_suite_____0___, ManifestAssetUniqueId));

      // The emitted statements declare a variable named "manifest", which `comparerCreate` below
      // refers to by that name.
      foreach (var x in manifestAsset.ReadToVariable("manifest")) yield return x;

      // The left resource is bound to "expectedGrid" and, next, the right one to "actualGrid"; the
      // comparer receives them in that order.
      yield return context.TestResources.GetAsType(LeftGridResourceKey, typeof(IGrid), "expectedGrid");

      yield return context.TestResources.GetAsType(RightGridResourceKey, typeof(IGrid), "actualGrid");

      // Constructor arguments are passed as manifest, expected grid, actual grid; the variables
      // are referenced only by name, so they must match the names declared above.
      var comparerCreate =
          new CodeObjectCreateExpression(typeof(GridComparer),
              new CodeExpression[]
              {                    
                  new CodeVariableReferenceExpression("manifest"), new CodeVariableReferenceExpression("expectedGrid"), new CodeVariableReferenceExpression("actualGrid")
              });


      // Must match the variable name "comparer" that the outer using block declares further down.
      var comparer = new CodeVariableReferenceExpression("comparer");

      // Always set to true in generated code; no option controls it.
      var keepGridObjectsAlive = new CodeAssignStatement
      {
        Left = new CodePropertyReferenceExpression(comparer, "KeepGridObjectsAlive"),
        Right = new CodePrimitiveExpression(true)

      };

      // The flag values are read now and emitted as literals, so changing a property later has no
      // effect until the statements are generated again.
      var ignoreLeftOnlyRows = new CodeAssignStatement
      {
        Left = new CodePropertyReferenceExpression(comparer, "IgnoreLeftOnlyRows"),
        Right = new CodePrimitiveExpression(IgnoreLeftOnlyRows)
      };
      var ignoreRightOnlyRows = new CodeAssignStatement
      {
        Left = new CodePropertyReferenceExpression(comparer, "IgnoreRightOnlyRows"),
        Right = new CodePrimitiveExpression(IgnoreRightOnlyRows)
      };
      var ignoreDifferentRows = new CodeAssignStatement
      {
        Left = new CodePropertyReferenceExpression(comparer, "IgnoreDifferentRows"),
        Right = new CodePrimitiveExpression(IgnoreDifferentRows)
      };
      var ignoreAggregates = new CodeAssignStatement
      {
        Left = new CodePropertyReferenceExpression(comparer, "IgnoreAggregates"),
        Right = new CodePrimitiveExpression(IgnoreAggregates)
      };
      var includeEqualRows = new CodeAssignStatement
      {
        Left = new CodePropertyReferenceExpression(comparer, "IncludeEqualRows"),
        Right = new CodePrimitiveExpression(IncludeEqualRows)
      };

      // Inner block: `logger = comparer.Compare(TestOutputMessageRowLimit)`, with the assertion
      // statements from `CreateAssertions` as its body, so they run while the logger is still in
      // scope.
      var comparisonStatements = CodeDomHelpers.UsingStatement(typeof(IDifferenceLogger), "logger", new CodeMethodInvokeExpression(comparer, "Compare", new CodeExpression[] { new CodePrimitiveExpression(TestOutputMessageRowLimit) }),
        Strings.GridComparisonAssertion_CreateStatements_Run_the_comparison, CreateAssertions(container));

      // The flag assignments come before the comparison block, so `Compare` runs with the
      // configured settings.
      var result = new CodeStatement[] { keepGridObjectsAlive, ignoreLeftOnlyRows, ignoreRightOnlyRows, ignoreDifferentRows, ignoreAggregates, includeEqualRows }.Concat(comparisonStatements);

      // Outer block, which declares `comparer` and wraps the flag assignments and the inner logger
      // block.
      var comparerStatement = CodeDomHelpers.UsingStatement(typeof(GridComparer), "comparer",
        comparerCreate,
        Strings.GridComparisonAssertion_CreateStatements_Create_the_comparer, result);

      foreach (var x in comparerStatement) yield return x;
    }

    /// <summary>
    /// Produces the body of the inner using block; every expression here refers to the variable
    /// "logger" declared by that block.
    /// </summary>
    private IEnumerable<CodeStatement> CreateAssertions(ITestSuiteContainer container)
    {
      yield return new CodeCommentStatement(Strings.GridComparisonAssertion_GetAssertions_Get_the_difference_log_and_send_to_the_server);

      var @var = new CodeVariableReferenceExpression("logger");
      // Declares "differenceLog" from `logger.StopWritingAndGetLog`, passing the row limit as a
      // parameter expression so it can be supplied at run time.
      yield return new CodeVariableDeclarationStatement(typeof(DifferenceLog), "differenceLog",
        new CodeMethodInvokeExpression(@var, "StopWritingAndGetLog", GetParameterExpression(() => DifferenceLogRowLimit)));

      // The difference log is always pushed as a result, with null as the expected value, before
      // any of the conditional checks below.
      foreach(var x in container.GenerationTarget.AssertEmitter.PushAssertResult(UniqueId, Name, Strings.GridComparisonAssertion_GetAssertions_Result_Grid, new CodePrimitiveExpression(null), new CodeVariableReferenceExpression("differenceLog"))) yield return x;


      // Assert that rows with differences do not exist
      if (!IgnoreDifferentRows) {
        // Generated formatting uses the current culture of the running test, not the invariant
        // culture.
        CodePropertyReferenceExpression cultureInfo = new CodePropertyReferenceExpression(new CodeTypeReferenceExpression(typeof(CultureInfo)), "CurrentCulture");

        // With limit 10 this emits `string.Format(CultureInfo.CurrentCulture, <format>,
        // logger.DifferentRowsValueDescription)`; with limit 0 it emits the constant message only.
        var invokeRowDifferenceFormat = TestOutputMessageRowLimit > 0 
          ? (new CodeMethodInvokeExpression(
            new CodeTypeReferenceExpression(typeof(string)), 
            "Format",
            cultureInfo, 
            new CodePrimitiveExpression(Strings.GridComparisonAssertion_GetAssertions_RowDifferencesFormat), 
            new CodePropertyReferenceExpression(@var, "DifferentRowsValueDescription"))) 
          : (CodeExpression) new CodePrimitiveExpression(Strings.GridComparisonAssertion_GetAssertions_Expected_no_differences_between_result_sets);

        // Fails the generated test unless `logger.DifferentRows` equals 0.
        foreach(var x in container.GenerationTarget.AssertEmitter.Equal(UniqueId, Name, Strings.GridComparisonAssertion_GetAssertions_Different_Rows, new CodePrimitiveExpression(0), new CodePropertyReferenceExpression(@var, "DifferentRows"), invokeRowDifferenceFormat )) yield return x;  
      }

      // Assert that rows only exist in left results do not exist
      if (!IgnoreLeftOnlyRows)
      {                
        // The concatenation happens in generated code, appending `logger.LeftOnlyRowsDescription`
        // to the fixed message at run time.
        var caseMessage =
          new CodeBinaryOperatorExpression(
            new CodePrimitiveExpression(Strings.GridComparisonAssertion_Expected_to_find_0_rows_that_exist_only_in_the_left_result_set),
            CodeBinaryOperatorType.Add,
            new CodePropertyReferenceExpression(@var, "LeftOnlyRowsDescription"));
        // Fails the generated test unless `logger.LeftOnlyRows` equals 0.
        foreach(var x in container.GenerationTarget.AssertEmitter.Equal(UniqueId, Name, Strings.GridComparisonAssertion_GetAssertions_Expected_Only_Rows, new CodePrimitiveExpression(0), new CodePropertyReferenceExpression(@var, "LeftOnlyRows"), caseMessage)) yield return x; 
      }

      // Assert that rows only exist in right results do not exist
      if (!IgnoreRightOnlyRows)
      {                
        // Same pattern as the left-only check, appending `logger.RightOnlyRowsDescription` at run
        // time.
        var caseMessage =
          new CodeBinaryOperatorExpression(
            new CodePrimitiveExpression(Strings.GridComparisonAssertion_Expected_to_find_0_rows_that_exist_only_in_the_right_result_set),
            CodeBinaryOperatorType.Add,
            new CodePropertyReferenceExpression(@var, "RightOnlyRowsDescription"));
        // Fails the generated test unless `logger.RightOnlyRows` equals 0.
        foreach (var x in container.GenerationTarget.AssertEmitter.Equal(UniqueId, Name, Strings.GridComparisonAssertion_GetAssertions_Actual_Only_Rows, new CodePrimitiveExpression(0), new CodePropertyReferenceExpression(@var, "RightOnlyRows"),
          caseMessage)) yield return x;
      }

      // Assert that aggregates are always equal
      if (!IgnoreAggregates)
      {             
        // Expects `logger.AggregatesOutOfTolerance` to be 0; here the message is passed as a plain
        // string rather than as a code expression.
        foreach(var x in container.GenerationTarget.AssertEmitter.Equal(UniqueId, Name, Strings.GridComparisonAssertion_GetAssertions_Aggregates_Out_Of_Tolerance, new CodePrimitiveExpression(0), new CodePropertyReferenceExpression(@var, "AggregatesOutOfTolerance"), Strings.GridComparisonAssertion_Expected_to_find_0_aggregations_whose_values_were_out_of_tolerance)) yield return x;
      }
    }

    /// <summary>
    /// Reports the manifest id even when none is selected, in which case the value is `Guid.Empty`.
    /// </summary>
    public override IEnumerable<Guid> GetUsedAssetUniqueIds()
    {
      yield return ManifestAssetUniqueId;
    }

    /// <summary>
    /// Yields the left key and then the right key, whatever they hold, including null when unset.
    /// </summary>
    public override IEnumerable<string> InspectedResourceKeys
    {
      get
      {
        yield return LeftGridResourceKey;
        yield return RightGridResourceKey;
      }
    }

    /// <summary>
    /// Yields nothing; the only value this assertion reports goes through `PushAssertResult` in the
    /// generated code.
    /// </summary>
    public override IEnumerable<ITestAssertValue> EmittedAssertValues
    {
      get
      {
        yield break;
      }
    }
  }
}
