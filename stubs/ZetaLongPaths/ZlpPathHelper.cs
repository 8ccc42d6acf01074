// Stand-in for ZetaLongPaths' ZlpPathHelper (the package is not served): only the members that
// the project calls, written over System.IO.
using System;
using System.IO;

namespace ZetaLongPaths
{
    public static class ZlpPathHelper
    {
        public static string GetFullPath(string path) => Path.GetFullPath(path);

        internal static string GetRelativePath(string fromDirectory, string toPath)
        {
            Uri from = new Uri(Path.GetFullPath(fromDirectory).TrimEnd('/', '\\') + Path.DirectorySeparatorChar);
            Uri to = new Uri(Path.GetFullPath(toPath));
            return Uri.UnescapeDataString(from.MakeRelativeUri(to).ToString()).Replace('/', Path.DirectorySeparatorChar);
        }
    }
}
