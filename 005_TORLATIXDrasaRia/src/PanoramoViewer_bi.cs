/*
 * Exposes the viewer's interface through a class that does not use COM activation. Its constructor
 * reflects on ExtensibleClassFactory's non-public GetObjectCreationCallback to get the callback
 * that the runtime type registered. It calls that callback to get the server object and keeps it.
 * Each interface method then sends its name and arguments through Call, which invokes the public
 * instance method of the same name on that object. By-reference methods pack their arguments into
 * an array, pass that array as the call's arguments, and copy the results back out.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;

namespace TORLATIX.DrasaRia
{
    /// <summary>
    /// The viewer's class interface, the type its users hold.
    /// </summary>
    [Guid("AA803EB2-720B-49B6-8085-736D99A22755")]
    public interface PanoramoViewer_bi : IPanoramoViewer_bi
    {
    }

    /// <summary>
    /// The class behind CLSID 1417842A-42C8-497B-8987-DC78BDC71478. As COM does for a class derived
    /// from an imported class, the object is made by the creation callback that the derived class
    /// (PanoramoViewer_biInside) registered; each call then goes to that object by name, as
    /// IDispatch does by DispId.
    /// </summary>
    [Guid("1417842A-42C8-497B-8987-DC78BDC71478"), ClassInterface(ClassInterfaceType.None)]
    public class PanoramoViewer_biClass : PanoramoViewer_bi
    {
        private readonly object m_oServer;

        public PanoramoViewer_biClass()
        {
            // GetType() returns the type actually being built, such as PanoramoViewer_biInside, so
            // its registered callback is found. If the method or a callback is missing, a
            // COMException with class-not-registered is thrown.
            MethodInfo get = typeof(ExtensibleClassFactory).GetMethod("GetObjectCreationCallback", BindingFlags.Static | BindingFlags.NonPublic);
            ObjectCreationDelegate create = get == null ? null : get.Invoke(null, new object[] { GetType() }) as ObjectCreationDelegate;
            if (create == null)
                throw new COMException("Class not registered", unchecked((int)0x80040154));
            // The callback is called with no outer object. Its result is taken as a GCHandle, and
            // the handle is freed once the target is held in m_oServer, which keeps the object
            // alive.
            GCHandle h = GCHandle.FromIntPtr(create(IntPtr.Zero));
            m_oServer = h.Target;
            h.Free();
        }

        private object Call(string name, params object[] args)
        {
            try
            {
                // InvokeMember chooses the overload by name and by the runtime types of the
                // arguments.
                return m_oServer.GetType().InvokeMember(name, BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, m_oServer, args);
            }
            catch (TargetInvocationException ex)
            {
                // Rethrows the server's own exception, so callers see that exception rather than
                // the reflection wrapper.
                throw ex.InnerException;
            }
        }

        /// <summary>
        /// Each result is unboxed to the declared return type, so a server method that returns any
        /// other type throws InvalidCastException.
        /// </summary>
        public bool CreateUse(int aUserHandle, string strParamList) { return (bool)Call("CreateUse", aUserHandle, strParamList); }
        public int Show(int aUserHandle, bool bShow, string strParamList) { return (int)Call("Show", aUserHandle, bShow, strParamList); }
        public void FreeUse(int aUserHandle) { Call("FreeUse", aUserHandle); }
        public bool DigPicture(string EDETextList, string PicFile, string IniFile) { return (bool)Call("DigPicture", EDETextList, PicFile, IniFile); }
        public string GetPosition() { return (string)Call("GetPosition"); }
        public void SetParent(int aUser, int aParent) { Call("SetParent", aUser, aParent); }
        public void ParentResized() { Call("ParentResized"); }
        public void SendMenuCommand(int anId) { Call("SendMenuCommand", anId); }
        public int GetServerMinMenuID() { return (int)Call("GetServerMinMenuID"); }
        public void RestoreDefaultMenu() { Call("RestoreDefaultMenu"); }
        public void AddPanoramoViewerMenu(int hClientMenu, int nPosition, byte bDisplayMask) { Call("AddPanoramoViewerMenu", hClientMenu, nPosition, bDisplayMask); }
        public void Measure() { Call("Measure"); }
        public void SetLang(string strLang) { Call("SetLang", strLang); }
        public bool StartWithUnfoldedView(bool bOpen) { return (bool)Call("StartWithUnfoldedView", bOpen); }
        public bool SetWindowPos(int nWindow, int nTop, int nLeft, int nWidth, int nHeight) { return (bool)Call("SetWindowPos", nWindow, nTop, nLeft, nWidth, nHeight); }
        public void SetUnfoldedViewParent(int hParent) { Call("SetUnfoldedViewParent", hParent); }
        public void OpenUnfoldedView() { Call("OpenUnfoldedView"); }
        public bool SetGammaCorr(double dCorrection) { return (bool)Call("SetGammaCorr", dCorrection); }
        public void Settings() { Call("Settings"); }
        public double GetBrightness() { return (double)Call("GetBrightness"); }
        public void OpenSequence(string sSequence) { Call("OpenSequence", sSequence); }
        public bool HasPointCloud() { return (bool)Call("HasPointCloud"); }
        public void ResetUnfoldedViewWin32Parent() { Call("ResetUnfoldedViewWin32Parent"); }
        public bool DigUnfoldedViewPicture(string EDETextList, string PicFile, string IniFile) { return (bool)Call("DigUnfoldedViewPicture", EDETextList, PicFile, IniFile); }
        public int Measure3D(int nCommand) { return (int)Call("Measure3D", nCommand); }
        public bool Activate3DMeasurement(string sKey) { return (bool)Call("Activate3DMeasurement", sKey); }

        // By-reference arguments come back in the argument array.
        public void MeasureEx(int nType, int nUnit, ref double dValue, ref int nExitCode, int nSIMeasType)
        {
            // The array itself is passed as Call's params array, so InvokeMember writes the
            // by-reference results into this same array, where they are read back.
            object[] a = { nType, nUnit, dValue, nExitCode, nSIMeasType };
            Call("MeasureEx", a);
            dValue = (double)a[2];
            nExitCode = (int)a[3];
        }

        public void OpenPointCloud(string sPath, ref ushort nPID)
        {
            object[] a = { sPath, nPID };
            Call("OpenPointCloud", a);
            // Unboxing needs a boxed ushort exactly: an int put here by the server would throw
            // InvalidCastException.
            nPID = (ushort)a[1];
        }

        public void GetMeasureExLastValue(ref double dValue)
        {
            object[] a = { dValue };
            Call("GetMeasureExLastValue", a);
            dValue = (double)a[0];
        }

        public void GetUnfoldedViewZoom(ref ushort hWnd)
        {
            object[] a = { hWnd };
            Call("GetUnfoldedViewZoom", a);
            hWnd = (ushort)a[0];
        }

        public void GetFilmParams(ref string sFilmParams)
        {
            object[] a = { sFilmParams };
            Call("GetFilmParams", a);
            sFilmParams = (string)a[0];
        }

        public void GetMeasure3DLastValue(ref int nValue, ref double dValue)
        {
            object[] a = { nValue, dValue };
            Call("GetMeasure3DLastValue", a);
            nValue = (int)a[0];
            dValue = (double)a[1];
        }

        public void GetMeasure3DResult(ref int nId, ref int nValue, ref double dValue, ref bool bResult)
        {
            object[] a = { nId, nValue, dValue, bResult };
            Call("GetMeasure3DResult", a);
            nId = (int)a[0];
            nValue = (int)a[1];
            dValue = (double)a[2];
            bResult = (bool)a[3];
        }
    }
}
