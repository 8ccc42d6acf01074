/*
 * Refers to a file by ID and name, with an optional uploaded-file GUID.
 */
using System;

namespace Relativity.Services.Files
{
    public class FileRef
    {
        public int FileID { get; set; }
        public string Filename { get; set; }
        public Guid? UploadedFileGuid { get; set; }
    }
}
