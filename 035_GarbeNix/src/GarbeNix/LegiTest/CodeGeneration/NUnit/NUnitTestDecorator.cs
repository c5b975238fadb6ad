/*
 * Supplies the NUnit version of the test decorator, mapping the generic hooks onto NUnit
 * attributes. Data-driven tests are fed through TestCaseSource rather than a file.
 * ProcessDataEmitterMethod adds a static "<emitter name>Transform" method that calls the emitter
 * and passes its grid to DataSourceEmitter.Transform. PrepareDataDrivenTestMethod points
 * TestCaseSource at "<test name>DataSourceEmitterTransform" and turns each grid column into a
 * method parameter. The names only meet when the emitter is named after the test: test "Foo" looks
 * for "FooDataSourceEmitterTransform", which the emitter "FooDataSourceEmitter" produces. Outcome
 * and name checks read NUnit's static TestContext.CurrentContext, so no field is injected.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using App.TestGeneration;
using NUnit.Framework;
using NUnit.Framework.Interfaces;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.CodeGeneration.Helper;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.CodeGeneration.NUnit
{
    public class NUnitTestDecorator : TestDecorator
    {
        public NUnitTestDecorator()
        {
        }

        protected override Type TestFixtureAttributeType
        {
            get { return typeof(TestFixtureAttribute); }
        }

        protected override Type TestAttributeType
        {
            get { return typeof(TestAttribute); }
        }

        protected override Type TestCategoryAttributeType
        {
            get { return typeof(CategoryAttribute); }
        }

        protected override Type GroupSetupAttributeType
        {
            get { return typeof(TestFixtureSetUpAttribute); }
        }

        protected override Type SetupAttributeType
        {
            get { return typeof(SetUpAttribute); }
        }

        protected override Type TeardownAttributeType
        {
            get { return typeof(TearDownAttribute); }
        }

        protected override Type GroupTeardownAttributeType
        {
            get { return typeof(TestFixtureTearDownAttribute); }
        }

        /// <summary>
        /// Builds "TestContext.CurrentContext.Result.Outcome.Status == TestStatus.&lt;resultProperty&gt;"
        /// in the generated code; resultProperty must name a TestStatus member or the generated
        /// code will not compile.
        /// </summary>
        private static CodeBinaryOperatorExpression TestStatusExpression(string resultProperty)
        {
            return new CodeBinaryOperatorExpression(
                new CodePropertyReferenceExpression(
                    new CodePropertyReferenceExpression(
                        new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(
                            new CodeTypeReferenceExpression(typeof(TestContext)), "CurrentContext"), "Result"), "Outcome"), "Status"),
                CodeBinaryOperatorType.ValueEquality,
                new CodePropertyReferenceExpression(
                    new CodeTypeReferenceExpression(typeof(TestStatus)), resultProperty));
        }

        /// <summary>
        /// Unlike the MSTest version, this adds a new member to the type instead of annotating the
        /// emitter method, which is why type is also null-checked here.
        /// </summary>
        public override void ProcessDataEmitterMethod(CodeTypeDeclaration type, CodeMemberMethod method, IDataDrivenDataTarget target,
            IGenerationContext context)
        {
            if (type == null) throw new ArgumentNullException("type");
            if (method == null) throw new ArgumentNullException("method");
            if (target == null) throw new ArgumentNullException("target");
            if (context == null) throw new ArgumentNullException("context");

            // Static and public, so TestCaseSource can reach it; it returns a sequence of object[]
            // argument sets.
            var transformMethod = new CodeMemberMethod
            {
                Attributes = MemberAttributes.Static | MemberAttributes.Public,
                Name = method.Name + "Transform",
                ReturnType = new CodeTypeReference(typeof(IEnumerable<object[]>))
            };
            
            transformMethod.Comments.Add(new CodeCommentStatement(GenerationResources.NUnitTestDecorator_ProcessDataEmitterMethod_Transform_method_to_transform_the_loaded_grid_for_the_NUnit_TestCaseSource_attribute));
            // Calls the emitter by its bare name from a static method, so the generated code
            // compiles only if the emitter method is static in the same class.
            transformMethod.Statements.Add(new CodeVariableDeclarationStatement(typeof (IGrid), "grid",
                new CodeMethodInvokeExpression(null, method.Name)));
            transformMethod.Statements.Add(new CodeMethodReturnStatement(
                new CodeMethodInvokeExpression(
                    new CodeTypeReferenceExpression(typeof(DataSourceEmitter)), "Transform", new CodeVariableReferenceExpression("grid"))));

            type.Members.Add(transformMethod);
            
        }

        /// <summary>
        /// Prepares a data driven test method for called generated
        /// code to load a data source.
        /// </summary>
        /// <param name="method">the method</param>
        public override void PrepareDataDrivenTestMethod(CodeMemberMethod method,
                                                         IDataDrivenDataTarget target,
                                                         IGenerationContext context)
        {
            if (method == null) throw new ArgumentNullException("method");
            if (target == null) throw new ArgumentNullException("target");
            if (context == null) throw new ArgumentNullException("context");

            // The source name is a string literal: a test method "Foo" gets
            // [TestCaseSource("FooDataSourceEmitterTransform")], which has to match a transform
            // generated by ProcessDataEmitterMethod.
            method.CustomAttributes.Add(new CodeAttributeDeclaration(
                new CodeTypeReference(typeof(TestCaseSourceAttribute)),
                new CodeAttributeArgument(
                    new CodePrimitiveExpression(method.Name + "DataSourceEmitterTransform"))));

            AddDataSourceResourceAssignments(method, target, context, GetParameterReference);
        }

        /// <summary>
        /// Adds one parameter of columnType to the test method for each column and returns a
        /// reference to it, so assignments read the value NUnit passes in.
        /// </summary>
        private static CodeVariableReferenceExpression GetParameterReference(
            CodeMemberMethod testMethod,
            GridColumn column,
            NameSet uniqueNames,
            Type columnType)
        {
            var parameterName = GetParameterName(column.ColumnName, uniqueNames);
            testMethod.Parameters.Add(new CodeParameterDeclarationExpression(columnType, parameterName));
            return new CodeVariableReferenceExpression(parameterName);
        }

        /// <summary>
        /// Lower-cases only the first character and lets uniqueNames resolve clashes: "CustomerId"
        /// becomes "customerId" and "X" becomes "x". An empty name reaches GetUniqueName as "", and
        /// a null name throws on the Length check.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "Is for camel casing.")]
        static private string GetParameterName(string columnName, INameSet uniqueNames)
        {
            if (columnName.Length < 2)
                return uniqueNames.GetUniqueName(columnName.ToLowerInvariant());
            return uniqueNames.GetUniqueName(columnName.Substring(0, 1).ToLowerInvariant() + columnName.Substring(1));
        }

        #region TestDecorator Members

        public override CodeExpression IsTestPassedExpression
        {
            get { return TestStatusExpression("Passed"); }
        }

        public override CodeExpression IsTestFailedExpression
        {
            get { return TestStatusExpression("Failed"); }
        }

        public override CodeExpression IsTestInconclusiveExpression
        {
            get { return TestStatusExpression("Inconclusive"); }
        }

        /// <summary>
        /// Unlike MSTest, skipping is a real status check here, against TestStatus.Skipped.
        /// </summary>
        public override CodeExpression IsTestSkippedExpression
        {
            get { return TestStatusExpression("Skipped"); }
        }

        /// <summary>
        /// Emits TestContext.CurrentContext.Test.Name, a static lookup, so it works without any
        /// per-instance field.
        /// </summary>
        public override CodeExpression CurrentTestNameExpression
        {
            get
            {
                return new CodePropertyReferenceExpression(
                    new CodePropertyReferenceExpression(
                        new CodePropertyReferenceExpression(
                            new CodeTypeReferenceExpression(typeof(TestContext)), "CurrentContext"), "Test"), "Name");
            }
        }

        #endregion
    }
}
