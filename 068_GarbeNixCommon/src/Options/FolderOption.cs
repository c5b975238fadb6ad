/*
 * A string option holding a folder path plus a CheckExists flag for whoever validates or edits it;
 * the shorter constructor turns the check on. It shares the group's string options list, so Accept
 * is what distinguishes it from other strings.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    public class FolderOption : Option<string>
    {
        public FolderOption([Localizable( false )] string elementName, string title, string description, string defaultValue)
            : this(elementName, title, description, defaultValue, true)
        {
        }

        public FolderOption([Localizable(false)] string elementName,
            string title, string description, string defaultValue, bool checkExists) :
            base(elementName, title, description, defaultValue)
        {
            CheckExists = checkExists;
        }

        /// <summary>
        /// Only stored here; nothing in this class inspects the file system.
        /// </summary>
        public bool CheckExists { get; private set; }

        public override void Accept(IOptionVisitor visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }

            visitor.Visit(this);
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            group.StringOptions.Add(this);
        }
    }
}
