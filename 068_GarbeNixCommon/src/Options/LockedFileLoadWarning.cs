/*
 * A load warning for a locked file, naming what the file holds and its path in its own message.
 */
using System;
using System.Globalization;

namespace GarbeNix.Common.Options
{
    public class LockedFileLoadWarning : LoadWarning
    {
        public LockedFileLoadWarning(string contentDescription, string fileName)
        {
            // Both arguments must be non-empty; either failing throws ArgumentNullException.
            if ( string.IsNullOrEmpty( contentDescription ) )
            {
                throw new ArgumentNullException( "contentDescription" );
            }

            if ( string.IsNullOrEmpty( fileName ) )
            {
                throw new ArgumentNullException( "fileName" );
            }

            ContentDescription = contentDescription;
            FileName = fileName;
        }

        /// <summary>
        /// Has a public setter, so this text can be replaced after construction, unlike FileName.
        /// </summary>
        public string ContentDescription { get; set; }
        public string FileName { get; private set; }

        public override string ToString()
        {
            return String.Format( CultureInfo.CurrentCulture, Strings.LockedFileLoadWarning_Message, ContentDescription, FileName );
        }
    }
}
