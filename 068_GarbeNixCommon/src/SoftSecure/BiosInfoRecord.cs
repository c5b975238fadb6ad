/*
 * Holds BIOS details: the language and serial number can be set freely, while the characteristics
 * list is set only through a method that rejects null.
 */
using System;
using System.Collections.Generic;

namespace GarbeNix.Common.SoftSecure
{
  public class BiosInfoRecord
  {
    #region Methods
    public void SetCharacteristics(IList<short> characteristics)
    {
      if (characteristics == null) throw new ArgumentNullException("characteristics");

      // Keeps the caller's list reference rather than a copy, and Characteristics stays null until
      // this is called.
      Characteristics = characteristics;
    }
    #endregion

    #region Properties
    public IList<short> Characteristics { get; private set; }
    public string CurrentLanguage { get; set; }
    public string SerialNumber { get; set; }
    #endregion
  }
}
