/*
 * Defines a test asset that creates and configures grid-execution step actions, and turns a query
 * into either an IGrid result or CodeDOM statements. The per-action Get methods return the query
 * id, disk-based flag and timeout, matching parameters that ApplyExecuteGridActionProperties
 * accepts.
 */
using System.CodeDom;
using System.Collections.Generic;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.Contracts.Core
{
    public interface IGridDataProvider : ITestAsset
    {
        ITestStepAction CreateExecuteGridAction();

        void ApplyExecuteGridActionProperties(ITestStepAction action,
                                              System.Guid connectionAssetId,
                                              System.Guid queryAssetId,
                                              int timeout,
                                              bool diskBased,
                                              string targetResourceKey);
        void PrepareActionForEdit(ITestStepAction action);

        bool RequiresQuery { get; }

        /// <summary>
        /// The timeout and disk-based flag are passed explicitly here alongside the execute action.
        /// </summary>
        IGrid Execute(string query, ITestStepAction executeAction, int timeout, bool diskBased);

        IEnumerable<CodeStatement> CreateExecuteCodeStatements(string query, ITestStepAction executeAction);

        void ApplyQuery(string query, ITestAsset asset);

        ITestAsset CreateQuery(string query);

        System.Guid GetQueryUniqueId(ITestStepAction action);

        bool GetIsDiskBased(ITestStepAction action);

        int GetTimeout(ITestStepAction action);

		/// <summary>
		/// The overriding invariant name of this asset.
		/// </summary>
		string EffectiveProviderInvariantName { get; }

		/// <summary>
		/// The overriding connection string of this asset.
		/// </summary>
		string EffectiveConnectionString { get; }
    }
}
