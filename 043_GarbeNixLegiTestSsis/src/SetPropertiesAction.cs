/*
 * Builds a test action that emits CodeDom statements setting properties on an SSIS package loaded
 * by an earlier action. The constructor hands the base class a fixed type id, the display name and
 * the option group from GetProperties. CreateStatements first yields the statements that fetch the
 * package resource into variables named package and actionProvider, then one SetProperty call per
 * configured property entry. Those variable names must stay in step between the two halves of
 * CreateStatements.
 */
using System.CodeDom;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using System;
using System.Collections.Generic;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Action that sets properties on a loaded package.
    /// </summary>
    public class SetPropertiesAction : PropertiesAction
    {
        /// <summary>
        /// The display name of this action.
        /// </summary>
        internal const string ActionName = "Set Properties";

        /// <summary>
        /// The unique identifier for this action type.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("25F73EE8-1E77-4504-8B5C-87B98466E3BC");

        /// <summary>
        /// Initializes a new instance of the <see cref="SetPropertiesAction" /> class.
        /// </summary>
        public SetPropertiesAction() : base(UniqueActionTypeId, GetProperties(), ActionName)
        {
            this.IconGeometry = "M6.1126704,4.4759998 L7.2236704,7.0019998 4.4916706,6.0970001 z M3.1066706,1.177 L5.5506706,3.6229999 3.6066706,5.5669999 1.1616703,3.122 z M9.1083312,0.00074810439 C9.7488217,-0.0055996263 10.39042,0.11421874 10.99267,0.36000011 L7.8906702,3.4619999 C7.3506703,4.0009999 7.7236704,4.7849998 8.4686703,5.5300002 9.2156701,6.2769999 9.99867,6.6490001 10.53867,6.1100001 L13.64067,3.0079999 C14.356671,4.7600002 14.002671,6.8449998 12.58167,8.2659998 11.198671,9.6520004 9.1806702,10.023 7.4586706,9.3780002 L7.4526705,9.3739996 C6.6406702,10.189 3.2506704,13.576 3.2506704,13.576 2.4786705,14.347 1.1946705,13.936 0.62967045,13.371 0.063670456,12.806 -0.34732955,11.521 0.42367054,10.749 0.42367045,10.749 2.6676704,8.5050001 3.9416704,7.2319998 L9.4996705,9.0719995 6.9346704,3.2409999 5.4466705,1.7510001 C5.5396704,1.639 5.6286706,1.524 5.7336707,1.418 6.6668581,0.48481247 7.8855757,0.012866185 9.1083312,0.00074810439 z M1.7976704,1.9539925E-14 C1.8996704,-2.7903173E-08 1.9596705,0.029999971 2.0156705,0.085999878 L2.3996705,0.47000003 0.45467056,2.4149999 0.082670539,2.043 C-0.031329546,1.929 -0.026329547,1.7209999 0.095670372,1.4579999 0.21467046,1.202 0.42967046,0.91499999 0.7196706,0.62600002 1.1166704,0.22899997 1.5106705,0.00099997214 1.7976704,1.9539925E-14 z";
        }

        /// <summary>
        /// Builds the option group that defines what a user configures for this action: one package
        /// resource and a list of property entries.
        /// </summary>
        private static IOptionGroup GetProperties()
        {
            var properties = new OptionGroup("SetPropertiesAction", ActionName, "Set properties on an SSIS Package");
            // The resource picker is limited to the full type name of PackageHolder, so only
            // loaded-package resources can be chosen.
            properties.Add(new TestResourceOption("PackageHolderKey", "Package", "The loaded package on which to set properties", new[] { typeof(PackageHolder).FullName }));
            properties.Add(new ListOfPropertyAccessItemOption("Properties", "Properties", "The property references to set"));

            return properties;
        }

        /// <inheritdoc />
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // The string arguments name the variables the generated code declares; the SetProperty
            // calls below refer to the same names, so renaming one side alone breaks the generated
            // code.
            foreach (var statement in PackageHolder.GetResourceWithActionProvider(context, PackageHolderKey, "package", "actionProvider"))
            {
                yield return statement;
            }

            // Emits one statement per entry, in list order; with an empty list only the package
            // lookup statements are produced.
            foreach (var property in this.Properties)
            {
                // For an entry whose Path is "MyProp", this builds
                // actionProvider.SetProperty(package, "MyProp", value), where the value is the
                // expression returned by GetExpandedExpression for ValueOrResourceKey.
                var setMethod = new CodeMethodInvokeExpression(
                    new CodeVariableReferenceExpression("actionProvider"),
                    "SetProperty",
                    new CodeVariableReferenceExpression("package"),
                    new CodePrimitiveExpression(property.Path),
                    FileExpressionHelper.GetExpandedExpression(property.ValueOrResourceKey));

                yield return new CodeExpressionStatement(setMethod);
            }
        }

        /// <inheritdoc />
        public override ElementEditor CreateUserEditorControl()
        {
            return new PropertyAccessEditor(true);
        }

        /// <inheritdoc />
        public sealed override IEnumerable<ITestResource> GeneratedTestResources
        {
            // Yields nothing, so this action contributes no test resources; being sealed,
            // subclasses cannot add any.
            get { yield break; }
        }
    }
}
