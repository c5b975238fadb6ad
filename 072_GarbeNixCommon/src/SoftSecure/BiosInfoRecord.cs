using System;
using System.Collections.Generic;

namespace GarbeNix.Common.SoftSecure
{
    /// <summary>
    /// Single BIOS Info Class Object
    /// </summary>
    public class BiosInfoRecord
    {
        /// <summary>
        /// Characteristics stays null until SetCharacteristics is called. SerialNumber and
        /// CurrentLanguage may also be null.
        /// </summary>
        public BiosInfoRecord()
        {
        }

        /// <summary>
        /// Gets the characteristics associated with the BIOS.
        /// Characteristics will include attributes such 
        /// as the BIOS version or whether the BIOS is a plug-and-play BIOS.
        /// </summary>
        public IList<short> Characteristics { get; private set; }
        /// <summary>
        /// Sets the characteristics associated with the BIOS.
        /// Characteristics will include attributes such 
        /// as the BIOS version or whether the BIOS is a plug-and-play BIOS.
        /// </summary>
        /// <exception cref="ArgumentNullException"><paramref name="characteristics"/> is a <see langword="null"/>.</exception>
        public void SetCharacteristics(IList<short> characteristics)
        {
            if (characteristics == null)
            {
                throw new ArgumentNullException("characteristics");
            }

            // The caller's list is stored as given, not copied, so later changes to it show
            // through Characteristics.
            this.Characteristics = characteristics;
        }
        /// <summary>
        /// Gets the serial number of the BIOS.
        /// </summary>
        public string SerialNumber { get; set; }
        /// <summary>
        /// Gets the ISO identity of the currently installed language.
        /// </summary>
        public string CurrentLanguage { get; set; }

    }
}
