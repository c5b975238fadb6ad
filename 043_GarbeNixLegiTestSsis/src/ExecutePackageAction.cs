/*
 * Defines a test step that executes no package itself; it emits CodeDom statements into a
 * generated test. The generated code fetches a loaded package and its action provider from test
 * resources, calls Execute with an out messages string, and can assert that the boolean result is
 * true. It then stores that result under a target resource key. The constructor's option group
 * defines the settings, which the properties read and write through CreationParameters under the
 * same keys. GeneratedTestResources advertises the stored boolean so later steps can find it, and
 * validation checks both keys.
 */
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssis;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.Ssis.Properties;
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Linq;

namespace GarbeNix.LegiTest.Ssis
{
   public class ExecutePackageAction : TestStepAction
   {
      internal const string ActionName = "Execute Package";

      public static readonly Guid UniqueActionTypeId = new Guid("7609238B-AEF6-4BB8-9EBA-2B2F2575AB25");

      #region Constructors

      /// <summary>
      /// Passing the option group to the base constructor makes the option keys that the properties
      /// index into available.
      /// </summary>
      public ExecutePackageAction()
         : base(UniqueActionTypeId, GenerateOptions())
      {
         Name = ActionName;
         TestCategory = SsisTestCategory.Instance;
         IconGeometry = "M5.2540003,9.8269997 L6.9260002,9.8269997 6.9260002,11.499 5.2540003,11.499 z M7.7250001,7.3559997 L9.3980002,7.3559997 9.3980002,9.0279996 7.7250001,9.0279996 z M5.2540003,7.3559997 L6.9260002,7.3559997 6.9260002,9.0279996 5.2540003,9.0279996 z M3.5500002,1.7810001 L8.8210001,1.7810001 12.83,5.7349997 12.83,14 1.8300002,14 1.8300002,5.3499994 3.0800002,4.0999994 3.0800002,12.75 11.58,12.75 11.57,6.1069996 8.5910001,6.1069996 8.5910001,3.0309997 4.1480001,3.0309997 4.4740002,2.7049994 z M0,0 L2.7070003,2.7059999 0,5.4129996 z";
      }

      /// <summary>
      /// Each option name here must match the key string used by the matching property, or the
      /// property lookups will not find the option. The package option accepts only resources whose
      /// type is PackageHolder.
      /// </summary>
      private static IOptionGroup GenerateOptions()
      {
         var grp = new OptionGroup("ExecutePackageAction", ActionName, "Execute an SSIS Package");
         grp.Add(new TestResourceOption("PackageHolderKey", "Package", "The package loaded for execution", new[] { typeof(PackageHolder).FullName }));
         grp.Add(new GeneratedResourceKeyOption("TargetResourceKey", "Resource key", "The key to give to the result of the package placed in the test resources", false));
         grp.Add(new BoolOption("FailOnPackageFailure", "Fail on package failure", "True if the test should fail if the package does not execute", true));

         return grp;
      }

      #endregion

      #region Methods

      /// <summary>
      /// The variable names "package", "actionProvider", "messages" and "executionResult" are plain
      /// strings. They must match the names given to GetResourceWithActionProvider and reused
      /// below. The order matters: the package statements declare the variables before Execute
      /// references them.
      /// </summary>
      public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
      {
         #region Actual code...

         container.AddAssemblyReferenceFor(typeof(SsisSourceProviderBase));

         foreach (var statement in PackageHolder.GetResourceWithActionProvider(context, PackageHolderKey, "package", "actionProvider"))
         {
            yield return statement;
         }

         // The variable is declared without an initializer; this is valid only because the Execute
         // call assigns it as an out argument.
         yield return new CodeVariableDeclarationStatement(typeof(string), "messages");
         yield return new CodeVariableDeclarationStatement(typeof(bool), "executionResult", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("actionProvider"), "Execute", new CodeVariableReferenceExpression("package"), new CodeDirectionExpression(FieldDirection.Out, new CodeVariableReferenceExpression("messages"))));
         
         var resultReference = new CodeVariableReferenceExpression("executionResult");
         // When this is false, no assertion is emitted. The result is still stored, so a failed
         // run shows up only as a false resource value.
         if (FailOnPackageFailure)
         {
            // The concatenation is emitted as an expression, so the messages text is joined when
            // the generated test runs, not now.
            var failMessage = new CodeBinaryOperatorExpression(new CodePrimitiveExpression("Package execution failed: "), CodeBinaryOperatorType.Add, new CodeVariableReferenceExpression("messages"));
            foreach (var statement in container.GenerationTarget.AssertEmitter.True(UniqueId, Name, Strings.ExecutePackageAction_CreateStatements_Package_Execution_Result, resultReference, new CodePrimitiveExpression(true), resultReference, failMessage))
            {
               yield return statement;
            }
         }

         // The result is stored under TargetResourceKey on both paths, matching the boolean
         // resource declared by GeneratedTestResources.
         yield return context.TestResources.Store(TargetResourceKey, resultReference);

         #endregion
      }

      /// <summary>
      /// The package key is checked only when the action belongs to a test or group, because only
      /// then are earlier actions' resources available. The target key is checked in every case.
      /// </summary>
      protected sealed override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
      {
         return ValidationResultFactory.Create((errors) =>
         {
            if (OwningTest != null || OwningGroup != null)
            {
               var availableResources = GetAvailableTestResources().ToList();

               // A whitespace-only key passes this check. It then fails the lookup below unless
               // some resource has exactly that key.
               if (String.IsNullOrEmpty(PackageHolderKey))
               {
                  errors.Add("No resource key specified for the package to execute");
               }
               else if (!availableResources.Any(x => x.ResourceKey == this.PackageHolderKey))
               {
                  errors.Add("Resource for the package to execute not created by any previous test actions");
               }
            }
            if (String.IsNullOrWhiteSpace(this.TargetResourceKey))
            {
               errors.Add("No target resource key specified");
            }
         });
      }

      #endregion

      #region Properties

      /// <summary>
      /// Unlike the other two settings, this value lives in the ComposedOptions&lt;String&gt; store
      /// rather than StringOptions.
      /// </summary>
      public string PackageHolderKey
      {
         get
         {
            return this.CreationParameters.ComposedOptions<String>()["PackageHolderKey"];
         }
         set
         {
            this.CreationParameters.ComposedOptions<String>()["PackageHolderKey"] = value;
         }
      }

      public string TargetResourceKey
      {
         get
         {
            return this.CreationParameters.StringOptions["TargetResourceKey"];
         }
         set
         {
            this.CreationParameters.StringOptions["TargetResourceKey"] = value;
         }
      }

      public bool FailOnPackageFailure
      {
         get
         {
            return this.CreationParameters.BoolOptions["FailOnPackageFailure"];
         }
         set
         {
            this.CreationParameters.BoolOptions["FailOnPackageFailure"] = value;
         }
      }

      /// <summary>
      /// The action references no assets, so the sequence is empty.
      /// </summary>
      public sealed override IEnumerable<Guid> GetUsedAssetUniqueIds()
      {
         yield break;
      }

      /// <summary>
      /// Exactly one resource is declared: a boolean keyed by TargetResourceKey, which lets later
      /// actions pass validation when they reference it.
      /// </summary>
      public sealed override IEnumerable<ITestResource> GeneratedTestResources
      {
         get
         {
            yield return new TestResource(this, this.TargetResourceKey, typeof(bool).FullName, "Package result");
         }
      }

      #endregion
   }
}
