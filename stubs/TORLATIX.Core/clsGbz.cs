// Stand-in for TORLATIX.Core.clsGbz: global settings; DECSEP is the decimal separator of the culture.
using System.Globalization;

namespace TORLATIX.Core
{
    public static class clsGbz
    {
        public static string DECSEP { get { return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator; } }
    }
}
