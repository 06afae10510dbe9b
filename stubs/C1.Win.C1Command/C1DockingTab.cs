// Stand-in for ComponentOne's C1.Win.C1Command docking tab (C1DockingTab, C1DockingTabPage and the
// style enums the designer files set), built on the WinForms TabControl and TabPage.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    public enum TabStyleEnum { Default = 0, Classic = 1, Rounded = 2, Sloping = 3, Word = 4, Office2003 = 5, WindowsXP = 6, Office2007 = 7, Office2010 = 8 }

    public enum VisualStyle { Custom = 0, System = 1, Office2007Blue = 2, Office2007Black = 3, Office2007Silver = 4, Office2010Blue = 5, Office2010Black = 6, Office2010Silver = 7 }

    /// <summary>A tab control: the pages are its child controls, as the designer adds them.</summary>
    public class C1DockingTab : TabControl, ISupportInitialize
    {
        public BorderStyle BorderStyle { get; set; }
        public int TabsSpacing { get; set; }
        public TabStyleEnum TabStyle { get; set; }
        public VisualStyle VisualStyle { get; set; }
        public VisualStyle VisualStyleBase { get; set; }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A tab page with a caption and an image shown on its tab.</summary>
    public class C1DockingTabPage : TabPage
    {
        private Image _image;

        public string CaptionText { get; set; }

        public Image Image
        {
            get { return _image; }
            set
            {
                _image = value;
                // The image is shown through the owning tab control's image list, under the page's name.
                if (value != null && Parent is TabControl tc) ShowImage(tc);
            }
        }

        protected override void OnParentChanged(System.EventArgs e)
        {
            base.OnParentChanged(e);
            if (_image != null && Parent is TabControl tc) ShowImage(tc);
        }

        private void ShowImage(TabControl tc)
        {
            if (tc.ImageList == null) tc.ImageList = new ImageList();
            string key = Name ?? "";
            if (tc.ImageList.Images.ContainsKey(key)) tc.ImageList.Images.RemoveByKey(key);
            tc.ImageList.Images.Add(key, _image);
            ImageKey = key;
        }
    }
}
