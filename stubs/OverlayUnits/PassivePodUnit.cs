// Stand-in for the passive POD overlay unit (57600 8N1, XON/XOFF, version letter F-Z). It speaks
// only when asked: each "{Q" is answered with the counter as five digits in tenths ("01234").
using System;

namespace OverlayUnits
{
    public class PassivePodUnit : GobUnit
    {
        /// <summary>"H": unsigned five-digit counter replies.</summary>
        public override string Version => "GOB40H";

        public PassivePodUnit(string port) : base(port) { }
        public PassivePodUnit(SerialLine line) : base(line) { }

        protected override void Query() => Send(((long)Math.Round(Math.Abs(Counter) * 10)).ToString("00000"));
    }
}
