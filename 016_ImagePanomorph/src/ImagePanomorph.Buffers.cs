using System;
using DotNetIMV1Wrapper;
using System.Runtime.InteropServices;

namespace ImagePanomorph
{
    public partial class ImagePanomorph
    {
        /// <summary>
        /// Sizes the input and output buffers (24-bit RGB, Width * Height * 3 bytes, rows packed),
        /// hands them to the camera interface and dewarps the first frame at the given view.
        /// </summary>
        unsafe private void Initialize(byte[] FirstImage, int Width, int Height, float panValue, float tiltValue, float zoomValue)
        {
            mWidth = Width;
            mHeight = Height;
            int size = Width * Height * 3;
            inPtr = Marshal.AllocHGlobal(size);
            outPtr = Marshal.AllocHGlobal(size);
            outputBufData = new byte[size];
            outImage = new System.Drawing.Bitmap(Width, Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);

            inputBuf.width = inputBuf.frameWidth = (uint)Width;
            inputBuf.height = inputBuf.frameHeight = (uint)Height;
            inputBuf.data = (void*)inPtr;
            outputBuf.width = outputBuf.frameWidth = (uint)Width;
            outputBuf.height = outputBuf.frameHeight = (uint)Height;
            outputBuf.data = (void*)outPtr;

            cameraInterface = new CameraInterface();
            uint result;
            fixed (IMV_Buffer* pIn = &inputBuf, pOut = &outputBuf)
            {
                result = cameraInterface.SetVideoParams(pIn, pOut, (uint)eColorFormat.E_RGB_24);
            }
            if (result != (uint)eErrorCode.E_ERR_OK)
            {
                throw new InvalidOperationException(((eErrorCode)result).ToString());
            }
            UpdateImage(FirstImage, panValue, tiltValue, zoomValue);
        }

        /// <summary>
        /// Takes a new frame of the current size (Width * Height * 3 bytes, rows packed) and
        /// dewarps it at the stored pan, tilt and zoom into LastImage.
        /// </summary>
        public void UpdateImage(byte[] inputImage)
        {
            Marshal.Copy(inputImage, 0, inPtr, mWidth * mHeight * 3);
            DrawOutput();
        }
    }
}
