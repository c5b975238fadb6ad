using System;
using System.CodeDom;
using System.Collections.Generic;

using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Helper;

using GarbeNix.Common.Sql.RowStoreGrid;

using GarbeNix.LegiTest.CodeGeneration.Helper;
using App.TestGeneration;

namespace GarbeNix.LegiTest.CodeGeneration
{
    /// <summary>
    /// Base class for decorating tests
    /// </summary>
    public abstract class TestDecorator : ITestDecorator
    {
        #region Abstract Properties

        /// <summary>
        /// Gets the type of the test fixture attribute.
        /// </summary>
        /// <value>The type of the test fixture attribute.</value>
        protected abstract Type TestFixtureAttributeType
        {
            get;
        }
        /// <summary>
        /// Gets the type of the test attribute.
        /// </summary>
        /// <value>The type of the test attribute.</value>
        protected abstract Type TestAttributeType
        {
            get;
        }
        /// <summary>
        /// Gets the type of the test category attribute type.
        /// </summary>
        /// <value>The type of the test category attribute.</value>
        protected abstract Type TestCategoryAttributeType
        {
            get;
        }
        /// <summary>
        /// Gets the type of the group setup attribute.
        /// </summary>
        /// <value>The type of the group setup attribute.</value>
        protected abstract Type GroupSetupAttributeType
        {
            get;
        }
        /// <summary>
        /// Gets the type of the attribute.
        /// </summary>
        /// <value>The type of the attribute.</value>
        protected abstract Type SetupAttributeType
        {
            get;
        }
        /// <summary>
        /// Gets the type of the attribute.
        /// </summary>
        /// <value>The type of the attribute.</value>
        protected abstract Type TeardownAttributeType
        {
            get;
        }
        /// <summary>
        /// Gets the type of the group teardown attribute.
        /// </summary>
        /// <value>The type of the group teardown attribute.</value>
        protected abstract Type GroupTeardownAttributeType
        {
            get;
        }

        #endregion

        #region Protected Methods
        /// <summary>
        /// Creates the member attribute.
        /// </summary>
        /// <param name="method">The method.</param>
        /// <param name="attributeType">Type of the attribute.</param>
        /// <param name="arguments">The arguments.</param>
        protected static void CreateMemberAttribute(
            CodeTypeMember method, 
            Type attributeType, 
            params CodeAttributeArgument[] arguments)
        {
            // No null check is made on attributeType, and arguments may be empty, which gives an
            // attribute with no arguments.
            if (method == null) throw new ArgumentNullException("method");
            
            // The attribute is appended each time this is called, so a second call on the same
            // member adds a duplicate attribute.
            method.CustomAttributes.Add(
                new CodeAttributeDeclaration(
                    new CodeTypeReference(attributeType), arguments));
        }
        #endregion

        #region ITestDecorator Members

        #region Abstract Methods

        /// <summary>
        /// Gets the is test passed expression.
        /// </summary>
        /// <value>The is test passed expression.</value>
        public abstract CodeExpression IsTestPassedExpression
        {
            get;
        }
        /// <summary>
        /// Gets the is test failed expression.
        /// </summary>
        /// <value>The is test failed expression.</value>
        public abstract CodeExpression IsTestFailedExpression
        {
            get;
        }

        /// <summary>
        /// Gets the is test inconclusive expression.
        /// </summary>
        /// <value>The is test inconclusive expression.</value>
        public abstract CodeExpression IsTestInconclusiveExpression
        {
            get;
        }
        /// <summary>
        /// Gets the is test skipped expression.
        /// </summary>
        /// <value>The is test skipped expression.</value>
        public abstract CodeExpression IsTestSkippedExpression
        {
            get;
        }
        /// <summary>
        /// Gets the current name of the test.
        /// </summary>
        /// <value>The current name of the test.</value>
        public abstract CodeExpression CurrentTestNameExpression
        {
            get;
        }
        /// <summary>
        /// Sets up a test method to run a data driven test(s)
        /// </summary>
        /// <param name="method">The method.</param>
        /// <param name="target">The target.</param>
        /// <param name="context">The context.</param>
        public abstract void PrepareDataDrivenTestMethod(CodeMemberMethod method, IDataDrivenDataTarget target, IGenerationContext context);
        
        #endregion

        #endregion

        #region Virtual Methods

        /// <summary>
        /// Handles test type processing
        /// </summary>
        /// <param name="type">The type.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when <paramref name="type"/> is null.</exception>
        public virtual void ProcessTestType(CodeTypeDeclaration type)
        {
            if (type == null) throw new ArgumentNullException("type");

            // Each call adds another fixture attribute, so this must run only once for each
            // generated type.
            type.CustomAttributes.Add(
               new CodeAttributeDeclaration(
                   new CodeTypeReference(TestFixtureAttributeType)));
        }

        /// <summary>
        /// Handles test method processing
        /// </summary>
        /// <remarks>
        /// This implementation adds a test attribute and a category attribute
        /// </remarks>
        /// <param name="method">The method.</param>
        /// <param name="groupName">Name of the group.</param>
        public virtual void ProcessTestMethod(CodeMemberMethod method, string groupName)
        {
            // The category attribute is added before the test attribute, so it appears first in
            // the generated source.
            CreateMemberAttribute(
                method,
                TestCategoryAttributeType,
                new CodeAttributeArgument(new CodePrimitiveExpression(groupName))
            );

            CreateMemberAttribute(
                method,
                TestAttributeType
            );
        }

        /// <summary>
        /// Processes the data emitter method.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="method">The method.</param>
        /// <param name="target">The target.</param>
        /// <param name="context">The context.</param>
        public virtual void ProcessDataEmitterMethod(
            CodeTypeDeclaration type, 
            CodeMemberMethod method, 
            IDataDrivenDataTarget target, 
            IGenerationContext context)
        {
        }

        /// <summary>
        /// Handles group setup method processing
        /// </summary>
        /// <param name="method">The method.</param>
        public virtual void ProcessGroupSetupMethod(CodeMemberMethod method)
        {
            CreateMemberAttribute(
                method,
                GroupSetupAttributeType
            );
        }
        /// <summary>
        /// Handles setup method processing
        /// </summary>
        /// <param name="method">The method.</param>
        public virtual void ProcessSetupMethod(CodeMemberMethod method)
        {
            CreateMemberAttribute(
               method,
               SetupAttributeType
           );
        }
        /// <summary>
        /// Handles teardown method processing
        /// </summary>
        /// <param name="method">The method.</param>
        public virtual void ProcessTeardownMethod(CodeMemberMethod method)
        {
            CreateMemberAttribute(
                method,
                TeardownAttributeType
            );
        }
        /// <summary>
        /// Handles group teardown method processing
        /// </summary>
        /// <param name="method">The method.</param>
        public virtual void ProcessGroupTeardownMethod(CodeMemberMethod method)
        {
            CreateMemberAttribute(
                method,
                GroupTeardownAttributeType
            );
        }

        /// <summary>
        /// Adds the data source resource assignments.
        /// </summary>
        /// <param name="method">The method.</param>
        /// <param name="target">The target.</param>
        /// <param name="context">The context.</param>
        /// <param name="getReadExpression">The get read expression.</param>
        protected static void AddDataSourceResourceAssignments(
            CodeMemberMethod method,
            IDataDrivenDataTarget target,
            IGenerationContext context,
            Func<CodeMemberMethod, GridColumn, NameSet, Type, CodeExpression> getReadExpression
        )
        {
            if (method == null) throw new ArgumentNullException("method");
            if (target == null) throw new ArgumentNullException("target");
            if (context == null) throw new ArgumentNullException("context");
            if (getReadExpression == null) throw new ArgumentNullException("getReadExpression");

            // Comment the start of resource writing
            method.Statements.Add(
                new CodeCommentStatement(
                    GenerationResources.NUnitTestDecorator_PrepareDataDrivenTestMethod_Declare_the_dictionary_of_test_case_parameters_to_record_this_test_case_on_the_server
                )
            );

            // Declare the dictionary used to add the test case data for recording
            method.Statements.Add
            (
                new CodeVariableDeclarationStatement
                (
                        typeof(Dictionary<string, object>),
                        "contextObjects",
                        new CodeObjectCreateExpression(typeof(Dictionary<string, object>))
                )
            );

            // This name must match the variable declared just above, because CodeDom does not
            // check that a variable reference binds to a declaration.
            CodeExpression currentTestContext = new CodeVariableReferenceExpression("contextObjects");

            // One NameSet is shared by all columns, so getReadExpression can keep the local names
            // it generates for one method from colliding.
            NameSet nameSet = new NameSet();

            // Foreach test case parameter, add the appropriate assignment statement to the 
            // dictionary to track the test case(s).
            foreach (GridColumn column in target.Columns)
            {
                // Type.GetType with throwOnError false returns null for a name it cannot resolve,
                // and that column is then left out of the dictionary without any error.
                Type colType = Type.GetType(column.TypeName, false);
                if (colType != null)
                {
                    // The delegate may add its own statements to the method, and those land before
                    // the assignment that uses its expression.
                    CodeExpression readExpression = getReadExpression(
                        method,
                        column,
                        nameSet,
                        colType
                        );

                    // The indexer assignment overwrites any earlier value, so two columns with the
                    // same ColumnName keep only the last value.
                    method.Statements.Add
                    (
                        new CodeAssignStatement
                        (
                            new CodeIndexerExpression(
                                (currentTestContext),
                                new CodePrimitiveExpression(column.ColumnName)
                            ),
                            readExpression
                        )
                    );
                }
            }

            // Add supporting statements such as for storing the test cases in the resources.
            AddDataSourceAncillaries(method, context, currentTestContext);
        }

        /// <summary>
        /// Adds the data source ancillaries to the unit test
        /// </summary>
        /// <param name="method"></param>
        /// <param name="context"></param>
        /// <param name="dataSourceExpression"></param>
        private static void AddDataSourceAncillaries(
            CodeMemberMethod method,
            IGenerationContext context,
            CodeExpression dataSourceExpression
        )
        {
            // An empty snippet statement writes a blank line into the generated code, separating
            // each group of statements.
            method.Statements.Add(new CodeSnippetStatement());

            // Issue a comment to store the test cases in the resources
            method.Statements.Add
            (
                new CodeCommentStatement
                (
                    GenerationResources.NUnitTestDecorator_PrepareDataDrivenTestMethod_Store_the_test_case_parameters_in_the_resources
                )
            );

            // Copy the test case information into the resources
            method.Statements.Add
            (
                new CodeMethodInvokeExpression
                (
                    new CodeTypeReferenceExpression(typeof(DataSourceEmitter)),
                    "CopyToResources",
                    dataSourceExpression,
                    context.TestResources.FieldReferenceExpression
                )
            );

            // The blank lines only change the layout of the generated code, not what it does.
            method.Statements.Add
            (
                new CodeSnippetStatement()
            );

            // Issue a comment to record the test case information on the server
            method.Statements.Add
            (
                new CodeCommentStatement
                (
                    GenerationResources.NUnitTestDecorator_PrepareDataDrivenTestMethod_Record_the_test_context_for_the_server_to_differentiate_test_cases
                )
            );

            // Register the test case information
            CodeMethodInvokeExpression registerDataSource = new CodeMethodInvokeExpression
            (
                TestStateTracker.FieldReference,
                "RegisterTestContext",
                dataSourceExpression
            );
            // The context is stored in the resources before it is registered with the tracker, and
            // both steps come after every column value has been assigned.
            method.Statements.Add(registerDataSource);

            // A blank line separates the registration step from the console output.
            method.Statements.Add
            (
                new CodeSnippetStatement()
            );

            // COMMENT the start of writing the parameters
            method.Statements.Add(
                new CodeCommentStatement(
                    GenerationResources.TestDecorator_AddDataSourceResourceAssignments_Display_the_test_context_in_the_output_to_aid_debugging
                )
            );

            // Write the test case information to the console
            CodeMethodReferenceExpression consoleWriteLine = new CodeMethodReferenceExpression(
                        new CodeTypeReferenceExpression(typeof(Console)),
                        "WriteLine");

            // The heading is printed first, and the tracker's CurrentTestContext is printed after
            // it, not the local dictionary.
            method.Statements.Add(
               new CodeMethodInvokeExpression(
                   consoleWriteLine,
                   new CodePrimitiveExpression(
                       GenerationResources.TestDecorator_AddDataSourceResourceAssignments_The_test_case_parameters_for_this_test_are_)
               )
            );

            // This reads the context back from the tracker, so what is printed depends on
            // RegisterTestContext having already run.
            method.Statements.Add(
               new CodeMethodInvokeExpression(
                   consoleWriteLine,
                   new CodePropertyReferenceExpression(
                        TestStateTracker.FieldReference,
                        "CurrentTestContext")
               )
            );

            // END the end of writing the paramters
            method.Statements.Add(
                new CodeSnippetStatement()
            );
        }
        #endregion
    }
}
