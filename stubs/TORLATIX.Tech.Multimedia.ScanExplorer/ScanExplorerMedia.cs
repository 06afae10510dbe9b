// Stand-in for the maker's multimedia library TORLATIX.Tech.Multimedia.ScanExplorer, with the
// members 014_TORLATIXScanExBaseVB calls: clsSS (one side-scan image: its place in a shared image
// stream, or its file), clsAVI (reads the frames of a RIFF-AVI film, each frame a JPEG/BMP chunk
// "NNdc"/"NNdb" of stream NN) and clsIPF (an IPF film, read here as such a RIFF container).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;

namespace TORLATIX.Tech.Multimedia.ScanExplorer
{
    /// <summary>One side-scan image: bytes iStreamPos..+iStreamLen of a shared stream, or a file.</summary>
    public class clsSS
    {
        public long iStreamPos;
        public int iStreamLen;
        public FileInfo oImgSSFile;
    }

    public class clsAVI : IDisposable
    {
        readonly FileStream m_file;
        readonly Dictionary<int, List<long[]>> m_frames = new Dictionary<int, List<long[]>>();

        public clsAVI(string fileName)
        {
            m_file = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
            BinaryReader r = new BinaryReader(m_file);
            if (m_file.Length < 12 || new string(r.ReadChars(4)) != "RIFF")
                throw new InvalidDataException(fileName + " is not a RIFF film.");
            Scan(r, 0, m_file.Length);
        }

        /// <summary>Walks the chunks in [pos, end); lists are entered, frame chunks are indexed.</summary>
        void Scan(BinaryReader r, long pos, long end)
        {
            while (pos + 8 <= end)
            {
                m_file.Position = pos;
                string id = new string(r.ReadChars(4));
                long size = r.ReadUInt32();
                if (id == "RIFF" || id == "LIST")
                    Scan(r, pos + 12, Math.Min(end, pos + 8 + size));
                else if (char.IsDigit(id[0]) && char.IsDigit(id[1]) && (id.EndsWith("dc") || id.EndsWith("db")))
                {
                    int stream = int.Parse(id.Substring(0, 2));
                    if (!m_frames.ContainsKey(stream)) m_frames[stream] = new List<long[]>();
                    m_frames[stream].Add(new long[] { pos + 8, size });
                }
                pos += 8 + size + (size & 1);
            }
        }

        int GetFrameCount(int stream)
        {
            return m_frames.ContainsKey(stream) ? m_frames[stream].Count : 0;
        }

        /// <summary>Frame index of stream nStream as an image; Nothing when there is no such frame.</summary>
        public Image GetStreamImage(int nStream, int index)
        {
            if (index < 0 || index >= GetFrameCount(nStream)) return null;
            long[] f = m_frames[nStream][index];
            byte[] data = new byte[f[1]];
            lock (m_file)
            {
                m_file.Position = f[0];
                for (int n = 0; n < data.Length; ) n += m_file.Read(data, n, data.Length - n);
            }
            using (Image img = Image.FromStream(new MemoryStream(data)))
                return new Bitmap(img);
        }

        public void Dispose()
        {
            m_file.Dispose();
        }
    }

    public class clsIPF : clsAVI
    {
        public clsIPF(string fileName) : base(fileName)
        {
        }
    }
}
