/*
 * A string option holding a file path plus a CheckExists flag for whoever validates or edits it;
 * the shorter constructor turns the check on. It is filed under the group's string options, so
 * only Accept tells it apart from other strings there.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    public class FileOption : Option<string>
    {
        public FileOption([Localizable(false)] string elementName, string title, string description, string defaultValue)
            : this(elementName, title, description, defaultValue, true)
        {
        }

        public FileOption([Localizable( false )] string elementName,
            string title, string description, string defaultValue, bool checkExists) :
            base(elementName, title, description, defaultValue)
        {
            CheckExists = checkExists;
        }

        /// <summary>
        /// Only stored here; nothing in this class touches the file system.
        /// </summary>
        public bool CheckExists { get; private set; }

        public override void Accept(IOptionVisitor visitor)
        {
            if ( visitor == null )
            {
                throw new ArgumentNullException( "visitor" );
            }

            visitor.Visit( this );
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if ( group == null )
            {
                throw new ArgumentNullException( "group" );
            }

            group.StringOptions.Add( this );
        }
    }
}
