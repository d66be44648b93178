/*
 * An item of the file system (a file or a folder) that the program lists and picks.
 */
namespace ObraNor.IO.FileSystemUtilities
{
    public interface IFileSystemItem
    {
    }
}
