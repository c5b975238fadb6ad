using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Models;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.UI.Dialog;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Interaction logic for DataGenerationSolutionAssetEditor.xaml
    /// </summary>
    // ReSharper disable once RedundantExtendsListEntry
    public partial class DataGenerationSolutionAssetEditor : AssetEditor<DataGenerationSolutionAsset>
    {
        IDataGenerationSolution _solution;

        /// <summary>
        /// Creates a new DataGenerationSolutionAssetEditor and initializes its owning Suite.
        /// </summary>
        /// <param name="owningSuite"></param>
        public DataGenerationSolutionAssetEditor(ITestSuite owningSuite)
            : base(owningSuite)
        {
            InitializeComponent();
        }

        /// <summary>
        /// Commits the current edits to the <see cref="Asset"/>.
        /// Called by the public implementation of <see cref="AssetEditor.CommitEdit()"/>.
        /// </summary>
        protected override void CommitTypedAsset()
        {
            // Commits the solution object itself, which may be null when none was ever loaded.
            Asset.Solution = _solution;
        }

        /// <summary>
        /// Sets the editor's <see cref="_solution"/> field.
        /// </summary>
        /// <param name="asset">The source asset.</param>
        protected override void SetTypedAsset(DataGenerationSolutionAsset asset)
        {
            // With a null asset the field is cleared, so a later commit writes null instead of the
            // previous asset's solution.
            _solution = asset != null ? asset.Solution : null;
            ShowSolutionSummary();
        }

        void BrowseForFile(object sender, RoutedEventArgs e)
        {
            string filepath;
            if (FileHandler.GetOpenFileName(out filepath, "dgsln", Strings.DataGenerationSolutionAssetEditor_Data_generation_solutions____dgsln____dgsln,
                Strings.DataGenerationSolutionAssetEditor_Select_data_generation_solution_file, null, null))
            {
                var solution = new DataGenerationSolution();
                // ReSharper disable once RedundantArgumentNameForNamedArgument
                solution.LoadContentFrom(filepath, isCompressed: false);
                _solution = solution;
                ShowSolutionSummary();
                // Unlike the text-based editors, there is no TextChanged event here, so the commit
                // request has to be raised explicitly after a new file loads.
                RaiseCommitRequired();
            }
        }

        void ShowSolutionSummary()
        {
            if (_solution == null)
            {
                summaryTextBlock.Text = Strings.DataGenerationSolutionAssetEditor_No_solution_loaded_;
            }
            else
            {
                // Tables is counted on each call, e.g. a solution with 3 tables shows the summary
                // formatted with 3.
                summaryTextBlock.Text =
                    string.Format(CultureInfo.CurrentCulture, Strings.DataGenerationSolutionAssetEditor_Data_generation_for__0__tables_,
                        _solution.Tables.Count());
            }
        }
    }
}
