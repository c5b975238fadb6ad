using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.CarbonFramework.UI.WrapperModels;
using GarbeNix.Common.Text.Differencing;
using Xunit;

namespace GarbeNix.CarbonFramework.UI.Tests
{
    public class ViewModelTests
    {
        [Fact]
        public void TextComparerDiffPairsChangedLinesAndKeepsTheRest()
        {
            var left = new TextFile("select a\nfrom t\nwhere x = 1\norder by a");
            var right = new TextFile("select a\nfrom t\nwhere x = 2\norder by a\ngo");
            var engine = new DiffEngine();

            engine.ProcessDiff(left, right, DiffEngineLevel.SlowPerfect);

            var spans = engine.DiffReport().Select(x => x.Status + ":" + x.SourceIndex + "," + x.DestinationIndex + "," + x.Length);
            Assert.Equal(new[] { "NoChange:0,0,2", "Replace:2,2,1", "NoChange:3,3,1", "AddDestination:4,4,1" }, spans);
        }

        [Fact]
        public void FiltersWindowRemovesATypesPropertyFilterFromTheProvider()
        {
            var provider = new FilterProvider(Guid.Empty, false);
            provider.AddPropertyFilter("Table", "RowCount", false);
            provider.AddObjectFilter("View", false);
            var viewModel = new FiltersWindowViewModel(provider);

            viewModel.SelectedItem = viewModel.FilterEntries.Single(x => x.PropertyKeyName == "RowCount");
            viewModel.RemoveFilter.Execute(null);

            Assert.DoesNotContain(provider.FilterEntries, x => x.PropertyKeyName == "RowCount");
            Assert.Contains(provider.FilterEntries, x => x.ObjectTypeName == "View");
            Assert.True(viewModel.FiltersChanged);
            Assert.False(viewModel.SelectedItemAvailable);
        }

        [Fact]
        public void TypeStartsExcludedWhenTheExistingFilterRejectsIt()
        {
            var provider = new FilterProvider(Guid.Empty, false);
            provider.AddObjectFilter("Model.View", false);

            var view = new TypeNameModel(new TypeDescriptor("View", "Model.View"), provider);
            var table = new TypeNameModel(new TypeDescriptor("Table", "Model.Table"), provider);

            Assert.Equal(FilterState.Excluded, view.FilterState);
            Assert.Equal(FilterState.Included, table.FilterState);
            view.ChangeFilterStateCommand.Execute(null);
            Assert.Equal(FilterState.Included, view.FilterState);
        }

        [Fact]
        public void FilterPageShowsTheSavedPathFiltersOnTheTree()
        {
            var database = new CarbonObject("Sales", "Database");
            var tables = new CarbonObject("Tables", "Folder");
            var orders = new CarbonObject("Orders", "Table");
            var views = new CarbonObject("Views", "Folder");
            var recent = new CarbonObject("Recent", "View");
            database.Add(tables);
            tables.Add(orders);
            database.Add(views);
            views.Add(recent);
            var provider = new FilterProvider(Guid.Empty, false);
            provider.AddObjectFilter(ObjectPathResolver.GetObjectPath(database), "Views", ExclusionState.Excluded, false);
            provider.AddObjectFilter(ObjectPathResolver.GetObjectPath(tables), "Orders", ExclusionState.Included, false);
            var filterSet = provider.PathFilterEntries.ToDictionary(x => x, x => new VisitablePathFilterEntry(x));

            var root = new FilterPageObjectNodeModel(database, filterSet);
            var viewsNode = new FilterPageObjectNodeModel(views, filterSet, root);

            Assert.Equal(FilterState.None, root.FilterState);
            Assert.Equal(FilterState.Excluded, viewsNode.FilterState);
            Assert.Equal(FilterState.ExcludedByParent, new FilterPageObjectNodeModel(recent, filterSet, viewsNode).FilterState);
            Assert.Equal(FilterState.Included, new FilterPageObjectNodeModel(orders, filterSet, new FilterPageObjectNodeModel(tables, filterSet, root)).FilterState);
            Assert.All(filterSet.Values, x => Assert.True(x.HasBeenVisited));
        }

        [Fact]
        public void IncludedRootTogglesBackToNone()
        {
            var root = new FilterPageObjectNodeModel(new CarbonObject("Sales", "Database"), new Dictionary<PathFilterEntry, VisitablePathFilterEntry>());
            root.FilterState = FilterState.Included;

            root.ChangeFilterStateCommand.Execute(null);

            Assert.Equal(FilterState.None, root.FilterState);
        }
    }
}
