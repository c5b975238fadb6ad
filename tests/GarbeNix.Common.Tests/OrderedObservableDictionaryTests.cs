using System.Collections.Generic;
using System.Collections.Specialized;
using GarbeNix.Common.Collections.Generic;
using Xunit;

namespace GarbeNix.Common.Tests
{
    public class OrderedObservableDictionaryTests
    {
        [Fact]
        public void WriteTransaction_AfterASortingOne_SendsItsOwnAdd()
        {
            var dictionary = new OrderedObservableDictionary<string, int>();
            using (dictionary.BeginWriteTransaction())
            {
                dictionary.Add("b", 2);
                dictionary.SortKeys();
            }

            var actions = new List<NotifyCollectionChangedAction>();
            dictionary.CollectionChanged += (sender, e) => actions.Add(e.Action);
            using (dictionary.BeginWriteTransaction())
            {
                dictionary.Add("a", 1);
            }

            Assert.Equal(NotifyCollectionChangedAction.Add, Assert.Single(actions));
        }
    }
}
