// Stand-in for TORLATIX.Core.cEnumWindows: the Win32 list of top-level windows (EnumWindows). There is
// no desktop-wide window list here, so it lists the top-level forms of this process.
using System.Collections.Generic;
using System.Windows.Forms;

namespace TORLATIX.Core
{
    public class cEnumWindowsItem
    {
        public System.IntPtr Handle;
        public string Text;
        public bool Visible;
    }

    public class cEnumWindows
    {
        private readonly List<cEnumWindowsItem> m_items = new List<cEnumWindowsItem>();

        public List<cEnumWindowsItem> Items { get { return m_items; } }

        public void GetWindows()
        {
            m_items.Clear();
            foreach (Form f in Application.OpenForms)
            {
                cEnumWindowsItem item = new cEnumWindowsItem();
                item.Handle = f.IsHandleCreated ? f.Handle : System.IntPtr.Zero;
                item.Text = f.Text;
                item.Visible = f.Visible;
                m_items.Add(item);
            }
        }
    }
}
