// Stand-in for TORLATIX.Core.clsFH: file helpers.
using System;
using System.IO;

namespace TORLATIX.Core
{
    public static class clsFH
    {
        /// <summary>The files of a folder that fit the pattern, sorted by name (ordinal, case ignored).</summary>
        public static FileInfo[] GetSortedFilenames(DirectoryInfo di, string pattern)
        {
            FileInfo[] files = di.GetFiles(pattern);
            Array.Sort(files, delegate (FileInfo a, FileInfo b) { return string.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase); });
            return files;
        }
    }
}
