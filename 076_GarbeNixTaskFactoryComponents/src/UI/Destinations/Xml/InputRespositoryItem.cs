/*
 * Links an input ID string to a DevExpress lookup-edit repository item; either property may be
 * null.
 */
using System;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Xml
{
  internal class InputRespositoryItem
  {
    public String InputId { get; set; }
    public DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit RepositoryItem { get; set; }
  }
}
