using kCura.Relativity.DataReaderClient;

namespace Fentaza.Relativity.Client.Models
{
    /// <summary>
    /// The settings file of an import.
    /// </summary>
    class Settings
    {
        public bool TextFieldIsFilePath { get; set; }
        public NativeFileCopyModeEnum NativeCopyMode { get; set; }
        public OverwriteModeEnum OverwriteMode { get; set; }
        public bool SendEmailOnCompletion { get; set; }
    }
}
