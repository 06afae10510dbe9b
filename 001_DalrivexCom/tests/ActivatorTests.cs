/*
 * Exercises the loader's registration-free creation path. The first test copies this test assembly
 * to a new temp file and asks DllCreate for ServerClass by its Guid, then unwraps the returned
 * GCHandle. The second test asks for a random CLSID and expects the HRESULT that CreateInstance
 * throws.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using Xunit;

namespace DalrivexCom.Tests
{
    [Guid("6F1B4C8E-2D3A-4B5C-9E7F-112233445566")]
    public class ServerClass
    {
    }

    // A class is created from a server file by its CLSID, without registration.
    public class ActivatorTests
    {
        [Fact]
        public void DllCreate_CreatesTheClassOfTheClsidFromTheSavedServerFile()
        {
            // A new random file name gives GetLibrary a full path it has not seen, so the copy is
            // loaded as a library of its own.
            string file = Path.Combine(Path.GetTempPath(), "DalrivexComTest_" + Guid.NewGuid().ToString("N") + ".dll");
            Dalrivex.Com.Activator.SaveBufferToFile(file, File.ReadAllBytes(typeof(ServerClass).Assembly.Location));
            IntPtr p = Dalrivex.Com.Activator.DllCreate(file, "6F1B4C8E-2D3A-4B5C-9E7F-112233445566", IntPtr.Zero, "");
            GCHandle h = GCHandle.FromIntPtr(p);
            Assert.Equal(typeof(ServerClass).FullName, h.Target.GetType().FullName);
            // The loader holds the object only through a WeakReference, so freeing this handle
            // lets CanUnloadNow eventually report the library as unused.
            h.Free();
            Dalrivex.Com.Activator.FreeUnusedLibraries();
            File.Delete(file);
        }

        [Fact]
        public void DllCreate_UnknownClsid_FailsAsClassNotAvailable()
        {
            // A freshly generated Guid matches no exported class, so the search loop in
            // CreateInstance ends in the COMException.
            var ex = Assert.Throws<COMException>(() => Dalrivex.Com.Activator.DllCreate(
                typeof(ServerClass).Assembly.Location, Guid.NewGuid().ToString(), IntPtr.Zero, ""));
            // unchecked is needed because 0x80040111 exceeds int.MaxValue; ErrorCode returns the
            // HRESULT that was given to the COMException constructor.
            Assert.Equal(unchecked((int)0x80040111), ex.ErrorCode);
        }
    }
}
