// The hand-over between the invoker and the program: a memory-mapped file named by the id, in segments.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.MemoryMappedFiles;
using System.Runtime.Serialization.Formatters.Binary;
using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory
{
    /// <summary>
    /// Serializable because MemoryMapShare writes these objects with BinaryFormatter, which needs
    /// every type in the graph, ExportSettings included, to be serializable.
    /// </summary>
    [Serializable] public class InventorSharedData
    {
        public enum LanguageType { enu, deu, esn, fra, ita, jpn, kor, ptb, rus, chs, cht, csy, plk, huh, nld }
        public enum DisplayUnit { DisplayUnit_Metric, DisplayUnit_Imperial }
        public string InventorApplicationName { get; set; }
        public string InventorDisplayVersion { get; set; }
        public LanguageType InventorLanguageType { get; set; }
        public DisplayUnit InventorDisplayUnit { get; set; }
        public RevitExportSettings ExportSettings { get; set; }
    }

    [Serializable] public class RevitSharedData
    {
        public enum RevitRunningStatus { Normal, Converting, Success, SaveRevitFileFailed, SaveRVTFileFailed, E_RUN_FAIL }
        public RevitRunningStatus RunningStatus { get; set; }
        public List<CreatorError> Errors { get; set; } = new List<CreatorError>();
        public List<uint> ObjectsFinishedCreating { get; set; } = new List<uint>();
    }

    /// <summary>
    /// A file-backed memory-mapped file in the temp folder, named by the id, so that two processes
    /// share it. Each segment holds a length and one serialized object graph.
    /// </summary>
    public class MemoryMapShare
    {
        /// <summary>
        /// The aliases share values, so there are three segments: 0, 1 and 2. The value times
        /// SegmentSize gives a segment's offset: RevitWrite (1) starts at 8 MiB and
        /// RevitCreatingItemCount (2) at 16 MiB.
        /// </summary>
        public enum SegmentIndex { InvokerWrite, RevitWrite, RevitCreatingItemCount, InventorData = InvokerWrite, RevitData = RevitWrite }
        /// <summary>
        /// 8 &lt;&lt; 20 is 8,388,608 bytes (8 MiB), which makes the whole file 24 MiB.
        /// </summary>
        public const long SegmentSize = 8 << 20;
        readonly string path;

        public MemoryMapShare(string id)
        {
            path = Path.Combine(Path.GetTempPath(), "RFATranslator-" + id + ".shm");
        }

        public string FilePath { get { return path; } }

        MemoryMappedFile Open()
        {
            // OpenOrCreate with a capacity of three segments: the first caller creates the file at
            // full size, and later callers map the same file by path. Each read and write opens
            // and disposes its own mapping.
            return MemoryMappedFile.CreateFromFile(path, FileMode.OpenOrCreate, null, 3 * SegmentSize);
        }

        public void WriteData<T>(SegmentIndex segment, T data)
        {
            var stream = new MemoryStream();
            new BinaryFormatter().Serialize(stream, data);
            // The first 8 bytes of a segment hold the length, so the payload can be at most
            // SegmentSize − 8 bytes. A larger graph throws before the file is opened.
            if (stream.Length > SegmentSize - 8) throw new InvalidOperationException("The data does not fit into the segment.");
            using (var file = Open())
            using (var view = file.CreateViewAccessor((long)segment * SegmentSize, SegmentSize))
            {
                byte[] bytes = stream.ToArray();
                view.WriteArray(8, bytes, 0, bytes.Length);
                view.Write(0, (long)bytes.Length);
            }
        }

        /// <summary>Returns false (and default data) when the segment holds nothing.</summary>
        public bool ReadData<T>(SegmentIndex segment, out T data)
        {
            data = default(T);
            using (var file = Open())
            using (var view = file.CreateViewAccessor((long)segment * SegmentSize, SegmentSize))
            {
                long length = view.ReadInt64(0);
                // A segment that has never been written reads as zero, so the method returns
                // false.
                if (length <= 0) return false;
                var bytes = new byte[length];
                view.ReadArray(8, bytes, 0, bytes.Length);
                // The cast throws InvalidCastException when the stored graph is not a T.
                data = (T)new BinaryFormatter().Deserialize(new MemoryStream(bytes));
                return true;
            }
        }
    }
}
