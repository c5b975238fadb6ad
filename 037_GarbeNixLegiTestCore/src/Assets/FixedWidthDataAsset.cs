/*
 * Keeps a fixed-width file's format description as the asset's binary value and offers it as a
 * grid source. WriteValue and ReadValue turn that description into bytes and back. Validate loads
 * the content first, then runs the subclass checks and requires at least one detected column.
 * Execute loads a grid at once through FixedWidthFileSourceLoader.LoadGrid, while
 * CreateExecuteCodeStatements emits CodeDom for the same call in generated code. The query members
 * return empty values and the action helpers set up FlatFileLoadAction instances to point at a
 * file asset.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.ComponentModel.Composition;
using GarbeNix.Common;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using System.CodeDom;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Core.Categories;
using System.Collections;

namespace GarbeNix.LegiTest.Core.Assets
{
    public abstract class FixedWidthDataAsset : BinaryAsset, IGridDataProvider
    {
        protected FixedWidthDataAsset(string defaultName, Guid uniqueAssetTypeId)
            : base(defaultName, uniqueAssetTypeId, CoreAssetGroups.FlatFiles)
        {
            TestCategory = DataManagementTestCategory.Instance;
        }

        /// <summary>
        /// Generated code sees this asset as FixedWidthFileSourceInformation, the type that
        /// ConvertFromStorageType produces from the stored bytes.
        /// </summary>
        public override Type RuntimeType
        {
            get
            {
                return typeof(FixedWidthFileSourceInformation);
            }
        }

        /// <summary>
        /// Content is read through the owning collection before the checks, since FileInformation
        /// is only set once content is read. Without this, an asset whose content was not loaded
        /// would always fail the column check. When there is no owning collection, the current
        /// FileInformation is used as it stands.
        /// </summary>
        protected override IValidationResult Validate(IParameterProvider parameterProvider)
        {
            if (OwningCollection != null && !IsContentLoaded)
                OwningCollection.ReadContentFor(this);

            return ValidationResultFactory.Create(errors =>
                {
                    this.ValidateSpecificParameters(errors, parameterProvider);

                    if (FileInformation == null || FileInformation.Columns.Count == 0)
                        errors.Add(Strings.DelimitedFileReferenceAsset_Validate_Format_detection_has_not_yet_been_completed);
                });
        }

        protected abstract void ValidateSpecificParameters(IList<string> errors, IParameterProvider parameterProvider);

        /// <summary>
        /// Generated code turns the stored bytes back into the format description with the same
        /// serializer method that ReadValue uses.
        /// </summary>
        protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
        {
            return new CodeMethodInvokeExpression(
                new CodeTypeReferenceExpression(typeof(FixedWidthFileSourceInformationSerializer)), "ReadFromByteArray", storageRetriever);
        }

        /// <summary>
        /// The same constant is returned whatever action is passed, including null.
        /// </summary>
        public int GetTimeout(ITestStepAction action)
        {
            // For now all of these assets are file based
            // and we are going to set them to 30 seconds
            return 30;
        }

        public string EffectiveProviderInvariantName
        {
            get { return null; }
        }

        public string EffectiveConnectionString
        {
            get { return null; }
        }

        public FixedWidthFileSourceInformation FileInformation { get; set; }

        /// <summary>
        /// A null description is stored as an empty array. ReadValue skips empty input, so on
        /// reading, FileInformation keeps its existing value, which is null on a fresh instance.
        /// </summary>
        protected override byte[] WriteValue()
        {
            return FileInformation == null
                ? new byte[0]
                : FileInformation.WriteToByteArray();
        }

        /// <summary>
        /// Null or zero-length input leaves FileInformation untouched rather than clearing it.
        /// </summary>
        protected override void ReadValue(byte[] array)
        {
            if (array != null && array.Length > 0)
                FileInformation = FixedWidthFileSourceInformationSerializer.ReadFromByteArray(array);
        }

        public ITestStepAction CreateExecuteGridAction()
        {
            // The new action refers to this asset by its own UniqueId and is marked as having an
            // implicit connection and resource key.
            return new FlatFileLoadAction
                       {
                           FileReferenceAssetUniqueId = this.UniqueId,
						   HasImplicitConnection = true,
						   HasImplicitResourceKey = true
                       };
        }

        /// <summary>
        /// The connection asset id becomes the file reference asset id. queryAssetId and timeout
        /// are not used. Actions of any other type are left unchanged.
        /// </summary>
        public void ApplyExecuteGridActionProperties(ITestStepAction action, Guid connectionAssetId, Guid queryAssetId, int timeout, bool diskBased, string targetResourceKey)
        {
            FlatFileLoadAction toEdit = action as FlatFileLoadAction;
            if (toEdit != null)
            {
                toEdit.FileReferenceAssetUniqueId = connectionAssetId;
                toEdit.DiskBased = diskBased;
                toEdit.TargetResourceKey = targetResourceKey;
                toEdit.HasImplicitResourceKey = true;
                toEdit.HasImplicitConnection = true;
            }
        }

        public void PrepareActionForEdit(ITestStepAction action)
        {
            FlatFileLoadAction toEdit = action as FlatFileLoadAction;
            if (toEdit != null)
            {
                toEdit.HasImplicitResourceKey = true;
                toEdit.HasImplicitConnection = true;
            }            
        }

        public bool RequiresQuery
        {
            get { return false; }
        }

        public string FileName { get; set; }

        public string FileContent { get; set; }

        /// <summary>
        /// query and timeout are ignored. If the action is not a FlatFileLoadAction, the filter
        /// expression and excluded columns are both null. The grid is built from the current
        /// FileInformation.
        /// </summary>
        public IGrid Execute(string query, ITestStepAction executeAction, int timeout, bool diskBased)
        {
            var action = executeAction as FlatFileLoadAction;

            string filterExpression = (executeAction as FlatFileLoadAction)?.FilterExpression;

            var excludedColumns = action?.ExcludedColumns;

            return FixedWidthFileSourceLoader.LoadGrid(this.FileInformation, diskBased, rowsToRead: 0,
                filterExpression: filterExpression, excludedColumns: excludedColumns);
        }

        /// <summary>
        /// This is an iterator, so the read statements that fill "fileReference" are yielded before
        /// the action's type is checked. The exception therefore comes only when enumeration
        /// reaches that point. The generated LoadGrid call always passes false for disk-based use,
        /// and it takes the filter through a parameter expression so the filter can be
        /// parameterized.
        /// </summary>
        public IEnumerable<CodeStatement> CreateExecuteCodeStatements(string query, ITestStepAction executeAction)
        {
            foreach (var statement in ReadToVariable("fileReference"))
                yield return statement;

            var testAction = executeAction as FlatFileLoadAction;
            if (testAction == null)
                throw new ArgumentNullException(nameof(executeAction));

            yield return new CodeMethodReturnStatement(new CodeMethodInvokeExpression(
                new CodeMethodReferenceExpression(
                    new CodeTypeReferenceExpression(typeof(FixedWidthFileSourceLoader)),
                    "LoadGrid"),
                new CodeVariableReferenceExpression("fileReference"),
                new CodePrimitiveExpression(false),
                new CodePrimitiveExpression(0),
                testAction.GetParameterExpression(() => testAction.FilterExpression),
				new CodePrimitiveExpression(testAction.ExcludedColumns))
            );
        }

        public void ApplyQuery(string query, ITestAsset asset)
        {
        }

        public ITestAsset CreateQuery(string query)
        {
            return null;
        }

        public Guid GetQueryUniqueId(ITestStepAction action)
        {
            return Guid.Empty;
        }

        /// <summary>
        /// The result is false for null or for actions of any other type.
        /// </summary>
        public bool GetIsDiskBased(ITestStepAction action)
        {
            var typedAction = action as FlatFileLoadAction;
            return typedAction != null && typedAction.DiskBased;
        }

        public abstract bool IsFileBased { get; }
    }
}
