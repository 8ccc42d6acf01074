// Stand-in for ZetaLongPaths' ZlpDirectoryInfo (the package is not served): only the members
// that the project calls, written over System.IO.
using System.IO;

namespace ZetaLongPaths
{
    public class ZlpDirectoryInfo
    {
        public ZlpDirectoryInfo(string path)
        {
            FullName = path;
        }

        public string FullName { get; }

        public string Name => Path.GetFileName(FullName.TrimEnd('/', '\\'));

        public bool Exists => System.IO.Directory.Exists(FullName);

        /// <summary>The parent folder, or null at the root.</summary>
        public ZlpDirectoryInfo Parent
        {
            get
            {
                string full = Path.GetFullPath(FullName);
                string parent = full == Path.GetPathRoot(full) ? null : Path.GetDirectoryName(full.TrimEnd('/', '\\'));
                return string.IsNullOrEmpty(parent) ? null : new ZlpDirectoryInfo(parent);
            }
        }

        public void Create() => System.IO.Directory.CreateDirectory(FullName);

        public string GetFullPath() => ZlpPathHelper.GetFullPath(FullName);

        public override string ToString() => FullName;
    }
}
