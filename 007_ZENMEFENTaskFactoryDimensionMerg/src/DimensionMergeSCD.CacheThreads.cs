/*
 * Part of an SSIS pipeline component that merges dimension rows, this code holds the worker loops
 * that run on the component's threads. Matching threads wait until the special members input is
 * fully cached. They then take work units from _threadMatchKeysManager, test each key against the
 * opposite input's cache and put every key with a definite answer onto the shared
 * _matchedKeysQueue. Processing threads drain that queue through GetNextMatchedKey and ProcessKey
 * until every input is cached and every cache is empty. The threads share the queue, _statistics,
 * _threadExceptions and the sort high-water marks in _optimizedSortingIndexes, which are guarded
 * by _lockOptimizedSorting.
 */
#region Using directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Diagnostics;
using System.Threading;

using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;


#endregion

namespace ZENMEFEN.TaskFactory.DimensionMerge {
    public partial class DimensionMergeSCD : PipelineComponent  {

        #region GENERAL METHODS

        #region ProcessCache_Thread_MatchKeys
        /// <summary>
        /// Threaded method used to determine whether individual keys from
        /// existing dimension or the source branch exist in the opposite input.
        /// </summary>
        private void ProcessCache_Thread_MatchKeys() {
            // Any exception that escapes is posted as an error naming this method and rethrown, so
            // the thread ends with that failure.
            try {

                // A work unit pairs a batch of keys (KeysToMatch) with the cache they came from
                // (ThisCache) and the cache to search (OtherCache).
                MatchedKeyWorkUnit wu;
                // Counts empty work units so the "no work" debug message is posted only on every
                // tenth idle pass (10th, 20th, ...), not on every 50 ms sleep.
                int idleCount = 0;
                if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Threading))
                    _config.PostDebugInformation("Thread '" + System.Threading.Thread.CurrentThread.Name + "' (in MatchKeys): Started.", DimensionMergeSCDConfiguration.DebugMessageType.Threading);

                // No key is matched until the special members input is completely cached. The
                // thread polls every 50 ms and records the wait as caching delay in statistics.
                while (!_specialMembersInputCache.IsBufferCacheComplete) {
                    _statistics.ThreadDelayCachingRowsStart();
                    Thread.Sleep(50);
                    _statistics.ThreadDelayCachingRowsStop();
                }

                // Runs until the manager reports that no matching work remains.
                while (!_threadMatchKeysManager.IsWorkDone) {

                    bool keepGoing = true;
                    bool becauseQTooFull = true;
                    // Back-pressure: while the special members cache stays complete and the
                    // matched-key queue holds more than 2000 keys per runtime thread, the thread
                    // sleeps 50 ms and checks again. For example, with 4 runtime threads matching
                    // pauses while more than 8000 keys wait.
                    while (keepGoing && becauseQTooFull) {
                        becauseQTooFull = false;
                        // If the special members cache reports incomplete, keepGoing turns false
                        // and the throttle loop ends without sleeping.
                        if (keepGoing) keepGoing = _specialMembersInputCache.IsBufferCacheComplete;
                        if (!becauseQTooFull) {
                            becauseQTooFull = _matchedKeysQueue.Count > _numRuntimeThreads * 2000;
                        }
                        if (keepGoing && becauseQTooFull) {
                            _statistics.ThreadDelayCachingRowsStart();
                            Thread.Sleep(50);
                            _statistics.ThreadDelayCachingRowsStop();
                        }
                    }

                    #region Get Next WorkUnit
                    //Workaround for off chance threading issues were causing an enumeration error
                    //So exception would terminate thread, but MergeSCD does not realize no work actually happened
                    wu = _threadMatchKeysManager.GetWorkUnit();
                    try {
                        // An empty unit still falls through to the key loop below. Here the thread
                        // only sleeps 50 ms so it does not spin on the manager.
                        if (wu.IsEmpty) {
                            _statistics.ThreadDelayCachingRowsStart();
                            idleCount++;
                            if (idleCount % 10 == 0)
                                if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Threading))
                                    _config.PostDebugInformation("Thread '" + System.Threading.Thread.CurrentThread.Name + "' (in MatchKeys): Sleeping - no work.", DimensionMergeSCDConfiguration.DebugMessageType.Threading);
                            Thread.Sleep(50);
                            _statistics.ThreadDelayCachingRowsStop();
                        }
                    } catch (Exception ex) {
                        if (Debugger.IsAttached) Debugger.Break();
                        // Each catch in this method follows the same pattern. It posts an error to
                        // the component metadata and adds the exception to the shared
                        // _threadExceptions list, so the failure is visible outside this thread.
                        // It then throws a wrapped exception that ends the thread.
                        SSISUtility.Messaging.PostError(base.ComponentMetaData,
                            "Internal error (" + ex.Message + ") in MatchKeys thread getting next workunit.");
                        _threadExceptions.Add(ex);
                        throw new Exception("Internal error in MatchKeys getting next workunit.", ex);
                    }
                    #endregion

                    // Catches anything thrown from the key loop, including the wrapped exceptions
                    // rethrown by the inner sections, and wraps it once more.
                    try { //Another try to catch unexpected type exceptions
                        #region Analyze Keys

                        //Analyze keys
                        foreach (KeyStruct krd in wu.KeysToMatch) {
                            // Three-valued result: true means found in the other cache, false
                            // means definitely absent, and null means not yet determinable.
                            bool? cMatch;

                            #region Check is already queued
                            try {
                                // A key already queued, by this thread or another, is skipped and
                                // counted as a skipped row, so it is not processed twice.
                                if (_matchedKeysQueue.Contains(krd)) {
                                    _statistics.MatchingSkippedRowsAdd(1);
                                    continue;
                                }

                                // A key its own cache no longer reports is skipped as well. A null
                                // answer is treated the same as false.
                                bool? cHas = wu.ThisCache.ContainsBusinessKey(krd);
                                if (!cHas.HasValue || !cHas.Value) {
                                    _statistics.MatchingSkippedRowsAdd(1);
                                    continue;
                                }
                            } catch (Exception ex) {
                                if (Debugger.IsAttached) Debugger.Break();
                                string msg = "Internal error (" + ex.Message + ") in MatchKeys thread checking already queued status of key " + krd + ".";
                                SSISUtility.Messaging.PostError(base.ComponentMetaData, msg);
                                _threadExceptions.Add(ex);
                                throw new Exception(msg, ex);
                            }
                            #endregion
                            // Starts undetermined. Only the other cache's answer or the sort
                            // optimization below can make it definite.
                            cMatch = new bool?();
                            #region Match
                            try {
                                cMatch = wu.OtherCache.ContainsBusinessKey(krd);
                                // Debug output is produced only for definite answers. A null
                                // result posts nothing.
                                if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.BKMatching))
                                    if (cMatch.HasValue) {
                                        if (cMatch.Value)
                                            _config.PostDebugInformation("Thread '" + System.Threading.Thread.CurrentThread.Name + "' (in MatchKeys): Key '" + krd + "' from " + wu.ThisCache.InputType + " MATCHED to key in " + wu.OtherCache.InputType
                                                , DimensionMergeSCDConfiguration.DebugMessageType.BKMatching);
                                        else
                                            _config.PostDebugInformation("Thread '" + System.Threading.Thread.CurrentThread.Name + "' (in MatchKeys): Key '" + krd + "' from " + wu.ThisCache.InputType + " is DEFINITELY NOT in " + wu.OtherCache.InputType
                                                , DimensionMergeSCDConfiguration.DebugMessageType.BKMatching);
                                    }
                                // Only definite answers count as regular determinations. A null
                                // result is left for the sort optimization and may end up counted
                                // as undetermined.
                                if (cMatch.HasValue) {
                                    _statistics.MatchingRegularDeterminationsAdd(1);
                                }
                            } catch(Exception ex) {
                                if (Debugger.IsAttached)
                                    Debugger.Break();
                                string msg = "Internal error (" + ex.Message + ") in MatchKeys thread searching in other cache (" + wu.OtherCache.InputType + ") for key " + krd + ".";
                                SSISUtility.Messaging.PostError(base.ComponentMetaData, msg);
                                _threadExceptions.Add(ex);
                                throw new Exception(msg, ex);
                            }
                            #endregion

                            #region Attempt to utilize sort optimization
                            // The sort shortcut is tried only when the sorting optimization is on,
                            // the other cache is still being filled and the special members cache
                            // holds no keys. It also needs the key to have a sort position (>= 0)
                            // in its own cache.
                            try {
                                //Check sort order 
                                if (_sortingOptimized && !wu.OtherCache.IsBufferCacheComplete &&
                                        _specialMembersInputCache.CachedKeys == 0) { //numCachedKeys == 0 => no new members when we are using sorting opt

                                    //Get sort index
                                    long thisKeySortOrder = wu.ThisCache.GetKeySortOrder(krd);

                                    //If we have sort index of this cache for the key
                                    if (thisKeySortOrder >= 0) {

                                        // A confirmed match raises the high-water mark of each
                                        // cache, keyed by cache ID, to the matched key's sort
                                        // position there. Math.Max keeps the marks from moving
                                        // backwards when threads finish out of order.
                                        if (cMatch.HasValue && cMatch.Value) {
                                            try {
                                                //Note that we can get the key index if we already know its in the item...
                                                //Not often happens, but its a good case to check
                                                long otherKeySortOrder = wu.OtherCache.GetKeySortOrder(krd);
                                                // If the key has no sort position in the other
                                                // cache, neither mark changes.
                                                if (otherKeySortOrder >= 0) {
                                                    // The lock makes the read-compare-write of both
                                                    // entries atomic across matching threads.
                                                    lock (_lockOptimizedSorting) { //Multiple threads!
                                                        _optimizedSortingIndexes[wu.ThisCache.ID] = Math.Max((long)_optimizedSortingIndexes[wu.ThisCache.ID], thisKeySortOrder);
                                                        _optimizedSortingIndexes[wu.OtherCache.ID] = Math.Max((long)_optimizedSortingIndexes[wu.OtherCache.ID], otherKeySortOrder);
                                                        if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.BKMatching))
                                                            _config.PostDebugInformation("Thread '" + System.Threading.Thread.CurrentThread.Name + "' (in MatchKeys): Recording sort optimization indexes for " + wu.ThisCache.InputType + ": " + _optimizedSortingIndexes[wu.ThisCache.ID] + " and " + wu.OtherCache.InputType + ": " + _optimizedSortingIndexes[wu.OtherCache.ID]
                                                                , DimensionMergeSCDConfiguration.DebugMessageType.BKMatching);
                                                    }
                                                }
                                            } catch (Exception ex) {
                                                if (Debugger.IsAttached)
                                                    Debugger.Break();
                                                string msg = "Internal error (" + ex.Message + ") in MatchKeys thread recording sort optimization info for key " + krd + ".";
                                                SSISUtility.Messaging.PostError(base.ComponentMetaData, msg);
                                                _threadExceptions.Add(ex);
                                                throw new Exception(msg, ex);
                                            }
                                        } else if (cMatch.HasValue == false) {
                                            // Undetermined key: if its sort position is below this
                                            // cache's high-water mark, a later key of this cache
                                            // has already been matched, so with sorted inputs this
                                            // key would already have shown up in the other cache.
                                            // For example, with a mark of 120, a key at position
                                            // 80 becomes false, while one at 150 stays null.
                                            try {
                                                lock (_lockOptimizedSorting) { //Multiple threads!
                                                    //Check indexes
                                                    if (thisKeySortOrder < (long)_optimizedSortingIndexes[wu.ThisCache.ID]) {
                                                        //Key is not new and should exist in other cache before this key
                                                        //Since this key not in there, we know its definitely not in there
                                                        cMatch = false;
                                                        // A hit is counted twice, in the audit field and in
                                                        // statistics, the latter as a sort-optimization
                                                        // determination instead of a regular one.
                                                        _auditCacheSortOptimizationHits++;
                                                        _statistics.MatchingSortOptimizationDeterminationsAdd(1);
                                                        if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.BKMatching))
                                                            _config.PostDebugInformation("Thread '" + System.Threading.Thread.CurrentThread.Name + "' (in MatchKeys): Key '" + krd + "' from " + wu.ThisCache.InputType + " is DEFINITELY NOT in " + wu.OtherCache.InputType + " (due to sort optimization)"
                                                                , DimensionMergeSCDConfiguration.DebugMessageType.BKMatching);
                                                    }
                                                }
                                            } catch (Exception ex) {
                                                if (Debugger.IsAttached)
                                                    Debugger.Break();
                                                string msg = "Internal error (" + ex.Message + ") in MatchKeys thread using sort optimization info for key " + krd + ".";
                                                SSISUtility.Messaging.PostError(base.ComponentMetaData, msg);
                                                _threadExceptions.Add(ex);
                                                throw new Exception(msg, ex);
                                            }
                                        }
                                    }
                                }
                                #endregion
                            } catch (Exception ex) {
                                // Wraps any failure from the whole optimization step, including
                                // those already wrapped by the inner catches, with a message
                                // naming this step.
                                if (Debugger.IsAttached)
                                    Debugger.Break();
                                string msg = "Internal error (" + ex.Message + ") in MatchKeys thread using sort order optimizations with key " + krd + ".";
                                SSISUtility.Messaging.PostError(base.ComponentMetaData, msg);
                                _threadExceptions.Add(ex);
                                throw new Exception(msg, ex);
                            }
                            #region Queue the key if it exists in both inputs
                            try {
                                // Any key with a definite answer is queued, whether it matched
                                // (true) or is definitely absent (false). Only null keys are left
                                // out, and they are counted as undetermined.
                                if (cMatch.HasValue) {
                                    //Queue the cached key
                                    bool queued = false;
                                    // Checks the own cache again just before enqueueing, so a key
                                    // that has left its cache since the first check is not queued.
                                    bool? selfHas = wu.ThisCache.ContainsBusinessKey(krd);
                                    if (selfHas.HasValue && selfHas.Value)
                                        queued = _matchedKeysQueue.Enqueue(krd);

                                    // Enqueue returns false for a key already present, for example
                                    // when two threads decide the same key. That case only posts a
                                    // duplicate debug message.
                                    if (queued) {
                                        //The first time a match is made, we know all the cached stuff has gotten
                                        //matched in and been registered with statistics. Changes to the input
                                        //buffers' number of rows should not be expected past this point.
                                        if (_auditTimeOfFirstMatch == null) {
                                            // Only the first queued key sets these audit values.
                                            // The cache size sums rows across the three caches,
                                            // e.g. 500 + 0 + 700 = 1200.
                                            _auditTimeOfFirstMatch = DateTime.Now;
                                            _auditCacheSizeOfFirstMatch = _existingDimensionInputCache.CachedRows + _specialMembersInputCache.CachedRows + _sourceSystemInputCache.CachedRows;
                                        }

                                        if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.BKMatching))
                                           _config.PostDebugInformation("Thread '" + System.Threading.Thread.CurrentThread.Name + "' (in MatchKeys): Key '" + krd + "' queued up"
                                                , DimensionMergeSCDConfiguration.DebugMessageType.BKMatching);
                                    } else {
                                        if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.BKMatching))
                                            _config.PostDebugInformation("Thread '" + System.Threading.Thread.CurrentThread.Name + "' (in MatchKeys): Key '" + krd + "' not queued (duplicate)"
                                                , DimensionMergeSCDConfiguration.DebugMessageType.BKMatching);
                                    }
                                } else {
                                    // The other cache could not answer and the sort shortcut did
                                    // not apply.
                                    _statistics.MatchingUndeterminedAdd(1);
                                }
                            } catch (Exception ex) {
                                if (Debugger.IsAttached) Debugger.Break();
                                string msg = "Internal error (" + ex.Message + ") in MatchKeys thread attempting to queue key " + krd + ".";
                                SSISUtility.Messaging.PostError(base.ComponentMetaData, msg);
                                _threadExceptions.Add(ex);
                                throw new Exception(msg, ex);
                            }
                        }
                        #endregion

                        #endregion //Analyze Keys

                    } catch (Exception ex) {
                        if (Debugger.IsAttached)
                            Debugger.Break();
                        // Last-resort catch for the whole analysis of this work unit.
                        SSISUtility.Messaging.PostError(base.ComponentMetaData, "Internal error (" + ex.Message + ") in MatchKeys thread.");
                        _threadExceptions.Add(ex);
                        throw new Exception("Internal error in MatchKeys thread.", ex);
                    }

                    // With threading disabled, the method returns after a single work unit instead
                    // of looping until all work is done.
                    if (_config.DebugDisableThreading) break;    //EXIT CONDITION          
                }

                // Reached only when the work loop ends without an exception.
                if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Threading))
                    _config.PostDebugInformation("Thread '" + System.Threading.Thread.CurrentThread.Name + "' (in MatchKeys): Work is done.", DimensionMergeSCDConfiguration.DebugMessageType.Threading);

            } catch (Exception ex) {
                if (Debugger.IsAttached) Debugger.Break();
                SSISUtility.Messaging.PostError(base.ComponentMetaData, "Internal error (" + ex.Message + ") in ProcessCache_Thread_MatchKeys.");
                // A bare throw keeps the original stack trace for whoever observes the thread.
                throw;
            }
        }
        #endregion

        #region GetDateTimeOrConvertDateTimeOffset
		/// <summary>
		/// Normalizes a cell value to a nullable DateTime. Null gives null, a boxed DateTime is
		/// returned as is, and a DateTimeOffset is converted. Any other type, such as a string,
		/// gives null instead of throwing.
		/// </summary>
		private static DateTime? GetDateTimeOrConvertDateTimeOffset(object value) {
			if (value == null) return null;
			DateTime? dtValue = value as DateTime?;
			if (!dtValue.HasValue) {
				DateTimeOffset? dtoValue = value as DateTimeOffset?;
				// LocalDateTime converts into the machine's time zone. For example, 12:00 +00:00
				// on a UTC+2 machine gives 14:00.
				if (dtoValue.HasValue) return dtoValue.Value.LocalDateTime;
			} else return dtValue;

			// Reached only when the value is neither a DateTime nor a DateTimeOffset.
			return null;
		}
		#endregion

		#region ProcessCache_Thread_ProcessKey
		/// <summary>
		/// Threaded method used to process Existing Dimension Input and Source Branch Input
		/// based on matched keys from MatchKeys thread methods.
		/// </summary>
        private void ProcessCache_Thread_ProcessKey() {
            // Any exception that escapes is posted as an error naming this method and rethrown
            // unchanged.
            try {

                //LOGIC
                //Wait until we have a matched key, then get it. Allow new key matches
                //only while there are still unknown rows being cached.
                //Now look up row in each cache and process it. Change SCD, inferred members,
                //increments after processing matched values, or if statistics, after any
                //processing if no changes are made. (Determine updated in correct process.)
                //Also, change the insert only date (if needed) after settting IsCurrent.
                //Dump unused columns to unused output and redirected error output.

                int idleCount = 0;
                if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Threading))
                    _config.PostDebugInformation("Thread '" + System.Threading.Thread.CurrentThread.Name + "' (in ProcessKey): Started.", DimensionMergeSCDConfiguration.DebugMessageType.Threading);

                bool keepGoing = true;
                // The column definitions are built once per thread, before the loop, and reused
                // for every key.
                DimensionMergeSCDConfiguration.InputColumnDefinitionList inputExistingColumnDefinitions = GetNonNullExistingColumns();
                while (keepGoing) { //ENTER LOOP

                    // Reset on every pass so nothing from the previous key carries over.
                    KeyStruct ks = KeyStruct.NullKeyStruct;

                    //Get next matched key
                    object[] cachedBuff = null;
                    List<object[]> cachedUnknownMemberBuffs = null;
					object[] UnknownMemberBuff = null;
					object[] noFindDim = null;

                    // Returns the next key and fills the four buffers by reference. Any buffer
                    // left null is passed on to ProcessKey as null.
                    ks = GetNextMatchedKey(ref cachedBuff, ref cachedUnknownMemberBuffs, ref UnknownMemberBuff, ref noFindDim);

                    // ProcessKey returns the updated idle count, which is carried into the next
                    // pass.
                    idleCount = ProcessKey(ks, idleCount, cachedBuff, inputExistingColumnDefinitions, cachedUnknownMemberBuffs, UnknownMemberBuff, noFindDim);

                    #region Exit Conditions
                    try {
                        // Keeps going while any input is still being cached. Once all are cached,
                        // it keeps going while any of the three caches still holds keys. For
                        // example, with existing 0, special 0 and source 3 keys, the loop
                        // continues.
                        keepGoing = !ProcessCache_InputsCompletelyCached();
                        if (!keepGoing) keepGoing = _existingDimensionInputCache.CachedKeys != 0;
                        if (!keepGoing) keepGoing = _specialMembersInputCache.CachedKeys != 0;
                        if (!keepGoing) keepGoing = _sourceSystemInputCache.CachedKeys != 0;
                        // With threading disabled, only one key is handled per call.
                        if (keepGoing) keepGoing = !_config.DebugDisableThreading;
                    } catch (Exception ex) {
                        if (Debugger.IsAttached) Debugger.Break();
                        string msg = "Internal error (" + ex.Message + ") in ProcessKey determining completion.";
                        SSISUtility.Messaging.PostError(base.ComponentMetaData, msg);
                        _threadExceptions.Add(ex);
                        throw new Exception(msg, ex);
                    }
					#endregion //Exit Conditions

				} //EXIT LOOP

				if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Threading))
					_config.PostDebugInformation("Thread '" + System.Threading.Thread.CurrentThread.Name + "' (in ProcessKey): Work is done.", DimensionMergeSCDConfiguration.DebugMessageType.Threading);

			} catch (Exception ex) {
				// Breaks into an attached debugger before posting the error, then rethrows the
				// original exception.
				if (Debugger.IsAttached) Debugger.Break();
				SSISUtility.Messaging.PostError(base.ComponentMetaData, "Internal error (" + ex.Message + ") in ProcessCache_Thread_ProcessKey.");
                throw;
			}
		}
		#endregion

		#endregion //GENERAL METHODS

    }
}
