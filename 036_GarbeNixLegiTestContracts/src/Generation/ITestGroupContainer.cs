#region using

using System;
using System.Collections.Generic;
using System.CodeDom;
using GarbeNix.LegiTest.Contracts.Core;

#endregion using

namespace GarbeNix.LegiTest.Contracts.Generation
{
    /// <summary>
    /// Lexical container of the test type and the group that may apply
    /// </summary>
    public interface ITestGroupContainer
    {
        /// <summary>
        /// Name of the type
        /// </summary>
        string Name
        { get; }

        /// <summary>
        /// Implemtenting type
        /// </summary>
        CodeTypeDeclaration ImplementingType
        { get; }

        /// <summary>
        /// Sequence of tests in the group
        /// </summary>
        IEnumerable<ITestContainer> Tests
        { get; }

        /// <summary>
        /// Create a matching <see cref="ITestContainer"/> for the specified <see cref="ITest"/>
        /// </summary>
        ITestContainer CreateTestContainer(ITest test);

        /// <summary>
        /// Test group whose tests this container holds.
        /// ITestSuiteContainer.CreateTestGroupContainer takes an ITestGroup, and this property
        /// exposes a group so emit code can read group settings without a separate reference. It is
        /// read-only, so the group is fixed for the life of the container.
        /// </summary>
        ITestGroup Group
        { get; }

        /// <summary>
        /// Generation target the emitted code is written for. The suite container exposes its own
        /// GenerationTarget as well. Code that mixes values from both should expect them to
        /// describe the same output. It is read-only, like the other members here.
        /// </summary>
        IGenerationTarget Target
        { get; }

        /// <summary>
        /// Decorator applied to tests in this group. It is exposed read-only, so callers cannot
        /// swap it partway through generation. Read it here rather than caching it elsewhere, so
        /// that every method created through this container sees the same decorator.
        /// </summary>
        ITestDecorator Decorator
        { get; }


        /// <summary>
        /// Callback to prepare the object in prep for emit
        /// </summary>
        /// <param name="container">container support prepare for emit</param>
        void PrepareForEmit(ITestSuiteContainer container);

        /// <summary>
        /// Helper to create a method from the given test element
        /// </summary>
        /// <param name="name">name of the method</param>
        /// <returns>method definition initialized with the required generation attributes.</returns>
        CodeMemberMethod CreateMethod(string name);


        /// <summary>
        /// Helper creataor for data emitters
        /// </summary>
        /// <param name="testName">Name of the test</param>
        /// <param name="baseMethodName">Name of the test.</param>
        /// <param name="testUniqueId">Unique id of the test.</param>
        CodeMemberMethod CreateDataEmitterMethod(string testName, string baseMethodName, Guid testUniqueId);

        /// <summary>
        /// Helper to create a method from the given test element
        /// </summary>
        /// <typeparam name="T">typed element from the test</typeparam>
        /// <param name="source">source element to generate from</param>
        /// <param name="testName">the parent test method</param>
        /// <param name="container">container within which to create the method</param>
        /// <param name="targets">target to write fixture registration into</param>
        /// <param name="exceptionFactory">function to create error wrapper calls if required for exception handling of uncaught exceptions</param>
        /// <param name="context">Generation context</param>
        /// <returns>method reference expression that may be generated into a test method to call the newly created steps</returns>
        CodeMethodReferenceExpression CreateMethod<T>(T source, string testName, ITestSuiteContainer container, CodeMemberMethod targets, Func<CodeExpression, CodeExpression> exceptionFactory, IGenerationContext context) where T : ITestElement;

        /// <summary>
        /// Helper to create a method from the given test element
        /// </summary>
        /// <typeparam name="T">typed element from the test</typeparam>
        /// <param name="source">source element to generate from</param>
        /// <param name="testName">the parent test method</param>
        /// <param name="container">container within which to create the method</param>
        /// <param name="statements">target to write fixture registration into</param>
        /// <param name="exceptionFactory">function to create error wrapper calls if required for exception handling of uncaught exceptions</param>
        /// <param name="context">Generation context</param>
        /// <returns>method reference expression that may be generated into a test method to call the newly created steps</returns>
        CodeMethodReferenceExpression CreateMethod<T>(T source, string testName, ITestSuiteContainer container, CodeStatementCollection statements, Func<CodeExpression, CodeExpression> exceptionFactory, IGenerationContext context) where T : ITestElement;

        /// <summary>
        /// Helper to create an ancilarry class with the given method
        /// </summary>
        /// <param name="name">name of the ancilarry class</param>
        /// <param name="context">generatio context</param>
        /// <returns>method declaration generated</returns>
        CodeMemberMethod CreateAncillaryMethod(string name, IGenerationContext context );


        /// <summary>
        /// Helper invoker to create and invoke the method
        /// </summary>
        /// <typeparam name="T">typed element from the test</typeparam>
        /// <param name="source">source element to generate from</param>
        /// <param name="testName">the parent test method</param>
        /// <param name="container">container within which to create the method</param>
        /// <param name="statements">target to write fixture registration into</param>
        /// <param name="exceptionFactory">function to create error wrapper calls if required for exception handling of uncaught exceptions</param>
        /// <param name="context">Generation context</param>
        /// <param name="stepType">Step type of method that should be added</param>
        void CreateMethodAndInvoke<T>(T source, string testName, ITestSuiteContainer container, CodeStatementCollection statements, Func<CodeExpression, CodeExpression> exceptionFactory, IGenerationContext context, TestStepType stepType) where T : ITestElement;

        /// <summary>
        /// Helper invoker to create and invoke the method
        /// </summary>
        /// <typeparam name="T">typed element from the test</typeparam>
        /// <param name="source">source element to generate from</param>
        /// <param name="testName">the parent test method</param>
        /// <param name="container">container within which to create the method</param>
        /// <param name="target">method to cablled</param>
        /// <param name="exceptionFactory">function to create error wrapper calls if required for exception handling of uncaught exceptions</param>
        /// <param name="context">Generation context</param>
        /// <param name="stepType">Test step type of the method that should be added</param>
        void CreateMethodAndInvoke<T>(T source, string testName, ITestSuiteContainer container, CodeMemberMethod target, Func<CodeExpression, CodeExpression> exceptionFactory, IGenerationContext context, TestStepType stepType) where T : ITestElement;
        
    }
}
