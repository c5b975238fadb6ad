/*
 * Event data carrying a page count that is fixed at creation.
 */
using System;

namespace ComparisonDocumentation
{
  internal class PageCountEventArgs : EventArgs
  {
    public int PageCount { get; private set; }

    public PageCountEventArgs(int pageCount)
    {
      PageCount = pageCount;
    }
  }
}
