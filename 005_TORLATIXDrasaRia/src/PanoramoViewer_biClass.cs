/*
 * Declares a dispatch-only COM interface for a panorama viewer component and a managed subclass
 * whose unmanaged object is created through a custom callback. When a PanoramoViewer_biInside is
 * constructed, the runtime calls the callback registered in its static constructor. That callback
 * calls Loader.Load and then asks Activator.DllCreate for the COM object, aggregated under the
 * managed wrapper. Callers then reach the component through IPanoramoViewer_bi, whose members are
 * invoked by dispatch ID.
 */
using System;
using System.Runtime.InteropServices;
using Interop.Resources.Files;
using Dalrivex.Com;

namespace TORLATIX.DrasaRia
{

    /// <summary>
    /// InterfaceIsIDispatch routes every call through IDispatch::Invoke using the DispId values, so
    /// these numbers, not the order of the members, must match the component.
    /// </summary>
    [ComImport,
    TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable),
    Guid("AA803EB2-720B-49B6-8085-736D99A22755"),
    InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IPanoramoViewer_bi
    {
        /// <summary>
        /// VariantBool marshals the value as a COM VARIANT_BOOL, where true is -1 and false is 0,
        /// and the BStr parameters are passed as COM BSTR strings.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool CreateUse(Int32 aUserHandle, [MarshalAs(UnmanagedType.BStr)] string strParamList);
        [DispId(2)]
        Int32 Show(Int32 aUserHandle, [MarshalAs(UnmanagedType.VariantBool)] bool bShow, [MarshalAs(UnmanagedType.BStr)] string strParamList);
        [DispId(3)]
        void FreeUse(Int32 aUserHandle);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool DigPicture([MarshalAs(UnmanagedType.BStr)] string EDETextList, [MarshalAs(UnmanagedType.BStr)] string PicFile, [MarshalAs(UnmanagedType.BStr)] string IniFile);
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetPosition();
        [DispId(6)]
        void SetParent(Int32 aUser, Int32 aParent);
        [DispId(7)]
        void ParentResized();
        [DispId(8)]
        void SendMenuCommand(Int32 anId);
        [DispId(9)]
        Int32 GetServerMinMenuID();
        [DispId(10)]
        void RestoreDefaultMenu();
        [DispId(11)]
        void AddPanoramoViewerMenu(Int32 hClientMenu, Int32 nPosition, byte bDisplayMask);
        /// <summary>
        /// Measure carries DispId 14 though it is declared before 12 and 13; with dispatch binding,
        /// declaration order has no effect on which member is called.
        /// </summary>
        [DispId(14)]
        void Measure();
        [DispId(12)]
        void SetLang([MarshalAs(UnmanagedType.BStr)] string strLang);
        [DispId(13)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool StartWithUnfoldedView([MarshalAs(UnmanagedType.VariantBool)] bool bOpen);
        [DispId(15)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool SetWindowPos(Int32 nWindow, Int32 nTop, Int32 nLeft, Int32 nWidth, Int32 nHeight);
        [DispId(16)]
        void SetUnfoldedViewParent(Int32 hParent);
        [DispId(17)]
        void OpenUnfoldedView();
        [DispId(18)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool SetGammaCorr(double dCorrection);
        [DispId(19)]
        void Settings();
        [DispId(20)]
        double GetBrightness();
        /// <summary>
        /// Parameters marked In and Out are sent to the component and read back after the call, so
        /// any values the component writes into dValue and nExitCode are visible to the caller.
        /// </summary>
        [DispId(21)]
        void MeasureEx(Int32 nType, Int32 nUnit, [In, Out] ref double dValue, [In, Out] ref Int32 nExitCode, Int32 nSIMeasType);
        [DispId(22)]
        void OpenPointCloud([MarshalAs(UnmanagedType.BStr)] string sPath, [In, Out] ref UInt16 nPID);
        [DispId(23)]
        void OpenSequence([MarshalAs(UnmanagedType.BStr)] string sSequence);
        [DispId(24)]
        void GetMeasureExLastValue([In, Out] ref double dValue);
        [DispId(25)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool HasPointCloud();
        [DispId(26)]
        void GetUnfoldedViewZoom([In, Out] ref UInt16 hWnd);
        [DispId(27)]
        void GetFilmParams([In, Out, MarshalAs(UnmanagedType.BStr)] ref string sFilmParams);
        [DispId(28)]
        void ResetUnfoldedViewWin32Parent();
        [DispId(29)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool DigUnfoldedViewPicture([MarshalAs(UnmanagedType.BStr)] string EDETextList, [MarshalAs(UnmanagedType.BStr)] string PicFile, [MarshalAs(UnmanagedType.BStr)] string IniFile);
        [DispId(30)]
        int Measure3D(Int32 nCommand);
        [DispId(31)]
        void GetMeasure3DLastValue([In, Out] ref Int32 nValue, [In, Out] ref double dValue);
        [DispId(32)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool Activate3DMeasurement([MarshalAs(UnmanagedType.BStr)] string sKey);
        [DispId(33)]
        void GetMeasure3DResult([In, Out] ref Int32 nId, [In, Out] ref Int32 nValue, [In, Out] ref double dValue, [In, Out, MarshalAs(UnmanagedType.VariantBool)] ref bool bResult);
    }

    internal class PanoramoViewer_biInside_ActivationClass
    {
        /// <summary>
        /// Receives the outer object supplied by the runtime and returns the inner COM object
        /// pointer. Loader.Load is called before Loader.FileName1 is read and passed to DllCreate
        /// together with the class ID string, the aggregator and a further string.
        /// </summary>
        public IntPtr Activate(IntPtr Aggregator)
        {
            Loader.Load();
            return Dalrivex.Com.Activator.DllCreate(
            Loader.FileName1,
            "1417842A-42C8-497B-8987-DC78BDC71478",
            Aggregator,
            "0PKUPU3RNLWKC8IMBL2RBVID?XJG;N8=RP4M?B;:DK:8<E>U");
        }
    }

    public class PanoramoViewer_biInside: PanoramoViewer_biClass
    {
        static PanoramoViewer_biInside()
        {
            // ExtensibleClassFactory requires the callback to be registered from the static
            // constructor of the class that extends the COM class. Each later construction of
            // PanoramoViewer_biInside then gets its unmanaged object from Activate instead of the
            // default COM creation.
            ExtensibleClassFactory.RegisterObjectCreationCallback(new ObjectCreationDelegate(new PanoramoViewer_biInside_ActivationClass().Activate));
        }
    }
}
