/*
 * Records one run of a test object: its timing, status, owning object, covered items and number of
 * tests run. The run time is worked out from the start and end times on every read.
 */
using GarbeNix.LegiTest.Contracts.Core;
using System;
using System.Collections.Generic;

namespace GarbeNix.LegiTest.HostIntegration.Models {
  public class TestObjectRunModel {
    /// <summary>
    /// CoveredItems starts as an empty list, so callers can add items without a null check, though
    /// the setter can still replace it.
    /// </summary>
    public TestObjectRunModel() {
      this.CoveredItems = new List<TestObjectCoveredItemModel>();
    }
    public Int64 Id { get; set; }
    public Int64? ParentId { get; set; }
    public DateTime StartTime { get; set; }
    public DateTime? EndTime { get; set; }
    public Double RunTimeInSeconds {
      get {
        return TestObjectRunModel.CalculateRunTime(this.StartTime, this.EndTime);
      }
    }
    /// <summary>
    /// Returns 0 while no end time is set. A start of 10:00:00 and an end of 10:00:02.5 give 2.5,
    /// and an end before the start gives a negative value.
    /// </summary>
    public static Double CalculateRunTime(DateTime startTime, DateTime? endTime) {
      if (endTime == null)
        return 0;

      return (endTime.Value - startTime).TotalSeconds;
    }
    public TestObjectStatus TestObjectStatus { get; set; }
    public Int64 TestObjectId { get; set; }
    public Guid TestObjectUniqueId { get; set; }
    public IList<TestObjectCoveredItemModel> CoveredItems { get; set; }
    public Int64? NumberOfTestsRun { get; set; }
  }
}
