using System.IO;

namespace Interop.Resources.Files
{
    /// <summary>
    /// Writes the viewer server embedded in this assembly to a file, which DllCreate then loads.
    /// </summary>
    internal static class Loader
    {
        public static string FileName1;

        public static void Load()
        {
            if (FileName1 != null && File.Exists(FileName1))
                return;
            byte[] buffer;
            using (Stream s = typeof(Loader).Assembly.GetManifestResourceStream("PanoramoViewer.dll"))
            {
                buffer = new byte[s.Length];
                for (int n = 0; n < buffer.Length; )
                    n += s.Read(buffer, n, buffer.Length - n);
            }
            string dir = Path.Combine(Path.GetTempPath(), "TORLATIX.DrasaRia");
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, "PanoramoViewer.dll");
            // A file another process has loaded is unlinked, never rewritten in place.
            if (File.Exists(file) && !System.Linq.Enumerable.SequenceEqual(File.ReadAllBytes(file), buffer))
                File.Delete(file);
            if (!File.Exists(file))
                Dalrivex.Com.Activator.SaveBufferToFile(file, buffer);
            FileName1 = file;
        }
    }
}
