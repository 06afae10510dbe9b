// Stand-in for TORLATIX.Core.clsNum: lenient number parsing of texts from arguments and settings.
using System;
using System.Globalization;

namespace TORLATIX.Core
{
    public static class clsNum
    {
        /// <summary>Parses a whole number; blanks around it are ignored; anything else gives 0.</summary>
        public static int ToInt(string s)
        {
            double d = ToDbl(s);
            if (d > int.MaxValue || d < int.MinValue) return 0;
            return (int)Math.Round(d);
        }

        /// <summary>Parses a number with '.' or ',' as decimal separator; anything else gives 0.</summary>
        public static double ToDbl(string s)
        {
            if (s == null) return 0;
            double d;
            string t = s.Trim().Replace(',', '.');
            if (double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, out d)) return d;
            return 0;
        }

        public static float ToSng(string s)
        {
            return (float)ToDbl(s);
        }
    }
}
