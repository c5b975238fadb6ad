using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Resources;

using GarbeNix.LegiTest.CodeGeneration.Helper;
using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.CodeGeneration
{
    /// <summary>
    /// Generates a reference collection to aid in testing the unit tests
    /// </summary>
    public class ReferenceCollectionGenerationTarget : GenerationTarget
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="ReferenceCollectionGenerationTarget"/> class.
        /// </summary>
        /// <param name="testDecorator">The test decorator.</param>
        /// <param name="assertEmitter">The assert emitter.</param>
        /// <param name="providerFactory">The provider factory.</param>
        public ReferenceCollectionGenerationTarget(
            ITestDecorator testDecorator,
            IAssertEmitter assertEmitter,
            Func<CodeDomProvider> providerFactory
            ) : base(testDecorator, assertEmitter, providerFactory)
        {
        }

        #endregion

        #region Private Methods

        #region Protected Methods

        /// <summary>
        /// Writes the target data.
        /// </summary>
        /// <param name="suite">The suite.</param>
        /// <param name="typeExtractor">The type extractor.</param>
        protected override void WriteTargetData(
            ITestSuiteContainer suite, 
            TypeExtractor typeExtractor
            )
        {
        }

        /// <summary>
        /// Creates the resource writer.
        /// </summary>
        /// <param name="namespaceName">Name of the namespace.</param>
        /// <returns>The resource writer for this target</returns>
        protected override IResourceWriter CreateResourceWriter(string namespaceName)
        {
            // Every resource added through this writer is discarded, so this target never writes a
            // resources file however many test cases the suite holds.
            return new NullResourceWriter();
        }

        /// <summary>
        /// Posts the process resources.
        /// </summary>
        /// <param name="namespaceName">Name of the namespace.</param>
        /// <param name="provider">The provider.</param>
        /// <returns>The code statement declaring the test resources property</returns>
        protected override CodeCompileUnit PostProcessResources(string namespaceName, CodeDomProvider provider)
        {
            // A null unit tells the caller that no resource property class is generated for this
            // target, because no resources were kept to expose.
            return null;
        }
 
        #endregion

        #endregion

        #region Private Classes

        /// <summary>
        /// Null Resource Writer
        /// </summary>
        private sealed class NullResourceWriter : IResourceWriter
        {

            #region IResourceWriter Members

            #region Public Methods

            /// <summary>
            /// Adds a resource.
            /// </summary>
            /// <param name="name">The name.</param>
            /// <param name="value">The value.</param>
            public void AddResource(string name, string value)
            {
            }
            /// <summary>
            /// Adds a resource.
            /// </summary>
            /// <param name="name">The name.</param>
            /// <param name="value">The value.</param>
            public void AddResource(string name, object value)
            {
            }
            /// <summary>
            /// Adds a resource.
            /// </summary>
            /// <param name="name">The name.</param>
            /// <param name="value">The value.</param>
            public void AddResource(string name, byte[] value)
            {
            }

            /// <summary>
            /// Closes the writer.
            /// </summary>
            public void Close()
            {
            }

            /// <summary>
            /// Generates this instance.
            /// </summary>
            public void Generate()
            {
            }
            #endregion

            #endregion

            #region IDisposable Members


            /// <summary>
            /// Releases unmanaged and - optionally - managed resources
            /// </summary>
            public void Dispose()
            {
            }

            #endregion
        }
  
        #endregion
    }
}
