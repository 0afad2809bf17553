// Stand-in (tests on .NET 10 only) for My.Computer's types of the .NET Framework Visual Basic runtime:
// the members the program's data classes call, handed on to Microsoft.VisualBasic.FileIO.FileSystem.
// With them the data classes' methods that name My.Computer can be compiled and run; the steps that
// really reach My.Computer still need WPF (the program's My module also holds My.Windows).
using System.Collections.ObjectModel;
using System.IO;
using VbFileSystem = Microsoft.VisualBasic.FileIO.FileSystem;

namespace Microsoft.VisualBasic.Devices
{
    public class ServerComputer
    {
        public MyServices.FileSystemProxy FileSystem { get; } = new MyServices.FileSystemProxy();
    }

    public class Computer : ServerComputer
    {
    }
}

namespace Microsoft.VisualBasic.MyServices
{
    public class FileSystemProxy
    {
        public void CopyFile(string sourceFileName, string destinationFileName, bool overwrite) =>
            VbFileSystem.CopyFile(sourceFileName, destinationFileName, overwrite);

        public void CreateDirectory(string directory) => VbFileSystem.CreateDirectory(directory);

        public void DeleteFile(string file) => VbFileSystem.DeleteFile(file);

        public bool DirectoryExists(string directory) => VbFileSystem.DirectoryExists(directory);

        public FileInfo GetFileInfo(string file) => VbFileSystem.GetFileInfo(file);

        public ReadOnlyCollection<string> GetFiles(string directory) => VbFileSystem.GetFiles(directory);

        public void WriteAllText(string file, string text, bool append) => VbFileSystem.WriteAllText(file, text, append);
    }
}
