/*
 * One node of a test-object tree, holding its status, flags, child nodes, the wrapped test object
 * and its asserts.
 */
using GarbeNix.LegiTest.Contracts.Core;
using System.Collections.Generic;

namespace GarbeNix.LegiTest.HostIntegration.Models {
  public class TestObjectTreeItemModel {
    public TestObjectStatus Status { get; set; }
    public bool HasChildren { get; set; }
    public bool ContainsAssert { get; set; }
    public bool IsAssert { get; set; }
    /// <summary>
    /// Nothing creates Children or Asserts here, so both stay null until assigned.
    /// </summary>
    public List<TestObjectTreeItemModel> Children { get; set; }
    public TestObjectType TestObjectType { get; set; }
    public TestObjectModel TestObject { get; set; }
    public List<TestAssertModel> Asserts { get; set; }
  }
}
