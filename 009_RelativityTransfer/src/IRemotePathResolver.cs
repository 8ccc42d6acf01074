/*
 * Maps one path string to a resolved path string.
 */
namespace Relativity.Transfer
{
    public interface IRemotePathResolver
    {
        string ResolvePath(string path);
    }
}
