// Stand-in for TORLATIX.Core.clsLogging and clsCore: the maker's message log. Messages go to
// Trace; ERR and WARN are always enabled, INFO and DETAIL when the environment variable
// TORLATIX_LOG_DETAIL is set.
using System;
using System.Diagnostics;

namespace TORLATIX.Core
{
    public static class clsCore
    {
        public enum enmClassTypes { CORE, CD, GUI, DB, IO }
    }

    public static class clsLogging
    {
        public enum enmMsgTypes { ERR, WARN, INFO, DETAIL }

        public static bool IsMsgEnabled(enmMsgTypes type, clsCore.enmClassTypes classType)
        {
            if (type == enmMsgTypes.ERR || type == enmMsgTypes.WARN) return true;
            return !string.IsNullOrEmpty(Environment.GetEnvironmentVariable("TORLATIX_LOG_DETAIL"));
        }

        public static void WriteMsg(enmMsgTypes type, clsCore.enmClassTypes classType, string className, string proc, string msg)
        {
            if (!IsMsgEnabled(type, classType)) return;
            Trace.WriteLine(string.Format("{0:s};{1};{2};{3}.{4};{5}", DateTime.Now, type, classType, className, proc, msg));
        }
    }
}
