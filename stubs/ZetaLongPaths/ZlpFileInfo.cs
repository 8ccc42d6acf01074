// Stand-in for ZetaLongPaths' ZlpFileInfo (the package is not served): only the members that
// ConvertToNli, the EDRM exporter and RelativityClient call, written over System.IO.
using System.IO;

namespace ZetaLongPaths
{
    public class ZlpFileInfo
    {
        public ZlpFileInfo(string path)
        {
            FullName = path;
        }

        public string FullName { get; }

        public string Name => Path.GetFileName(FullName);

        public string NameWithoutExtension => Path.GetFileNameWithoutExtension(FullName);

        public string Extension => Path.GetExtension(FullName);

        public bool Exists => File.Exists(FullName);

        public ZlpDirectoryInfo Directory => new ZlpDirectoryInfo(Path.GetDirectoryName(Path.GetFullPath(FullName)));

        public FileStream OpenRead() => File.OpenRead(FullName);

        public FileStream OpenCreate() => new FileStream(FullName, FileMode.Create, FileAccess.ReadWrite);

        public string ReadAllText() => File.ReadAllText(FullName);

        public void Delete()
        {
            if (Exists)
            {
                File.Delete(FullName);
            }
        }

        /// <summary>The path of this file relative to the given folder.</summary>
        public string MakeRelativeTo(ZlpDirectoryInfo directory) => ZlpPathHelper.GetRelativePath(directory.FullName, FullName);

        /// <summary>This file's path, taken as relative, made absolute under the given folder.</summary>
        public ZlpFileInfo MakeAbsoluteTo(ZlpDirectoryInfo directory) =>
            new ZlpFileInfo(Path.GetFullPath(Path.Combine(directory.FullName, FullName)));

        public override string ToString() => FullName;
    }
}
