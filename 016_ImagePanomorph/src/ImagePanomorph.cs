/*
 * Turns an input frame, kept as tightly packed 24-bit RGB bytes, into a view at a chosen pan, tilt
 * and zoom through a native camera interface, and exposes that view as a Bitmap. Bitmaps are first
 * flattened by LoadPicture, and the constructors pass the bytes and starting view to Initialize. A
 * redraw runs SetPosition, then Update, then a copy of the buffer at outPtr into outputBufData,
 * then a row-by-row copy into outImage at its stride. The public absolute setters clamp zoom to
 * 40–180 and store pan, tilt and zoom in mPan, mTilt and mZoom. Dispose releases the unmanaged
 * buffers, the bitmap and the camera interface.
 */
using System;
using DotNetIMV1Wrapper;
using System.Runtime.InteropServices;

namespace ImagePanomorph
{
    public partial class ImagePanomorph : IDisposable
    {
        #region Constants
        /// <summary>
        /// Starting value of mZoom; it lies inside the 40–180 range that the absolute setters clamp
        /// to.
        /// </summary>
        public const float DefaultZoom = 158.8f;
        #endregion

        #region Interopdata
        /// <summary>
        /// Pack = 1 removes padding, so fields lie in declared order with data at byte offset 24;
        /// reordering or retyping a field moves every later offset.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode, Pack = 1)]
        private struct IMV_Buffer
        {
            public uint width;
            public uint height;
            public uint frameX;
            public uint frameY;
            public uint frameWidth;
            public uint frameHeight;
            public unsafe void* data;

        }
        /// <summary>
        /// Members are numbered implicitly from 0 in declared order, with E_ERR_OK at 0, so
        /// inserting or reordering a member shifts every later value.
        /// </summary>
        private enum eErrorCode
        {
            E_ERR_OK,
            E_ERR_OUTOFMEMORY,
            E_ERR_NOBUFFER,

            E_ERR_VTYPEINVALID,             //!< Invalid view type
            E_ERR_CPOSINVALID,              //!< Invalid center position
            E_ERR_COLORINVALID,             //!< Invalid color format

            E_ERR_IBUFINVALID,              //!< Rwo input buffer
            E_ERR_OBUFINVALID,              //!< Rwo output buffer

            E_ERR_INDEXINVALID,             //!< Off-range sequence indexing
            E_ERR_NOTINITALIZED,
            E_ERR_NOTPANOMORPH
        };
        /// <summary>
        /// Implicit numbering runs from E_RGB_16 = 0 to E_YUV_YUY2_STD = 19, so the order of
        /// members is part of their meaning.
        /// </summary>
        private enum eColorFormat
        {
            E_RGB_16,                       //!< Two bytes R, G, B format defined by direct draw surface format
            E_RGB_24,                       //!< Three bytes R, G, B format structure triples
            E_RGB_32,                       //!< Four bytes R, G, B, A, alpha is always zero, direct draw surface format

            E_RGB_16_STD,                   //!< Two bytes R, G, B for (R0R1R2R3_R4R5G0G1_G2G3G4B0_B1B2B3B4) format
            E_RGB_24_STD,                   //!< Three bytes R, G, B (R0R1...R7_G0G1...G7_B0B1...B7) format
            E_RGB_32_STD,                   //!< Four bytes R, G, B (R0R1...R7_G0G1...G7_B0B1...B7_XX) format

            E_YUV_YV12,                     //!< Planar 4:2:0 YUV (Y) (V) (U) format
            E_YUV_IYUV,                     //!< Planar 4:2:0 YUV (Y) (U) (V) format
            E_YUV_I420,                     //!< Planar 4:2:0 YUV (Y) (V) (U) Spec. format
            E_YUV_YV12_STD,                 //!< Planar 4:2:0 YUV (Y0Y1...YW)(V0V1...VW/2)(U0U1...UW/2) format
            E_YUV_IYUV_STD,                 //!< Planar 4:2:0 YUV (Y0Y1...YW)(U0U1...UW/2)(V0V1...VW/2) format
            E_YUV_I420_STD,                 //!< Planar 4:2:0 YUV (Y0Y1...YW)(V0V1...VW/2)(U0U1...UW/2) format

            E_YUV_UYVY,                     //!< Packed 4:2:2 YUV U(i)Y(i)V(i)Y(i+1) format
            E_YUV_YUYV,                     //!< Packed 4:2:2 YUV Y(i)U(i)Y(i+1)V(i) format
            E_YUV_YVYU,                     //!< Packed 4:2:2 YUV Y(i)V(i)Y(i+1)U(i) format
            E_YUV_YUY2,                     //!< Packed 4:2:2 YUV Spec. format

            E_YUV_UYVY_STD,                 //!< Packed 4:2:2 YUV (U0Y0V0Y1)(U2Y2V2Y3)...(UW-2YW-2VW-2YW-1) format
            E_YUV_YUYV_STD,                 //!< Packed 4:2:2 YUV (Y0U0Y1V0)(Y2U2Y3V2)...(YW-2UW-2YW-1VW-1)format
            E_YUV_YVYU_STD,                 //!< Packed 4:2:2 YUV (Y0V0Y1U0)(Y2V2Y3U2)...(YW-2VW-2YW-1UW-1)format
            E_YUV_YUY2_STD                  //!< Packed 4:2:2 YUV (Y0U0Y1V0)(Y2U2Y3V2)...(YW-2UW-2YW-1VW-1)format
        };

        /// <summary>
        /// Cast to uint and passed to SetPosition: absolute is 0, relative is 1.
        /// </summary>
        private enum eCoordinates
        {
            E_COOR_ABSOLUTE,                //!< Absolute coordinate system
            E_COOR_RELATIVE                 //!< Relative coordinate system
        }
        #endregion

        private IMV_Buffer inputBuf    = new IMV_Buffer();
        private IMV_Buffer outputBuf = new IMV_Buffer();

        public float Zoom
        {
            get
            {
                return mZoom;
            }
        }
        public float Pan
        {
            get
            {
                return mPan;
            }
        }
        public float Tilt
        {
            get
            {
                return mTilt;
            }
        }
        private System.Drawing.Bitmap outImage;
        private CameraInterface cameraInterface;
        /// <summary>
        /// Both pointers must be zero or hold memory from Marshal.AllocHGlobal, because Dispose
        /// frees them with FreeHGlobal.
        /// </summary>
        private IntPtr outPtr;
        private IntPtr inPtr;
        /// <summary>
        /// Managed staging copy of the native output; DrawOutput copies its whole Length from
        /// outPtr and then reads Width * 3 bytes per row of outImage, so it must hold at least
        /// Width * Height * 3 bytes.
        /// </summary>
        private byte[] outputBufData;
        /// <summary>
        /// UpdateImage(Bitmap) compares each incoming frame against mWidth and mHeight.
        /// </summary>
        private int mWidth = 640;
        private int mHeight = 480;
        private float mPan;
        private float mTilt;
        private float mZoom = DefaultZoom;

        public ImagePanomorph(byte[] FirstImage, int Width, int Height, float panValue, float tiltValue, float zoomValue)
        {
            Initialize(FirstImage, Width, Height, panValue, tiltValue, zoomValue);
        }

        /// <summary>
        /// The bitmap is converted to packed 24-bit bytes first, so a 640×480 bitmap reaches
        /// Initialize as 921,600 bytes with w = 640 and h = 480.
        /// </summary>
        public ImagePanomorph(System.Drawing.Bitmap FirstImage, float panValue, float tiltValue, float zoomValue)
        {
            int w, h;
            byte[] inputData = LoadPicture(FirstImage, out w, out h);
            Initialize(inputData, w, h, panValue, tiltValue, zoomValue);
        }

        public System.Drawing.Bitmap LastImage
        {
            get { return outImage; }
        }
        /// <summary>
        /// Pan, tilt and zoom are passed as offsets from the current view with no clamping; p, t
        /// and z are stack locals, so taking their addresses needs no fixed block, and whatever
        /// values they hold after SetPosition become the stored view.
        /// </summary>
        unsafe private void DrawOutputRelative(float panValue, float tiltValue, float zoomValue)
        {
            float p = panValue, t = tiltValue, z = zoomValue;
            cameraInterface.SetPosition(&p, &t, &z, 
                    (uint)eCoordinates.E_COOR_RELATIVE, 
                    1u);
            mPan = p;
            mTilt = t;
            mZoom = z;
            cameraInterface.Update();
            // The whole native output is copied to managed memory before the bitmap is locked, so
            // the row loop below reads only from outputBufData.
            System.Runtime.InteropServices.Marshal.Copy(outPtr, outputBufData, 0, outputBufData.Length);

            System.Drawing.Imaging.BitmapData outData = outImage.LockBits(
                    new System.Drawing.Rectangle(0, 0, outImage.Width, outImage.Height), 
                    System.Drawing.Imaging.ImageLockMode.ReadWrite, 
                    System.Drawing.Imaging.PixelFormat.Format24bppRgb);
            // The bitmap is written row by row, Width * 3 bytes each, at the bitmap's stride.
            for (int y = 0; y < outData.Height; y++)
            System.Runtime.InteropServices.Marshal.Copy(
                outputBufData, y * outData.Width * 3, outData.Scan0 + y * outData.Stride, 
                outData.Width * 3);
            outImage.UnlockBits(outData);
        }
        /// <summary>
        /// Redraws from the stored mPan, mTilt and mZoom sent as absolute coordinates, then stores
        /// the values left in p, t and z after SetPosition.
        /// </summary>
        unsafe private void DrawOutput()
        {
            float p = mPan, t = mTilt, z = mZoom;
            cameraInterface.SetPosition(&p, &t, &z, 
                    (uint)eCoordinates.E_COOR_ABSOLUTE, 
                    1u);
            mPan = p;
            mTilt = t;
            mZoom = z;
            cameraInterface.Update();
            System.Runtime.InteropServices.Marshal.Copy(outPtr, outputBufData, 0, outputBufData.Length);
            System.Drawing.Graphics gr =
                    System.Drawing.Graphics.FromImage(outImage);
            gr.Clear(System.Drawing.Color.Black);
            gr.Dispose();
            gr = null;
            System.Drawing.Imaging.BitmapData outData = outImage.LockBits(
                    new System.Drawing.Rectangle(0, 0, outImage.Width, outImage.Height), 
                    System.Drawing.Imaging.ImageLockMode.ReadWrite, 
                    System.Drawing.Imaging.PixelFormat.Format24bppRgb);
            // Rows are packed in the source but padded to Stride in the bitmap; for width 5 each
            // row is 15 bytes and the stride 16, so row 2 is read from offset 30 and written to
            // Scan0 + 32.
            for (int y = 0; y < outData.Height; y++)
            System.Runtime.InteropServices.Marshal.Copy(
                outputBufData, y * outData.Width * 3, outData.Scan0 + y * outData.Stride, 
                outData.Width * 3);
            outImage.UnlockBits(outData);
        }

        /// <summary>
        /// Unlike the absolute setters, this path does not clamp zoom.
        /// </summary>
        public void UpdatePanTiltZoomRelative(float panValue, float tiltValue, float zoomValue)
        {
            DrawOutputRelative(panValue, tiltValue, zoomValue);
        }

        public void UpdatePanTiltZoom(float panValue, float tiltValue, float zoomValue)
        {
            // Out-of-range zoom is pinned to the nearest bound: 200 becomes 180 and 10 becomes 40.
            if (zoomValue < 40)
            {
                zoomValue = 40;
            }
            if (zoomValue > 180)
            {
                zoomValue = 180; 
            }
            mPan = panValue;
            mTilt = tiltValue;
            mZoom = zoomValue;
            DrawOutput();
        }

        public void UpdateImage(System.Drawing.Bitmap inputImage)
        {
            int w, h;
            byte[] inputData = LoadPicture(inputImage, out w, out h);
            // A frame whose size differs from mWidth × mHeight is dropped without error and the
            // view stays unchanged.
            if (w != mWidth || h != mHeight)
            {
                return;
            }
            UpdateImage(inputData);
        }

        /// <summary>
        /// Clamps zoom the same way as UpdatePanTiltZoom, stores the view, and then leaves the work
        /// to UpdateImage(byte[]) with the new values already in place.
        /// </summary>
        public void UpdateImage(byte[] inputImage, float panValue, float tiltValue, float zoomValue)
        {
            if (zoomValue < 40)
            {
                zoomValue = 40;
            }
            if (zoomValue > 180)
            {
                zoomValue = 180;
            }
            mPan = panValue;
            mTilt = tiltValue;
            mZoom = zoomValue;
            UpdateImage(inputImage);
        }
        /// <summary>
        /// Load a picture with the correct pan, tilt and zoom values
        /// </summary>
        /// <param name="inputImage">The picture to load</param>
        /// <param name="panValue">Pan</param>
        /// <param name="tiltValue">Tilt</param>
        /// <param name="zoomValue">Zoom</param>
        public void UpdateImage(System.Drawing.Bitmap inputImage, float panValue, float tiltValue, float zoomValue)
        {
            if (zoomValue < 40)
            {
                zoomValue = 40;
            }
            if (zoomValue > 180)
            {
                zoomValue = 180;
            }
            mPan = panValue;
            mTilt = tiltValue;
            mZoom = zoomValue;
            // The bitmap overload flattens the image and drops it if its size does not match, but
            // the pan, tilt and zoom set above are kept either way.
            UpdateImage(inputImage);
        }

        public int Width
        {
            get { return mWidth; }
        }
        public int Height
        {
            get { return mHeight; }
        }

        /// <summary>
        /// Locking in Format24bppRgb makes GDI+ hand back 24-bit pixels even when the bitmap is
        /// stored in another format, and each row's padding beyond Width * 3 bytes is left out.
        /// </summary>
        unsafe private byte[] LoadPicture(System.Drawing.Bitmap bmp, out int w, out int h)
        {
            System.Drawing.Imaging.BitmapData inData = bmp.LockBits(
                    new System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), 
                    System.Drawing.Imaging.ImageLockMode.ReadOnly, 
                    System.Drawing.Imaging.PixelFormat.Format24bppRgb);
            // One packed buffer with no row padding: a 640×480 bitmap gives 921,600 bytes.
            byte[] inputData = new byte[bmp.Width * bmp.Height * 3];
            for (int y = 0; y < bmp.Height; y++)
            System.Runtime.InteropServices.Marshal.Copy(
                    inData.Scan0 + y * inData.Stride, 
                    inputData, 
                    y * bmp.Width * 3, 
                    bmp.Width * 3);
            bmp.UnlockBits(inData);
            w = bmp.Width;
            h = bmp.Height;
            return inputData;
        }

        /// <summary>
        /// Each resource is released only if present and then zeroed or nulled, so a second call to
        /// Dispose skips all of them.
        /// </summary>
        public void Dispose()
        {
            if (outPtr != IntPtr.Zero)
            {
                Marshal.FreeHGlobal(outPtr);
            }
            outPtr = IntPtr.Zero;
            if (inPtr != IntPtr.Zero)
            {
                Marshal.FreeHGlobal(inPtr);
            }
            inPtr = IntPtr.Zero;
            if (outImage != null)
            {
                outImage.Dispose();
            }
            outImage = null;
            if (cameraInterface != null)
            {
                cameraInterface.Dispose();
            }
            cameraInterface = null;
        }
    }
} 
