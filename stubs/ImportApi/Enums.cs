// Stand-in for the import library's copy and overwrite modes (kCura.Relativity.DataReaderClient).
namespace kCura.Relativity.DataReaderClient
{
    public enum NativeFileCopyModeEnum
    {
        DoNotImportNativeFiles,
        CopyFiles
    }

    public enum OverwriteModeEnum
    {
        /// <summary>Only creates documents; an identifier that already exists is an error.</summary>
        Append,
        /// <summary>Only updates documents; an identifier that does not exist is an error.</summary>
        Overlay,
        /// <summary>Creates or updates.</summary>
        AppendOverlay
    }
}
