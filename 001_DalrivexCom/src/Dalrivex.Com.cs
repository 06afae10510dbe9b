/*
 * Writes byte buffers to disk and keeps a shared manager of loaded native libraries, to which
 * Activator forwards requests to release unused ones. Each library record pairs a file name with a
 * native module handle. Module1 declares kernel32 entry points for loading and freeing libraries
 * and C runtime entry points for allocating and freeing memory.
 */
using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Resources;
using Microsoft.Win32;
using System.Security;
using System.Security.Permissions;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Dalrivex.Com
{
    public partial class Activator
    {
        /// <summary>
        /// Shared by every Activator call; while it stays null, FreeUnusedLibraries does nothing.
        /// </summary>
        static DllManager m_pManager = null;

        private Activator()
        {

        }

        //Utils
        public static void SaveBufferToFile(string fileName, object buffer)
        {
            // FileMode.Create truncates an existing file, so the buffer replaces its whole
            // content.
            BinaryWriter bfr = new BinaryWriter(new FileStream(fileName, FileMode.Create, FileAccess.Write));
            bfr.BaseStream.Seek(0, SeekOrigin.Begin);
            // The buffer must be a byte array; any other type throws InvalidCastException here,
            // after the file has already been created or truncated.
            bfr.Write((byte[])buffer);
            bfr.Close();
        }

        public static void FreeUnusedLibraries()
        {
            if (m_pManager != null)
                m_pManager.FreeUnusedLibraries();
        }
    }

    internal partial class DllLibrary
    {
        private String m_pFileName;
        /// <summary>
        /// Holds a native module handle of the type LoadLibraryW returns.
        /// </summary>
        private unsafe HINSTANCE__* m_hModule;

        public unsafe DllLibrary()
        {
            m_pFileName = "";
            m_pGetProc = 0;
        }

        public String FileName
        {
            get { return m_pFileName; }
            set { m_pFileName = value; }
        }

        public unsafe HINSTANCE__* Module
        {
            get { return m_hModule; }
            set { m_hModule = value; }
        }
    };

    internal partial class DllManager
    {
        /// <summary>
        /// Untyped list, so items come back as object and must be cast on read.
        /// </summary>
        private ArrayList m_pLibraries;

        public DllManager()
        {
            m_pLibraries = new ArrayList();
        }
    };
}

internal class Module1
{
    [SuppressUnmanagedCodeSecurity, DllImport("kernel32.dll")]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    public static extern unsafe HINSTANCE__* LoadLibraryW(ushort* p0);

    [SuppressUnmanagedCodeSecurity, DllImport("kernel32.dll")]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    public static extern unsafe int FreeLibrary(HINSTANCE__* p0);

    [SuppressUnmanagedCodeSecurity, DllImport("msvcrt.dll", EntryPoint = "malloc")]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    public static extern unsafe void* @new(uint p0);

    [SuppressUnmanagedCodeSecurity, DllImport("msvcrt.dll", EntryPoint = "free")]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    public static extern unsafe void delete(void* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    public static extern unsafe int q(void* p0, uint p1, void* p2);
}
