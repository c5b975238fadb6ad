/*
 * Event data carrying the element whose name changed. The constructor rejects null, a check that
 * never fails when T is a value type.
 */
using System;

namespace GarbeNix.LegiTest.Contracts.Core
{
  public class ElementNameChangedEventArgs<T> : EventArgs
  {

    private T element;

    public ElementNameChangedEventArgs(T element)
    {
      if (element == null)
        throw new ArgumentNullException("element");

      Element = element;
    }

    public T Element
    {
      get
      {
        return this.element;
      }
      private set
      {
        this.element = value;
      }
    }
  }
}
