/*
 * Supplies the MSTest-specific pieces of the CodeDOM test generator. An assert emitter maps
 * comparisons and type checks onto MSTest's Assert class, and a test decorator picks the MSTest
 * attribute types and adds a TestContext to each generated class. Data-driven tests are tied
 * together by one file name built from the owning test's UniqueId: PrepareDataDrivenTestMethod
 * points a DataSource attribute at it and emits code that deletes it afterwards, and
 * ProcessDataEmitterMethod tags the emitter method with the same name. Every generated outcome or
 * test-name check reads the `_testContext` field that ProcessTestType adds, so generated code only
 * compiles if that call has run on the class.
 */
using System;
using System.CodeDom;
using System.IO;
using App.TestGeneration;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.CodeGeneration.Helper;
using GarbeNix.LegiTest.Contracts.Generation;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.CodeGeneration.MSTest
{
    /// <summary>
    /// Fills in the base emitter's abstract hooks with MSTest's Assert class and the exception type
    /// MSTest throws when an assertion fails.
    /// </summary>
    public class MSTestAssertEmitter : global::GarbeNix.LegiTest.CodeGeneration.AssertEmitter
    {
        public MSTestAssertEmitter()
        {
        }

        /// <summary>
        /// Also used by IsOfTypeExpression below as the target of the IsInstanceOfType call.
        /// </summary>
        protected override Type AssertType
        {
            get { return typeof(Microsoft.VisualStudio.TestTools.UnitTesting.Assert); }
        }

        public override Type FrameworkExceptionType
        {
            get { return typeof (AssertFailedException); }
        }

        /// <summary>
        /// Builds the CodeDOM expression "expected &gt; actual" and hands it to the base True
        /// emitter, so the generated check passes when the expected side is larger; for example,
        /// expected 5 and actual 3 give 5 &gt; 3, which is true. Both references are checked for
        /// null before any CodeDOM is built.
        /// </summary>
        public override System.Collections.Generic.IEnumerable<CodeStatement> GreaterThan(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message)
        {
            if (expectedExpression == null) throw new ArgumentNullException("expectedExpression");
            if (actualExpression == null) throw new ArgumentNullException("actualExpression");
            return True(elementId, sourceElementName, assertTitle, new CodeBinaryOperatorExpression(expectedExpression.Expression, CodeBinaryOperatorType.GreaterThan, actualExpression.Expression), expectedExpression, actualExpression, message);
        }

        /// <summary>
        /// Mirror of GreaterThan with the operands kept in the same order: expected 3 and actual 5
        /// give 3 &lt; 5, which is true.
        /// </summary>
        public override System.Collections.Generic.IEnumerable<CodeStatement> LessThan(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message)
        {
            if (expectedExpression == null) throw new ArgumentNullException("expectedExpression");
            if (actualExpression == null) throw new ArgumentNullException("actualExpression");
            return True(elementId, sourceElementName, assertTitle, new CodeBinaryOperatorExpression(expectedExpression.Expression, CodeBinaryOperatorType.LessThan, actualExpression.Expression), expectedExpression, actualExpression, message);
        }

        /// <summary>
        /// Emits Assert.IsInstanceOfType(actual, typeof(expectedType), message); only
        /// actualExpression is null-checked, and message is passed through as given.
        /// </summary>
        protected override CodeExpression IsOfTypeExpression(Type expectedType, CodeReferenceExpression actualExpression, CodeExpression message)
        {
            if (actualExpression == null) throw new ArgumentNullException("actualExpression");
            return new CodeMethodInvokeExpression(
                new CodeTypeReferenceExpression(AssertType),
                "IsInstanceOfType",
                new CodeExpression[]
                    {actualExpression.Expression, new CodeTypeOfExpression(expectedType), message});
        }
    }

    /// <summary>
    /// Maps the generic fixture, test, category and setup/teardown hooks onto MSTest attributes,
    /// and builds outcome checks from the instance TestContext.
    /// </summary>
    public class MSTestTestDecorator : TestDecorator
    {
        public MSTestTestDecorator()
        { 
        }

        protected override Type TestFixtureAttributeType
        {
            get { return typeof(TestClassAttribute); }
        }

        protected override Type TestAttributeType
        {
            get { return typeof(TestMethodAttribute); }
        }

        protected override Type TestCategoryAttributeType
        {
            get { return typeof(TestCategoryAttribute); }
        }

        /// <summary>
        /// MSTest expects a ClassInitialize method to take a TestContext argument, which
        /// ProcessGroupSetupMethod adds.
        /// </summary>
        protected override Type GroupSetupAttributeType
        {
            get { return typeof(ClassInitializeAttribute); }
        }

        protected override Type SetupAttributeType
        {
            get { return typeof(TestInitializeAttribute); }
        }

        protected override Type TeardownAttributeType
        {
            get { return typeof(TestCleanupAttribute); }
        }

        protected override Type GroupTeardownAttributeType
        {
            get { return typeof(ClassCleanupAttribute); }
        }

        /// <summary>
        /// The base processing runs first, even when type is null; after that, a null type is
        /// skipped without adding any members.
        /// </summary>
        public override void ProcessTestType(CodeTypeDeclaration type)
        {
            base.ProcessTestType(type);

            if (type != null)
            {
                // The field name must match the one used in TestContextReferenceExpression,
                // because all generated outcome and test-name expressions read this field.
                type.Members.Add(new CodeMemberField(typeof(TestContext), "_testContext"));
                // MSTest sets a public TestContext property on the test instance; the setter
                // stores the value in _testContext and the getter returns it.
                var testContextProperty = new CodeMemberProperty
                {
                    HasGet = true,
                    HasSet = true,
                    Type = new CodeTypeReference(typeof(TestContext)),
                    Name = "TestContext",
                    Attributes = MemberAttributes.Public
                };
                testContextProperty.GetStatements.Add(
                    new CodeMethodReturnStatement(
                        TestContextReferenceExpression
                        ));
                testContextProperty.SetStatements.Add(
                    new CodeAssignStatement(
                        TestContextReferenceExpression,
                        new CodePropertySetValueReferenceExpression()
                    ));
                type.Members.Add(testContextProperty);

            }
        }

        /// <summary>
        /// Produces "this._testContext.CurrentTestOutcome ==
        /// UnitTestOutcome.&lt;resultProperty&gt;"; resultProperty must name a UnitTestOutcome
        /// member, or the generated code will not compile.
        /// </summary>
        private static CodeBinaryOperatorExpression TestOutcomeExpression(string resultProperty)
        {
            return new CodeBinaryOperatorExpression(
                new CodePropertyReferenceExpression(TestContextReferenceExpression, "CurrentTestOutcome"),
                CodeBinaryOperatorType.ValueEquality,
                new CodePropertyReferenceExpression(
                    new CodeTypeReferenceExpression(typeof(UnitTestOutcome)), resultProperty));
        }

        #region TestDecorator Members

        public override CodeExpression IsTestPassedExpression
        {
            get { return TestOutcomeExpression("Passed"); }
        }

        public override CodeExpression IsTestFailedExpression
        {
            get { return TestOutcomeExpression("Failed"); }
        }

        public override CodeExpression IsTestInconclusiveExpression
        {
            get { return TestOutcomeExpression("Inconclusive"); }
        }

        /// <summary>
        /// No outcome check is made here; the generated code receives the literal false, so any
        /// branch guarded by this expression never runs.
        /// </summary>
        public override CodeExpression IsTestSkippedExpression
        {
            get { return new CodePrimitiveExpression(false); }
        }

        public override CodeExpression CurrentTestNameExpression
        {
            get
            {
                return new CodePropertyReferenceExpression(
                    TestContextReferenceExpression, "TestName");
            }
        }

        /// <summary>
        /// Builds a new "this._testContext" expression on each read, so callers get their own node
        /// for each place it is inserted.
        /// </summary>
        private static CodeFieldReferenceExpression TestContextReferenceExpression
        {
            get
            {
                return new CodeFieldReferenceExpression(
                    new CodeThisReferenceExpression()
                        , "_testContext");
            }
        }
        #endregion

        /// <summary>
        /// Null is rejected before the base call; the context parameter is appended after the base
        /// has processed the method.
        /// </summary>
        public override void ProcessGroupSetupMethod(CodeMemberMethod method)
        {
            if (method == null) throw new ArgumentNullException("method");
            base.ProcessGroupSetupMethod(method);

            method.Parameters.Add(
                new CodeParameterDeclarationExpression(
                    typeof(TestContext),
                    "context"
                    ));
        }

        /// <summary>
        /// The order is: the DataSource attribute, then per-column value assignments built by
        /// GetParameterReference, then code that deletes the data file. The deletion therefore runs
        /// after the generated test has read its row values.
        /// </summary>
        public override void PrepareDataDrivenTestMethod(
            CodeMemberMethod method, 
            IDataDrivenDataTarget target, 
            IGenerationContext context)
        {
            if (method == null) throw new ArgumentNullException("method");
            if (target == null) throw new ArgumentNullException("target");
            if (context == null) throw new ArgumentNullException("context");

            AddDataSourceAttribute(method, target);

            AddDataSourceResourceAssignments(method, target, context, GetParameterReference);

            // The same "<UniqueId>.xml" name, with the GUID in "D" format (hyphenated, no braces),
            // is built in AddDataSourceAttribute and ProcessDataEmitterMethod; all three must stay
            // identical.
            var fileName =
                new CodePrimitiveExpression(target.OwningTest.UniqueId.ToString("D") + ".xml");
            var fileTypeRef = new CodeTypeReferenceExpression(typeof(File));
            method.Statements.Add(new CodeCommentStatement(GenerationResources.MSTestTestDecorator_PrepareDataDrivenTestMethod_Clean_up_the_data_source_file));
            method.Statements.Add(new CodeConditionStatement(new CodeMethodInvokeExpression(
                fileTypeRef,
                "Exists",
                fileName),
                   new CodeExpressionStatement(
                        new CodeMethodInvokeExpression(
                            fileTypeRef,
                            "Delete",
                            fileName))));
            // An empty snippet, which puts a blank line after the cleanup block in the generated
            // source.
            method.Statements.Add(new CodeSnippetStatement());
        }

        /// <summary>
        /// Data reaches MSTest data-driven tests through the current row rather than through method
        /// parameters. This emits DataSourceEmitter.Read(typeof(columnType),
        /// TestContext.DataRow["&lt;clean name&gt;"].ToString()). The key is passed through
        /// NameCleaner.GetCleanName, so it must equal the column name used for the data file.
        /// </summary>
        private CodeMethodInvokeExpression GetParameterReference(
            CodeMemberMethod testMethod,
            GridColumn column,
            NameSet uniqueNames,
            Type columnType)
        {
            var prop = new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(null, "TestContext"), "DataRow");
            var indexer = new CodeIndexerExpression(prop, new CodePrimitiveExpression(NameCleaner.GetCleanName(column.ColumnName)));
            var cast = new CodeMethodInvokeExpression(indexer, "ToString");

            var get = new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(DataSourceEmitter)), "Read");
            var CSString = new CodeTypeOfExpression(columnType);
            return new CodeMethodInvokeExpression(get, CSString, cast);
        }

        /// <summary>
        /// Attaches [DataSource("Microsoft.VisualStudio.TestTools.DataSource.XML",
        /// "&lt;UniqueId&gt;.xml", "TestCase", DataAccessMethod.Sequential)], so MSTest reads rows
        /// of the TestCase table from that XML file in order.
        /// </summary>
        private static void AddDataSourceAttribute(CodeTypeMember method, IDataDrivenDataTarget target)
        {
            var providerName = new CodeAttributeArgument(
                new CodePrimitiveExpression("Microsoft.VisualStudio.TestTools.DataSource.XML"));
            var fileName = new CodeAttributeArgument(
                new CodePrimitiveExpression(target.OwningTest.UniqueId.ToString("D") + ".xml"));
            var tableName = new CodeAttributeArgument(
                new CodePrimitiveExpression("TestCase"));

            var access = new CodeAttributeArgument(
                new CodePropertyReferenceExpression(new CodeTypeReferenceExpression(typeof (DataAccessMethod)), "Sequential"));

            method.CustomAttributes.Add(
                new CodeAttributeDeclaration(
                    new CodeTypeReference(typeof(DataSourceAttribute)),
                    providerName,
                    fileName,
                    tableName,
                    access
                    ));
        }

        /// <summary>
        /// Unlike the other arguments, type is not null-checked here before it is passed to the
        /// base.
        /// </summary>
        public override void ProcessDataEmitterMethod(CodeTypeDeclaration type, CodeMemberMethod method, IDataDrivenDataTarget target, IGenerationContext context)
        {
            if (method == null) throw new ArgumentNullException("method");
            if (target == null) throw new ArgumentNullException("target");
            if (context == null) throw new ArgumentNullException("context");

            base.ProcessDataEmitterMethod(type, method, target, context);
            // Puts the same "<UniqueId>.xml" name on the emitter method that the DataSource
            // attribute in PrepareDataDrivenTestMethod refers to.
            method.CustomAttributes.Add(
               new CodeAttributeDeclaration(
                   new CodeTypeReference(typeof(DataSourceEmitter)),
                   new CodeAttributeArgument(new CodePrimitiveExpression(target.OwningTest.UniqueId.ToString("D") + ".xml"))
                   ));
            
        }
    }
}
