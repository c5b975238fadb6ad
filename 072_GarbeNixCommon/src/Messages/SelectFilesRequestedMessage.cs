/*
 * Describes a request to pick files: the default extension, the file types to offer and whether
 * only a single file may be chosen. All three are fixed at construction.
 */
using System.Collections.Generic;
using GarbeNix.Common.FileTypes;

namespace GarbeNix.Common.Messages {
    public class SelectFilesRequestedMessage {
        public SelectFilesRequestedMessage(string defaultExtension, IEnumerable<FileType> fileTypes, bool isSelectOnlyOneFile) {
            DefaultExtension = defaultExtension;
            FileTypes = fileTypes;
            IsSelectOnlyOneFile = isSelectOnlyOneFile;
        }
        
        public string DefaultExtension { get; private set; }
        public IEnumerable<FileType> FileTypes { get; private set; }
        public bool IsSelectOnlyOneFile { get; private set; }
    }
}
