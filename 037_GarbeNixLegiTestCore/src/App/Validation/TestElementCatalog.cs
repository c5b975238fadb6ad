/*
 * Supplies the test framework with the element kinds it offers: asset factories, asset gatherers,
 * test step action factories, assertion factories, test suite wizard factories and test exception
 * types. The class is exported through MEF under the ITestElementCatalog contract, so consumers
 * get it from a composition container instead of constructing it. Every property is an iterator,
 * so nothing is built until a caller enumerates it. Each enumeration starts over and yields new
 * objects. The lists are fixed in code, so adding an element kind means adding a yield line to the
 * matching property.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Wizards;

namespace App.Validation
{
    /// <summary>
    /// This class is a composition collector that exports test element catalog export items.
    /// </summary>
    [Export(typeof(ITestElementCatalog))]
    internal class TestElementCatalog : ITestElementCatalog
    {
        /// <summary>
        /// Returns all of the tests assets that have been factored.
        /// </summary>
        public IEnumerable<IElementFactory<ITestAsset>> AssetFactories
        {
            // This iterator getter yields sixteen new factory wrappers in the order written. A
            // caller that enumerates twice, for example once to count and once to use, gets two
            // distinct sets of factory objects.
            get
            {
                // Each factory gets a lambda rather than an asset, so this getter constructs no
                // asset itself. Building the asset waits until someone invokes the delegate.
                yield return new ElementFactory<ITestAsset>(() => new BulkInsertAsset());
                yield return new ElementFactory<ITestAsset>(() => new ComparisonManifestAsset());
                yield return new ElementFactory<ITestAsset>(() => new ConnectionAsset());
                yield return new ElementFactory<ITestAsset>(() => new BasicRestConnectionAsset());
                yield return new ElementFactory<ITestAsset>(() => new OAuth1RestConnectionAsset());
                yield return new ElementFactory<ITestAsset>(() => new OAuth2RestConnectionAsset());
                yield return new ElementFactory<ITestAsset>(() => new BackupRestoreAsset());
                yield return new ElementFactory<ITestAsset>(() => new GridCollectionAsset());
                yield return new ElementFactory<ITestAsset>(() => new QueryAsset());
                yield return new ElementFactory<ITestAsset>(() => new TextFileAsset());
                yield return new ElementFactory<ITestAsset>(() => new DataGenerationSolutionAsset());
                yield return new ElementFactory<ITestAsset>(() => new ValidationManifestAsset());
                yield return new ElementFactory<ITestAsset>(() => new DelimitedFileReferenceAsset());
                yield return new ElementFactory<ITestAsset>(() => new DelimitedContentAsset());
                yield return new ElementFactory<ITestAsset>(() => new FixedWidthFileReferenceAsset());
                yield return new ElementFactory<ITestAsset>(() => new DirectoryReferenceAsset());
            }
        }

        /// <summary>
        /// This method returns the test asset gatherers.
        /// </summary>
        public IEnumerable<ITestAssetGatherer> AssetGatherers
        {
            // Yields sixteen gatherers, one for each asset kind yielded by AssetFactories, but in
            // a different order. When adding an asset type, update both lists.
            get
            {
                // Unlike the factories, gatherers are constructed directly. A full enumeration
                // therefore creates all sixteen gatherer instances every time.
                yield return new BulkInsertAssetGatherer();
                yield return new BackupRestoreAssetGatherer();
                yield return new ConnectionAssetGatherer();
                yield return new BasicRestConnectionGatherer();
                yield return new OAuth1RestConnectionGatherer();
                yield return new OAuth2RestConnectionGatherer();
                yield return new QueryAssetGatherer();
                yield return new TextFileAssetGatherer();
                yield return new GridCollectionAssetGatherer();
                yield return new ComparisonManifestAssetGatherer();
                yield return new ValidationManifestAssetGatherer();
                yield return new DataGenerationSolutionAssetGatherer();
                yield return new DelimitedFileReferenceGatherer();
                yield return new DelimitedContentAssetGatherer();
                yield return new FixedWidthFileReferenceAssetGatherer();
                yield return new DirectoryReferenceAssetGatherer();
            }
        }

        /// <summary>
        /// Returns all of the test steps that have been factored.
        /// </summary>
        public IEnumerable<IElementFactory<ITestStepAction>> TestStepFactories
        {
            // Yields twenty-nine step action factories in the order written, which is the order a
            // consumer sees them in. Each one defers construction through a lambda, as
            // AssetFactories does.
            get
            {
                yield return new ElementFactory<ITestStepAction>(() => new LoadGridFromCollectionAssetAction());
                yield return new ElementFactory<ITestStepAction>(() => new ExecuteQueryGridAction());
                yield return new ElementFactory<ITestStepAction>(() => new ExecuteQueryScalarAction());
                yield return new ElementFactory<ITestStepAction>(() => new ExecuteQueryCommandAction());
                yield return new ElementFactory<ITestStepAction>(() => new ExecuteProcessAction());
                yield return new ElementFactory<ITestStepAction>(() => new ExtractGridChecksumAction());
                yield return new ElementFactory<ITestStepAction>(() => new FileCopyAction());
                yield return new ElementFactory<ITestStepAction>(() => new FileMoveAction());
                yield return new ElementFactory<ITestStepAction>(() => new FileDeleteAction());
                yield return new ElementFactory<ITestStepAction>(() => new DirectoryCopyAction());
                yield return new ElementFactory<ITestStepAction>(() => new DirectoryMoveAction());
                yield return new ElementFactory<ITestStepAction>(() => new DirectoryCreateAction());
                yield return new ElementFactory<ITestStepAction>(() => new DirectoryDeleteAction());
                yield return new ElementFactory<ITestStepAction>(() => new DirectoryFileCountAction());
                yield return new ElementFactory<ITestStepAction>(() => new FileLineCountAction());
                yield return new ElementFactory<ITestStepAction>(() => new FileCreateAction());
                yield return new ElementFactory<ITestStepAction>(() => new LoadTabularFileAction());
                yield return new ElementFactory<ITestStepAction>(() => new RestExecuteQueryGridAction());
                yield return new ElementFactory<ITestStepAction>(() => new RestExecuteQueryScalarAction());
                yield return new ElementFactory<ITestStepAction>(() => new XPathExtractAction());
                yield return new ElementFactory<ITestStepAction>(() => new DataGenerationAction());
                yield return new ElementFactory<ITestStepAction>(() => new AssetLoadAction()) ;
                yield return new ElementFactory<ITestStepAction>(() => new ReadHistoricalResultsAction());
                yield return new ElementFactory<ITestStepAction>(() => new TableRowCountAction());
				// Timing start and timing end are registered as two separate step kinds, each with
				// its own factory.
				yield return new ElementFactory<ITestStepAction>(() => new TimingStartAction());
				yield return new ElementFactory<ITestStepAction>(() => new TimingEndAction());
				yield return new ElementFactory<ITestStepAction>(() => new FlatFileLoadAction());
                yield return new ElementFactory<ITestStepAction>(() => new DirectoryListAction());
                yield return new ElementFactory<ITestStepAction>(() => new GridFilterAction());
            }
        }

        /// <summary>
        /// This method returns the test suite wizard factories.
        /// </summary>
        public IEnumerable<ITestSuiteWizardFactory> TestSuiteWizardFactories
        {
            // Yields four wizard factories. Only the first is constructed with new; the other
            // three come from static factory methods on the wizard classes.
            get
            {
                yield return new BlankTestSuiteWizardFactory();
                // These static methods run again on every enumeration, because the iterator body
                // re-executes each time the sequence is walked.
                yield return InteractiveComparisonWizard.CreateWizardFactory();
                yield return ReadHistoricalResultsTestWizard.CreateFactory();
                yield return DataValidationWizard.CreateFactory();
            }
        }

        /// <summary>
        /// Returns back the text execution exceptions that have been configurd.
        /// </summary>
        public IEnumerable<Type> TestExceptions
        {
            // The iterator body ends at once, so this property returns an empty sequence rather
            // than null. Callers can loop over it without a null check and will receive zero
            // types.
            get
            {
                yield break;
            }
        }

        /// <summary>
        /// Returns all of the test assertions that have been factored.
        /// </summary>
        public IEnumerable<IElementFactory<ITestAssertion>> AssertionFactories
        {
            // Yields eight assertion factories, following the lambda pattern of AssetFactories, so
            // this getter builds no assertion until a factory's delegate is invoked.
            get
            {
                // Order here matches the order consumers receive; comparison assertions come
                // first, then file, directory and XML checks.
                yield return new ElementFactory<ITestAssertion>(() => new GridComparisonAssertion());
                yield return new ElementFactory<ITestAssertion>(() => new GridValidationAssertion());
                yield return new ElementFactory<ITestAssertion>(() => new IntegerComparisonAssertion());
                yield return new ElementFactory<ITestAssertion>(() => new ScalarComparisonAssertion());
                yield return new ElementFactory<ITestAssertion>(() => new FileContentAssertion());
                yield return new ElementFactory<ITestAssertion>(() => new FileExistenceAssertion());
                yield return new ElementFactory<ITestAssertion>(() => new DirectoryExistenceAssertion());
                yield return new ElementFactory<ITestAssertion>(() => new XmlComparisonAssertion()) ;
            }
        }
    }
}
