using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Linq.Expressions;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Assets
{
    /// <summary>
    /// This class deals with loading tables from CSV and other delimited file formats.
    /// </summary>
    public abstract class DelimitedDataAsset : BinaryAsset, IGridDataProvider
    {
        protected DelimitedDataAsset(string defaultName, Guid uniqueAssetTypeId) :
            base(defaultName, uniqueAssetTypeId, CoreAssetGroups.FlatFiles)
        {
            TestCategory = Categories.DataManagementTestCategory.Instance;
        }

        public override Type RuntimeType
        {
            get { return typeof(DelimitedFileSourceInformation); }
        }

        #region IGridDataProvider
        /// <summary>
        /// Validates this asset
        /// </summary>
        /// <param name="parameterProvider">An instance of <see cref="IParameterProvider"/>
        /// to use as a data source for parameters.</param>
        /// <returns>The result of this validation.</returns>
        protected override IValidationResult Validate(IParameterProvider parameterProvider)
        {
            // Load the stored content before validating, because the format check below reads
            // FileInformation and that is filled only when the content is read.
            if (OwningCollection != null && !IsContentLoaded)
            {
                OwningCollection.ReadContentFor(this);
            }
            return ValidationResultFactory.Create(errors =>
            {
                ValidateSpecificParameters(errors, parameterProvider);
                // A null FileInformation or one with no columns means format detection has not
                // produced a usable layout, so validation fails even when the asset-specific
                // checks pass.
                if (FileInformation == null || FileInformation.Columns.Count == 0)
                {
                    errors.Add(Strings.DelimitedFileReferenceAsset_Validate_Format_detection_has_not_yet_been_completed);
                }
            });
        }

        /// <summary>
        /// The generated code stores the format as the byte array written by WriteValue, and turns
        /// it back into a DelimitedFileSourceInformation at run time with the same serializer.
        /// </summary>
        protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
        {
            // create a call of ReadFromByteArray(arrayretrievalexpression)
            return new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(DelimitedFileSourceInformationSerializer)), "ReadFromByteArray", new[] { storageRetriever });
        }

        /// <summary>
        /// Gets the timeout value for the specified test step action.
        /// </summary>
        /// <param name="action"></param>
        /// <returns></returns>
        public int GetTimeout(ITestStepAction action)
        {
            // This method is not currently utilized in this test asset. Still need to be implemented, though.
            return 30;
        }

        /// <summary>
        /// This property is not applicable to a file reference asset, so this property
        /// returns <c>null</c>. The property still exists because it is on the
        /// <see cref="IGridDataProvider"/> interface.
        /// </summary>
        public string EffectiveProviderInvariantName
        {
            get { return null; }
        }

        /// <summary>
        /// This property is not applicable to a file reference asset, so this property
        /// returns <c>null</c>. The property still exists because it is on the
        /// <see cref="IGridDataProvider"/> interface.
        /// </summary>
        public string EffectiveConnectionString
        {
            get { return null; }
        }

        /// <summary>
        /// Gets or sets the file information for this reference.
        /// </summary>
        public DelimitedFileSourceInformation FileInformation { get; set; }

        /// <summary>
        /// When no format has been detected yet, an empty array is stored rather than null.
        /// ReadValue treats that empty array as "nothing to read".
        /// </summary>
        protected override byte[] WriteValue()
        {
            if (FileInformation != null)
            {
                return DelimitedFileSourceInformationSerializer.WriteToByteArray(FileInformation);
            }
            return new byte[0];
        }

        /// <summary>
        /// On a null or empty array FileInformation keeps its current value, so reading an empty
        /// store does not clear a format already held in memory.
        /// </summary>
        protected override void ReadValue(byte[] array)
        {
            if (array != null && array.Length > 0)
            {
                FileInformation = DelimitedFileSourceInformationSerializer.ReadFromByteArray(array);
            }
        }

        /// <summary>
        /// When called, creates an instance of <see cref="ITestStepAction"/>
        /// which can be used to retrieve data from this asset.
        /// </summary>
        /// <returns>An instance of <see cref="ITestStepAction"/> which is
        /// associated with the <see cref="ExecuteGridForAssetActionInfo.ActionId"/>,
        /// and can reference this asset using <c>HasImplicitConnection</c>.</returns>
        public ITestStepAction CreateExecuteGridAction()
        {
            // The new action points at this asset through its unique id. The implicit flags mark
            // the connection and resource key as coming from the asset itself.
            return new FlatFileLoadAction { FileReferenceAssetUniqueId = UniqueId, HasImplicitConnection = true, HasImplicitResourceKey = true };
        }

        /// <summary>
        /// For a flat file the connection id is the file asset's own id, so it is copied into
        /// FileReferenceAssetUniqueId. The query id and timeout are ignored. Actions of any other
        /// type are left unchanged.
        /// </summary>
        public void ApplyExecuteGridActionProperties(ITestStepAction action, Guid connectionAssetId, Guid queryAssetId,
            int timeout, bool diskBased, string targetResourceKey)
        {
            var fileLoadAction = action as FlatFileLoadAction;
            if (fileLoadAction != null)
            {
                fileLoadAction.FileReferenceAssetUniqueId = connectionAssetId;
                fileLoadAction.DiskBased = diskBased;
                fileLoadAction.TargetResourceKey = targetResourceKey;
                fileLoadAction.HasImplicitResourceKey = true;
                fileLoadAction.HasImplicitConnection = true;
            }
        }

        /// <summary>
        /// This restores the implicit flags so that the editor treats the connection and resource
        /// key as supplied by this asset.
        /// </summary>
        public void PrepareActionForEdit(ITestStepAction action)
        {
            var fileLoadAction = action as FlatFileLoadAction;
            if (fileLoadAction != null)
            {
                fileLoadAction.HasImplicitResourceKey = true;
                fileLoadAction.HasImplicitConnection = true;
            }
        }

        /// <summary>
        /// Determines if this data asset is query based. It is not query based so it returns <c>false</c>.
        /// </summary>
        public bool RequiresQuery
        {
            get { return false; }
        }

        /// <summary>
        /// Gets the file name for the delimited file asset.
        /// </summary>
        public string FileName
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the file contents.
        /// </summary>
        /// <remarks>
        /// This member is not used in the delimited file asset for any functional purpose.
        /// </remarks>
        public string FileContent
        {
            get;
            set;
        }

        /// <summary>
        /// If the action is not a FlatFileLoadAction, the filter and the excluded columns are both
        /// null, and the whole file is loaded unfiltered.
        /// </summary>
        public IGrid Execute(string query, ITestStepAction executeAction, int timeout, bool diskBased)
        {
            var fileLoadAction = executeAction as FlatFileLoadAction;
            var filter = executeAction is FlatFileLoadAction ? ((FlatFileLoadAction)executeAction).FilterExpression : null;
            string excludedColumns = fileLoadAction != null ? fileLoadAction.ExcludedColumns : null;
            // This method always ignores timeouts and query properties, because flat file assets do not
            // support queries.
            // The diskBased flag is currently used to specify whether the user wants stream based access.
            return DelimitedFileSourceLoader.LoadGrid(FileInformation, diskBased, 0, filter, excludedColumns);
        }

        /// <summary>
        /// The generated code declares the 'fileReference' variable before the return statement
        /// that uses it, so those statements must be emitted first.
        /// </summary>
        public IEnumerable<CodeStatement> CreateExecuteCodeStatements(string query, ITestStepAction executeAction)
        {
            // assign the return of ReadToVariable to a variable named 'fileReference' and then
            // return LoadGrid(fileReference, diskBased, timeoutval)
            foreach (CodeStatement statement in ReadToVariable("fileReference"))
            {
                yield return statement;
            }
            // Because this is an iterator, this check runs only after the variable statements have
            // already been handed out, and only when the caller keeps enumerating.
            var flatFileLoadAction = executeAction as FlatFileLoadAction;
            if (flatFileLoadAction == null)
            {
                throw new ArgumentNullException("executeAction");
            }
            var invokeMethod = new CodeMethodReferenceExpression(
                new CodeTypeReferenceExpression(typeof(DelimitedFileSourceLoader)),
                "LoadGrid");
            // The generated call always passes false for diskBased and 0 for the timeout. The
            // filter is emitted as a parameter expression, so it can be resolved when the test
            // runs. The excluded columns are written into the code as a literal string.
            yield return
                new CodeMethodReturnStatement(new CodeMethodInvokeExpression(invokeMethod, new CodeVariableReferenceExpression("fileReference"),
                                                                             new CodePrimitiveExpression(false),
                                                                             new CodePrimitiveExpression(0),
                                                                             flatFileLoadAction.GetParameterExpression(() => flatFileLoadAction.FilterExpression),
                                                                             new CodePrimitiveExpression(flatFileLoadAction.ExcludedColumns)
                                                                             )
                    );
        }

        /// <summary>
        /// Deprecated - does nothing.
        /// </summary>
        /// <param name="query">N/A</param>
        /// <param name="asset">N/A</param>
        public void ApplyQuery(string query, ITestAsset asset)
        {
            // this doesn't do anything because flat file assets do not specify a query.
        }

        /// <summary>
        /// Not supported
        /// </summary>
        /// <param name="query"></param>
        /// <returns></returns>
        public ITestAsset CreateQuery(string query)
        {
            return null;
        }

        /// <summary>
        /// Not supported
        /// </summary>
        /// <param name="action"></param>
        /// <returns></returns>
        public Guid GetQueryUniqueId(ITestStepAction action)
        {
            return Guid.Empty;
        }

        /// <summary>
        /// Any action that is not a FlatFileLoadAction counts as not disk based.
        /// </summary>
        public bool GetIsDiskBased(ITestStepAction action)
        {
            var castFileLoadAction = action as FlatFileLoadAction;
            return castFileLoadAction != null && castFileLoadAction.DiskBased;
        }

        /// <summary>
        /// Validate any specific parameters to this asset
        /// </summary>
        /// <param name="errors">The errors list to append errors to</param>
        /// <param name="parameterProvider">An instance of <see cref="IParameterProvider"/>
        /// to use as a data source for parameters.</param>
        protected abstract void ValidateSpecificParameters(IList<string> errors, IParameterProvider parameterProvider);

        /// <summary>
        /// Queries whether a delimited file asset represents a file contained on disk.
        /// <c>true</c> if this asset refers to a file on disk.
        /// <c>false</c> if the delimited data is not contained in a file.
        /// </summary>
        public abstract bool IsFileBased { get; }

        #endregion
    }
}
