using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;

/// <summary>
/// Native module handle, as the loader's C++ half declares it.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct HINSTANCE__
{
    private int unused;
}

namespace Dalrivex.Com
{
    public partial class Activator
    {
        /// <summary>
        /// Loads the server held in fileName without registering it and creates its class clsid.
        /// Here there is no COM: the server is a managed assembly and the class is the one whose
        /// Guid attribute is clsid. The return value is a GCHandle (as IntPtr) to the new object;
        /// the caller frees it. key is handed on unread.
        /// </summary>
        public static IntPtr DllCreate(string fileName, string clsid, IntPtr aggregator, string key)
        {
            if (m_pManager == null)
                m_pManager = new DllManager();
            return m_pManager.GetLibrary(fileName).CreateInstance(new Guid(clsid));
        }
    }

    internal partial class DllLibrary
    {
        // Entry point of a native server's class factory; stays 0 for a managed server.
        private int m_pGetProc;
        private Assembly m_pAssembly;
        private ArrayList m_pObjects = new ArrayList();

        public void Load()
        {
            m_pAssembly = Assembly.LoadFrom(m_pFileName);
        }

        public IntPtr CreateInstance(Guid clsid)
        {
            foreach (Type t in m_pAssembly.GetExportedTypes())
            {
                if (t.IsClass && !t.IsAbstract && t.IsDefined(typeof(GuidAttribute), false) && t.GUID == clsid)
                {
                    object o = System.Activator.CreateInstance(t);
                    m_pObjects.Add(new WeakReference(o));
                    return GCHandle.ToIntPtr(GCHandle.Alloc(o));
                }
            }
            // CLASS_E_CLASSNOTAVAILABLE
            throw new COMException("Class " + clsid.ToString("B") + " not found in " + m_pFileName, unchecked((int)0x80040111));
        }

        /// <summary>
        /// True once every object created from this library has been released.
        /// </summary>
        public bool CanUnloadNow()
        {
            foreach (WeakReference w in m_pObjects)
                if (w.IsAlive)
                    return false;
            return true;
        }
    }

    internal partial class DllManager
    {
        public DllLibrary GetLibrary(string fileName)
        {
            string full = Path.GetFullPath(fileName);
            foreach (DllLibrary lib in m_pLibraries)
                if (string.Equals(lib.FileName, full, StringComparison.OrdinalIgnoreCase))
                    return lib;
            DllLibrary newLib = new DllLibrary();
            newLib.FileName = full;
            newLib.Load();
            m_pLibraries.Add(newLib);
            return newLib;
        }

        /// <summary>
        /// Drops every library none of whose objects is still in use.
        /// </summary>
        public void FreeUnusedLibraries()
        {
            for (int i = m_pLibraries.Count - 1; i >= 0; i--)
                if (((DllLibrary)m_pLibraries[i]).CanUnloadNow())
                    m_pLibraries.RemoveAt(i);
        }
    }
}
