using System;
using System.Collections.Generic;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// This class was created to group the listeners on the Messenger together by their owning <see cref="ITestSuite"/>.
    /// </summary>
    public static class TestSuiteMessenger
    {
        /// <summary>
        /// Entries hold the suite only weakly, so a closed suite can be collected without being
        /// unregistered. The same suite may appear with several ids, one per open view.
        /// </summary>
        private static readonly List<KeyValuePair<WeakReference<ITestSuite>, Guid>> associatedSuites = new List<KeyValuePair<WeakReference<ITestSuite>, Guid>>();
        private static readonly object lockObject = new object();

        /// <summary>
        /// The suite to associate with the viewModelInstanceId for messaging.
        /// </summary>
        /// <param name="suite">Test Suite</param>
        /// <param name="viewModelInstanceId">Guid</param>
        public static void AssociateTestSuite(ITestSuite suite, Guid viewModelInstanceId)
        {
            if (suite == null)
            {
                throw new ArgumentNullException("suite");
            }

            // The list is shared by every caller, so adding and the sweep in the sender must not
            // interleave.
            lock (lockObject)
            {
                // Duplicates are not filtered, so associating the same pair twice delivers each
                // message twice to that view.
                associatedSuites.Add(new KeyValuePair<WeakReference<ITestSuite>, Guid>(new WeakReference<ITestSuite>(suite), viewModelInstanceId));
            }
        }

        /// <summary>
        /// Sends the messages to the viewModel that is associated to the ITestObject
        /// </summary>
        /// <typeparam name="T">Object</typeparam>
        /// <param name="testObject">ITestObject</param>
        /// <param name="message">Object</param>
        public static void SendDesignerMessage<T>(this ITestObject testObject, T message)
        {
            // An object with no owning suite resolves to null, and the private sender then drops
            // the message silently.
            testObject.EffectiveOwningSuite().SendDesignerMessage(message);
        }

        /// <summary>
        /// Sends the messages to the viewModel that is associated to the the ITestElement in the Suite
        /// </summary>
        /// <typeparam name="T">Object</typeparam>
        /// <param name="testElement">ITestElement</param>
        /// <param name="message">Object</param>
        public static void SendDesignerMessage<T>(this ITestElement testElement, T message)
        {
            testElement.EffectiveOwningSuite().SendDesignerMessage(message);
        }

        /// <summary>
        /// Sends the messages to the viewModel that is associated to the TestAsset
        /// </summary>
        /// <typeparam name="T">Object</typeparam>
        /// <param name="testAsset">TestAsset</param>
        /// <param name="message">Object</param>
        public static void SendDesignerMessage<T>(this ITestAsset testAsset, T message)
        {
            testAsset.EffectiveOwningSuite().SendDesignerMessage(message);
        }

        /// <summary>
        /// Sends the messages to the viewModel that is associated to the Dataset
        /// </summary>
        /// <typeparam name="T">Object</typeparam>
        /// <param name="dataDrivenDataTarget">IDataDrivenDataTarget</param>
        /// <param name="message">Object</param>
        public static void SendDesignerMessage<T>(this IDataDrivenDataTarget dataDrivenDataTarget, T message)
        {
            if (dataDrivenDataTarget == null)
            {
                throw new ArgumentNullException("dataDrivenDataTarget");
            }

            dataDrivenDataTarget.EffectiveOwningSuite().SendDesignerMessage(message);
        }

        /// <summary>
        /// Delivers the message to every view id registered for this exact suite instance. Matching
        /// is by reference, not by equality.
        /// </summary>
        private static void SendDesignerMessage<T>(this ITestSuite owningSuite, T message)
        {
            lock (lockObject)
            {
                if (owningSuite == null) return;

                // The loop walks backwards so RemoveAt does not shift entries not yet visited.
                for (var i = associatedSuites.Count - 1; i >= 0; i--)
                {
                    var item = associatedSuites[i];
                    ITestSuite suite;
                    var result = item.Key.TryGetTarget(out suite);
                    if (result)
                    {
                        if (suite == owningSuite)
                        {
                            // The view model id is the Messenger token, so only recipients
                            // registered with that token receive the message.
                            Messenger.Default.Send(message, item.Value);
                        }
                    }
                    else
                    {
                        // A suite that has been collected has no views left to notify, so its
                        // entry is pruned as soon as a send encounters it.
                        associatedSuites.RemoveAt(i);
                    }
                }
            }
        }
    }
}
