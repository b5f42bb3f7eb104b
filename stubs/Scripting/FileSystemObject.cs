// Stand-in for the Windows scripting runtime's file system object (ProgId
// "Scripting.FileSystemObject"), which 014's Vise_Parameters reaches with CreateObject to write
// Vises_Temp.ini: only the members it calls, writing a real text file.
using System.IO;
using System.Runtime.InteropServices;

namespace Scripting
{
    [ProgId("Scripting.FileSystemObject")]
    public class FileSystemObject
    {
        public TextStream CreateTextFile(string FileName, bool Overwrite = true)
        {
            return new TextStream(new StreamWriter(new FileStream(FileName, Overwrite ? FileMode.Create : FileMode.CreateNew)));
        }
    }

    public class TextStream
    {
        private readonly StreamWriter writer;

        public TextStream(StreamWriter writer) { this.writer = writer; }

        public void WriteLine(string Text = "") { writer.WriteLine(Text); }

        public void Close() { writer.Close(); }
    }
}
