// Stand-in for COM reference counting through System.Runtime.InteropServices.Marshal. There is no
// COM here: the filters of this DirectShowLib stand-in are managed objects, which Mono's
// Marshal.ReleaseComObject refuses. This global type takes the unqualified "Marshal." calls of the
// callers; a managed object has no COM references to release, so 0 is returned for it, and every
// other member is handed on to the framework's Marshal.
using System;
using M = System.Runtime.InteropServices.Marshal;

public static class Marshal
{
    public static int ReleaseComObject(object o) { return M.IsComObject(o) ? M.ReleaseComObject(o) : 0; }
    public static int FinalReleaseComObject(object o) { return M.IsComObject(o) ? M.FinalReleaseComObject(o) : 0; }
    public static bool IsComObject(object o) { return M.IsComObject(o); }
    public static IntPtr AllocCoTaskMem(int cb) { return M.AllocCoTaskMem(cb); }
    public static void FreeCoTaskMem(IntPtr p) { M.FreeCoTaskMem(p); }
    public static int SizeOf(Type t) { return M.SizeOf(t); }
    public static int SizeOf(object o) { return M.SizeOf(o); }
    public static void PtrToStructure(IntPtr p, object o) { M.PtrToStructure(p, o); }
    public static object PtrToStructure(IntPtr p, Type t) { return M.PtrToStructure(p, t); }
    public static void StructureToPtr(object o, IntPtr p, bool fDeleteOld) { M.StructureToPtr(o, p, fDeleteOld); }
    public static void Copy(IntPtr source, byte[] destination, int startIndex, int length) { M.Copy(source, destination, startIndex, length); }
    public static void Copy(byte[] source, int startIndex, IntPtr destination, int length) { M.Copy(source, startIndex, destination, length); }
    public static void Copy(IntPtr source, int[] destination, int startIndex, int length) { M.Copy(source, destination, startIndex, length); }
    public static void Copy(int[] source, int startIndex, IntPtr destination, int length) { M.Copy(source, startIndex, destination, length); }
    public static void WriteInt32(IntPtr p, int v) { M.WriteInt32(p, v); }
    public static int ReadInt32(IntPtr p) { return M.ReadInt32(p); }
    public static int GetHRForException(Exception e) { return M.GetHRForException(e); }
}
