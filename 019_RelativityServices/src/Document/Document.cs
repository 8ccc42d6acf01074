/*
 * Is a document reference built from an identifier plus a folder reference; the inherited artifact
 * ID is left at 0.
 */
using Relativity.Kepler.Services;
using Relativity.Services.Choice;
using Relativity.Services.Field;
using Relativity.Services.Folder;
using Relativity.Services.Search;
using Relativity.Services.User;

namespace Relativity.Services.Document
{
    public class Document : DocumentRef
    {
        public Document(string identifier, FolderRef folder)
            : base(identifier)
        {
            this.Folder = folder;
        }

        public FolderRef Folder { get; set; }
    }
}
