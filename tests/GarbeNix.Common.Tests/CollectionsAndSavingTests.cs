using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Xml.Linq;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Events;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using Xunit;

namespace GarbeNix.Common.Tests
{
    public class CollectionsAndSavingTests
    {
        private class CopyProgress : ProgressEvent
        {
            public CopyProgress(int itemsComplete, int totalItems) : base(itemsComplete, totalItems, "Copy") { }
        }

        private class Notes : IXElementSerializable
        {
            public string Text;
            public XElement ToXElement() { return new XElement("Notes", Text); }
            public void FromXElement(XElement element) { }
        }

        [Fact]
        public void QueueSet_SeededWithRepeatedItems_DequeuesEachItemOnce()
        {
            var queue = new QueueSet<string>(new[] { "Sales.rdl", "Stock.rdl", "Sales.rdl" });

            Assert.Equal(2, queue.Count);
            Assert.Equal("Sales.rdl", queue.Dequeue());
            Assert.Equal("Stock.rdl", queue.Dequeue());
            Assert.Equal(0, queue.Count);
        }

        [Fact]
        public void SortedList_NegateWithADescendingComparer_KeepsTheListInOrder()
        {
            var list = new ValueTypeSortedList<int>(Comparer<int>.Create((a, b) => b.CompareTo(a)));
            list.AddRange(new[] { 1, 5, 3 });

            list.Negate(4);
            list.Negate(3);

            Assert.Equal(new[] { 5, 4, 1 }, list.ToArray());
        }

        [Fact]
        public void ProgressEvent_ForAnOperationWithNoItems_GivesAPercentage()
        {
            Assert.Equal(100, new CopyProgress(0, 0).PercentComplete);
        }

        [Fact]
        public void SaveContentTo_WhenTheWriterRejectsTheContent_ReportsTheError()
        {
            // A note cut to length in the middle of an emoji keeps only the first half of its surrogate pair.
            var notes = new Notes { Text = "Shipped \uD83D" };

            Assert.Throws<ArgumentException>(() => notes.SaveContentTo(new MemoryStream(), true));
            Assert.Throws<ArgumentException>(() => notes.SaveContentTo(new MemoryStream(), false));
        }

        [Fact]
        public void AvlTree_DeleteQueuedBehindAnInsertThatMovesTheRoot_FindsTheInsertedKey()
        {
            var hold = false;
            var entered = new ManualResetEvent(false);
            var release = new ManualResetEvent(false);
            var tree = new AvlTree<int, string>(Comparer<int>.Create((a, b) =>
            {
                if (hold) { hold = false; entered.Set(); release.WaitOne(); }
                return a.CompareTo(b);
            }), 10000);
            tree.Insert(1, "a");
            tree.Insert(2, "b");

            // Inserting 3 rotates 2 up to the root; the insert is held inside the write lock
            // until the delete is queued for the lock.
            hold = true;
            var insert = new Thread(() => tree.Insert(3, "c"));
            insert.Start();
            entered.WaitOne();
            var deleted = false;
            var delete = new Thread(() => deleted = tree.Delete(3));
            delete.Start();
            var treeLock = (ReaderWriterLockSlim)typeof(AvlTree<int, string>).GetField("_lock", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(tree);
            while (treeLock.WaitingWriteCount == 0)
                Thread.Sleep(1);
            release.Set();
            insert.Join();
            delete.Join();

            Assert.True(deleted);
            Assert.Null(tree.Find(3));
            Assert.Equal(new[] { "a", "b" }, tree.ToArray());
        }

        [Fact]
        public void EventableCollection_AfterASilentSwapWithABadIndex_RaisesEventsAgain()
        {
            var tabs = new EventableCollection<string> { "Sales", "Stock" };
            var added = new List<string>();
            tabs.Added += (sender, e) => added.Add(e.Item);

            Assert.Throws<ArgumentOutOfRangeException>(() => tabs.SilentSwapIndexes(5, 0));
            tabs.Add("Orders");

            Assert.Equal(new[] { "Orders" }, added);
        }
    }
}
