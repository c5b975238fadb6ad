/*
 * Carries the paths picked in a file selection, together with the object that posted them; both
 * are set once by the constructor and only read afterwards.
 */
using System.Collections.Generic;

namespace GarbeNix.Common.Messages {
    public class SelectFilesPostedMessage {
        public SelectFilesPostedMessage(object sender, IEnumerable<string> selectedFileSystemObjects) {
            Sender = sender;
            SelectedFileSystemObjects = selectedFileSystemObjects;
        }
        
        public IEnumerable<string> SelectedFileSystemObjects { get; private set; }
        
        public object Sender { get; private set; }
    }
}
