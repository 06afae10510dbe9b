// Stand-in for TORLATIX.Core.clsMB: the maker's message boxes.
using System.Windows.Forms;

namespace TORLATIX.Core
{
    public static class clsMB
    {
        public static void ErrMsg(string msg)
        {
            clsLogging.WriteMsg(clsLogging.enmMsgTypes.ERR, clsCore.enmClassTypes.CD, "clsMB", "ErrMsg", msg);
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }
}
