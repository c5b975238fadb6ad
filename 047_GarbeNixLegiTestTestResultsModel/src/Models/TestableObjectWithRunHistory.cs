/*
 * Copies the fields of a testable object into a mutable record and adds a list for that object's
 * run history. The list is created once in the constructor, and only its contents can change
 * afterwards.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.TestResults.Models.Helper;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestableObjectWithRunHistory : ITestableObjectWithRunHistory, ICoverageTargetState
    {
        /// <summary>
        /// RunHistory is created first and starts empty. Its private setter keeps that list
        /// instance fixed, so callers fill it through Add. The seven members are then copied from
        /// the given object, and a null argument throws NullReferenceException at the first read.
        /// </summary>
        public TestableObjectWithRunHistory(ITestableObject testableObject)
        {
            RunHistory = new List<ITestObjectRun>();
            Id = testableObject.Id;
            ContextId = testableObject.ContextId;
            Path = testableObject.Path;
            Status = testableObject.Status;
            IsPartial = testableObject.IsPartial;
            RunDateTime = testableObject.RunDateTime;
            TestObjectId = testableObject.TestObjectId;
        }
        public long Id { get; set; }

        public Guid? ContextId { get; set; }

        public string Path { get; set; }

        public TestObjectStatus Status { get; set; }

        public bool IsPartial { get; set; }

        public DateTime RunDateTime { get; set; }

        public long TestObjectId { get; set; }
        
        public IList<ITestObjectRun> RunHistory { get; private set; }
    }
}
