// Stand-in for TORLATIX.Core.clsUC: unit conversions (1 in = 25.4 mm, 1 ft = 304.8 mm).
using System;

namespace TORLATIX.Core
{
    public static class clsUC
    {
        /// <summary>Millimetres to hundredths of an inch (the unit of System.Drawing.Printing), rounded.</summary>
        public static int mmToInch100(int mm) { return (int)Math.Round(mm * 100.0 / 25.4); }

        /// <summary>Hundredths of an inch to millimetres, rounded.</summary>
        public static int inch100Tomm(int inch100) { return (int)Math.Round(inch100 * 25.4 / 100.0); }

        public static double mmToft(double mm) { return mm / 304.8; }
    }
}
