using Relativity.Kepler.Services;
using Relativity.Services.Asset;
using Relativity.Services.Choice;
using Relativity.Services.Field;
using Relativity.Services.Folder;
using Relativity.Services.GuidList;
using Relativity.Services.Keyword;
using Relativity.Services.LongText;
using Relativity.Services.Multi;
using Relativity.Services.MultipleObject;
using Relativity.Services.ObjectType;
using Relativity.Services.Relativity;
using Relativity.Services.Relativity.DocumentRecordCount;
using Relativity.Services.Relativity.DocumentRetentionPolicies;
using Relativity.Services.Relativity.DocumentsPerUser;
using Relativity.Services.Relativity.ExecutionStatus;
using Relativity.Services.Relativity.Forensics;
using Relativity.Services.Relativity.ProtectedFile;
using Relativity.Services.Search;
using Relativity.Services.SingleObject;
using Relativity.Services.User;
using Relativity.Services.UserInfo;

namespace Relativity.Services.Document
{
    /// <summary>
    /// A document that is placed into a folder and identified by its identifier rather than an
    /// artifact ID.
    /// </summary>
    public class Document : DocumentRef
    {
        /// <summary>
        /// There is no parameterless constructor, so serializers that need one cannot create this
        /// type directly.
        /// </summary>
        public Document(string identifier, FolderRef folder)
            : base(identifier)
        {
            this.Folder = folder;
        }

        public FolderRef Folder { get; set; }
    }
}
