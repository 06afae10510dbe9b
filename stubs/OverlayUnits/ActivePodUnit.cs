// Stand-in for the active POD overlay unit (57600 8N1, XON/XOFF, version letter a-j). After "{Q"
// it sends the counter by itself every 200 ms as a sign and five digits in tenths ("+01234"), until
// a new "{S" status request.
using System;

namespace OverlayUnits
{
    public class ActivePodUnit : GobUnit
    {
        volatile bool streaming;

        /// <summary>"e": an XPOD (fonts can be listed) with signed counter frames.</summary>
        public override string Version => "GOB41e";

        public ActivePodUnit(string port) : base(port) { }
        public ActivePodUnit(SerialLine line) : base(line) { }

        protected override void Query() => streaming = true;
        protected override void StopReporting() => streaming = false;

        protected override void Tick()
        {
            base.Tick();
            if (streaming) Send(Signed(Counter));
        }

        internal static string Signed(double counter)
        {
            long tenths = (long)Math.Round(counter * 10);
            return (tenths < 0 ? "-" : "+") + Math.Abs(tenths).ToString("00000");
        }
    }
}
