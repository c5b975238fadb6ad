/*
 * Describes a directory path as a test asset and supplies grid data by listing that directory
 * through a DirectoryListAction. The path is stored in DirectoryPath and exposed as the string
 * Value, and it may be overridden by a test parameter. A grid step first gets its action from
 * CreateExecuteGridAction, then configures it in ApplyExecuteGridActionProperties and
 * PrepareActionForEdit. Execute then loads the grid directly, or CreateExecuteCodeStatements emits
 * equivalent code. Query, timeout and provider members return fixed values because no query is
 * needed.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.Linq.Expressions;

using GarbeNix.Common.Wrappers;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Sql.RowStoreGrid;

using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Assets
{
    public class DirectoryReferenceAsset : StringAsset, IGridDataProvider
    {
        internal const string AssetDisplayName = "Directory Reference";

        public DirectoryReferenceAsset()
            : base(AssetDisplayName, UniqueAssetTypeId, CoreAssetGroups.Directories)
        {
            TestCategory = Categories.DirectoryTestCategory.Instance;
            IconGeometry = "M2,9.9L2,22 30,22 30,9.9z M2,2L2,7.9 30,7.9 30,6 16.5,6C14.8,6,13.3,4.8,12.9,3.1L12.6,2z M1.7,0L12.9,0C13.6,0,14.3,0.5,14.5,1.3L14.8,2.6C15.0,3.4,15.7,4,16.5,4L30.2,4C31.2,4,32,4.7,32,5.7L32,22.2C32,23.2,31.2,24,30.2,24L1.7,24C0.7,24,0,23.2,0,22.2L0,1.7C0,0.7,0.7,0,1.7,0z";
        }

        public static readonly Guid UniqueAssetTypeId = new Guid("2E48E9E0-1EDE-4BF2-8789-63A31BB8034C");

        protected override IValidationResult Validate(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
                {
                    // The path is checked after parameter substitution keyed by this asset's
                    // UniqueId, falling back to DirectoryPath, so a blank stored path passes when
                    // a parameter supplies one.
                    if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(UniqueId, () => DirectoryPath)))
                    {
                        errors.Add("No directory path entered");
                    }
                });
        }

        private string directoryPath;

        public string DirectoryPath
        {
            get { return directoryPath; }
            set { directoryPath = value; }
        }

        public override string Value
        {
            get { return DirectoryPath; }
            // Routes the base string value through DirectoryPath, so both names always refer to
            // the same field.
            protected set { DirectoryPath = value; }
        }

        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // The only property offered for parameterization; it must keep matching the
                // DirectoryPath property name.
                yield return "DirectoryPath";
            }
        }

        public ITestStepAction CreateExecuteGridAction()
        {
            return new DirectoryListAction();
        }

        public void ApplyExecuteGridActionProperties(ITestStepAction action, Guid connectionAssetId, Guid queryAssetId, int timeout, bool diskBased, string targetResourceKey)
        {
            // Only DirectoryListAction instances are configured; any other action is left
            // untouched without error.
            var ownAction = action as DirectoryListAction;
            if (ownAction != null)
            {
                // The incoming connection id is stored as the directory asset id, while the query
                // id, timeout and disk flag are ignored.
                ownAction.DirectoryReferenceAssetUniqueId = connectionAssetId;
                ownAction.TargetResourceKey = targetResourceKey;
            }
        }

        public void PrepareActionForEdit(ITestStepAction action)
        {
            var ownAction = action as DirectoryListAction;
            if (ownAction != null)
            {
                ownAction.HasImplicitResourceKey = true;
                ownAction.HasImplicitConnection = true;
            }
        }

        public bool RequiresQuery
        {
            get { return false; }
        }

        public IGrid Execute(string query, ITestStepAction executeAction, int timeout, bool diskBased)
        {
            var action = executeAction as DirectoryListAction;
            // A foreign action type yields a null grid rather than an exception.
            if (action == null)
                return null;

            // Resolves any parameter override at run time, matching what Validate checked.
            var directoryPath = GetParameterizedValue<string>(() => DirectoryPath);

            return action.Load(directoryPath);
        }

        public IEnumerable<CodeStatement> CreateExecuteCodeStatements(string query, ITestStepAction executeAction)
        {
            // The variable name "directory" declared here must match the one passed to
            // GetLoadExpression below, or the generated return would reference an undefined
            // variable.
            foreach (var statement in ReadToVariable("directory"))
            {
                yield return statement;
            }

            var action = executeAction as DirectoryListAction;

            // For a non-DirectoryListAction, only the read statements are emitted and no return
            // statement follows.
            if (action != null)
                yield return new CodeMethodReturnStatement(action.GetLoadExpression("directory"));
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


        public bool GetIsDiskBased(ITestStepAction action)
        {
            return false;
        }


        public int GetTimeout(ITestStepAction action)
        {
            // A constant is returned whatever action is passed, since the action carries no
            // timeout of its own.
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
    }
}
