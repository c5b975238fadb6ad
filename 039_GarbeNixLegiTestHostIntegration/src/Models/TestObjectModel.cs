/*
 * Describes one test object by id, optional parent id and parent unique id, name, type, step type,
 * available test count and trash flag.
 */
using GarbeNix.LegiTest.Contracts.Core;
using System;

namespace GarbeNix.LegiTest.HostIntegration.Models {
  public class TestObjectModel {
    public Int64 Id { get; set; }
    public Int64? ParentId { get; set; }
    public Guid? ParentUniqueId { get; set; }
    public Guid TestObjectUniqueId { get; set; }
    public String TestObjectName { get; set; }
    public TestObjectType TestObjectType { get; set; }
    public TestStepType TestStepType { get; set; }
    /// <summary>
    /// Returns an empty string, not null, when the name is null, empty or whitespace only.
    /// </summary>
    public override string ToString() {
      if (!String.IsNullOrWhiteSpace(this.TestObjectName))
        return this.TestObjectName;
      return String.Empty;
    }
    public Int64? NumberOfTestsAvailable { get; set; }
    public Boolean IsTrash { get; set; }
    public TestObjectModel() {

    }
  }
}
