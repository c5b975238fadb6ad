namespace GarbeNix.LegiTest.VsExtension.Messages
{
  using System;

  /// <summary>
  /// Message indicated the selected group has changed
  /// </summary>
  internal class GroupSelectedChangedMessage
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="GroupSelectedChangedMessage"/> class.
        /// </summary>
        /// <param name="groupName">Name of the group.</param>
        /// <exception cref="System.ArgumentNullException">groupName</exception>
        public GroupSelectedChangedMessage(string groupName)
        {
            // Whitespace-only names are rejected too, not just null or empty, so GroupName always
            // has visible text.
            if (string.IsNullOrWhiteSpace(groupName))
            {
                throw new ArgumentNullException("groupName");
            }

            this.GroupName = groupName;
        }

        /// <summary>
        /// Gets the name of the group.
        /// </summary>
        /// <value>The name of the group.</value>
        public string GroupName { get; private set; }
    }
}
