// Stand-in for TORLATIX.Core.clsVec3: a 3-D vector.
using System;

namespace TORLATIX.Core
{
    public class clsVec3
    {
        public float x, y, z;

        public clsVec3() { }
        public clsVec3(float x, float y, float z) { this.x = x; this.y = y; this.z = z; }

        public static clsVec3 Subtract(clsVec3 a, clsVec3 b) { return new clsVec3(a.x - b.x, a.y - b.y, a.z - b.z); }

        public double Length() { return Math.Sqrt((double)x * x + (double)y * y + (double)z * z); }
    }
}
