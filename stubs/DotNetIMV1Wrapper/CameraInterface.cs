// Stands in for DotNetIMV1Wrapper.CameraInterface, the .NET wrapper of a native panomorph
// (wide-angle lens) dewarping library. This managed replacement remaps the lens image held in the
// input buffer to a perspective view at a pan, tilt and zoom, written into the output buffer.
// Lens model: the lens image fills the ellipse inscribed in the input buffer's frame rectangle and
// covers 180 degrees; the angle from the optical axis grows linearly with the distance from the
// centre (equidistant). Pan turns the view right and tilt turns it up, in degrees from the optical
// axis; zoom is the view's horizontal field of view in degrees.
using System;
using System.Runtime.InteropServices;

namespace DotNetIMV1Wrapper
{
    public unsafe class CameraInterface : IDisposable
    {
        // Same layout as the caller's buffer description: size, frame rectangle, pixel data.
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        private struct Buffer
        {
            public uint width, height, frameX, frameY, frameWidth, frameHeight;
            public byte* data;
        }

        // Error codes, in the order of the library's list.
        private const uint E_ERR_OK = 0, E_ERR_COLORINVALID = 5, E_ERR_IBUFINVALID = 6,
            E_ERR_OBUFINVALID = 7, E_ERR_INDEXINVALID = 8, E_ERR_NOTINITALIZED = 9;
        private const uint E_RGB_24 = 1, E_RGB_24_STD = 4, E_COOR_RELATIVE = 1;
        private const double LensFieldOfView = 180.0;

        private Buffer input, output;
        private bool ready;
        private float pan, tilt, zoom = 90f;
        private float[] map;        // source x, y for each output pixel; NaN outside the lens image
        private bool mapStale = true;

        /// <summary>Takes the input and output buffer descriptions (copied; the pixel memory stays the caller's).</summary>
        public uint SetVideoParams(void* inputBuffer, void* outputBuffer, uint colorFormat)
        {
            ready = false;
            if (colorFormat != E_RGB_24 && colorFormat != E_RGB_24_STD) return E_ERR_COLORINVALID;
            input = *(Buffer*)inputBuffer;
            output = *(Buffer*)outputBuffer;
            if (input.data == null || input.frameWidth == 0 || input.frameHeight == 0
                || input.frameX + input.frameWidth > input.width || input.frameY + input.frameHeight > input.height)
                return E_ERR_IBUFINVALID;
            if (output.data == null || output.frameWidth == 0 || output.frameHeight == 0
                || output.frameX + output.frameWidth > output.width || output.frameY + output.frameHeight > output.height)
                return E_ERR_OBUFINVALID;
            ready = true;
            mapStale = true;
            return E_ERR_OK;
        }

        /// <summary>
        /// Sets the view of the given (1-based) view index, absolute or as offsets from the current
        /// view, and writes the resulting absolute pan (-180..180), tilt (-90..90) and zoom (1..180) back.
        /// </summary>
        public uint SetPosition(float* panValue, float* tiltValue, float* zoomValue, uint coordinates, uint viewIndex)
        {
            if (!ready) return E_ERR_NOTINITALIZED;
            if (viewIndex != 1) return E_ERR_INDEXINVALID;
            float p = *panValue, t = *tiltValue, z = *zoomValue;
            if (coordinates == E_COOR_RELATIVE)
            {
                p += pan; t += tilt; z += zoom;
            }
            p -= 360f * (float)Math.Floor((p + 180f) / 360f);
            pan = p;
            tilt = Math.Max(-90f, Math.Min(90f, t));
            zoom = Math.Max(1f, Math.Min(180f, z));
            *panValue = pan; *tiltValue = tilt; *zoomValue = zoom;
            mapStale = true;
            return E_ERR_OK;
        }

        /// <summary>Remaps the current input image into the output buffer's frame.</summary>
        public uint Update()
        {
            if (!ready) return E_ERR_NOTINITALIZED;
            if (mapStale) BuildMap();
            int ow = (int)output.frameWidth, oh = (int)output.frameHeight;
            int x0min = (int)input.frameX, x0max = (int)(input.frameX + input.frameWidth - 1);
            int y0min = (int)input.frameY, y0max = (int)(input.frameY + input.frameHeight - 1);
            int inStride = (int)input.width * 3, outStride = (int)output.width * 3;
            for (int v = 0; v < oh; v++)
            {
                byte* dst = output.data + (output.frameY + v) * outStride + output.frameX * 3;
                for (int u = 0; u < ow; u++, dst += 3)
                {
                    float sx = map[2 * (v * ow + u)], sy = map[2 * (v * ow + u) + 1];
                    if (float.IsNaN(sx))
                    {
                        dst[0] = dst[1] = dst[2] = 0;
                        continue;
                    }
                    int x0 = (int)Math.Floor(sx), y0 = (int)Math.Floor(sy);
                    float fx = sx - x0, fy = sy - y0;
                    int xa = Math.Max(x0min, Math.Min(x0max, x0)), xb = Math.Max(x0min, Math.Min(x0max, x0 + 1));
                    int ya = Math.Max(y0min, Math.Min(y0max, y0)), yb = Math.Max(y0min, Math.Min(y0max, y0 + 1));
                    byte* p00 = input.data + ya * inStride + xa * 3, p01 = input.data + ya * inStride + xb * 3;
                    byte* p10 = input.data + yb * inStride + xa * 3, p11 = input.data + yb * inStride + xb * 3;
                    for (int c = 0; c < 3; c++)
                    {
                        float top = p00[c] + (p01[c] - p00[c]) * fx, bottom = p10[c] + (p11[c] - p10[c]) * fx;
                        dst[c] = (byte)(top + (bottom - top) * fy + 0.5f);
                    }
                }
            }
            return E_ERR_OK;
        }

        // For each output pixel: the ray of the perspective view, turned by tilt then pan, and the
        // point where the lens images that ray.
        private void BuildMap()
        {
            int ow = (int)output.frameWidth, oh = (int)output.frameHeight;
            map = new float[2 * ow * oh];
            double half = Math.Min(zoom, 179.9) * Math.PI / 360.0;
            double f = ow / 2.0 / Math.Tan(half);
            double cp = Math.Cos(pan * Math.PI / 180.0), sp = Math.Sin(pan * Math.PI / 180.0);
            double ct = Math.Cos(tilt * Math.PI / 180.0), st = Math.Sin(tilt * Math.PI / 180.0);
            double rx = input.frameWidth / 2.0, ry = input.frameHeight / 2.0;
            double cx = input.frameX + rx, cy = input.frameY + ry;
            double maxTheta = LensFieldOfView * Math.PI / 360.0;
            for (int v = 0; v < oh; v++)
            {
                for (int u = 0; u < ow; u++)
                {
                    double x = u + 0.5 - ow / 2.0, y = v + 0.5 - oh / 2.0;   // image y points down
                    double y1 = y * ct - f * st, z1 = y * st + f * ct;         // tilt up
                    double x2 = x * cp + z1 * sp, z2 = -x * sp + z1 * cp;      // pan right
                    double rho = Math.Sqrt(x2 * x2 + y1 * y1);
                    double r = Math.Atan2(rho, z2) / maxTheta;
                    int i = 2 * (v * ow + u);
                    if (r > 1.0)
                    {
                        map[i] = map[i + 1] = float.NaN;
                        continue;
                    }
                    double ux = rho > 0 ? x2 / rho : 0, uy = rho > 0 ? y1 / rho : 0;
                    map[i] = (float)(cx + r * rx * ux - 0.5);
                    map[i + 1] = (float)(cy + r * ry * uy - 0.5);
                }
            }
            mapStale = false;
        }

        public void Dispose()
        {
            ready = false;
            map = null;
        }
    }
}
