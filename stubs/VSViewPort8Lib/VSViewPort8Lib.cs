// Stands in for the VSViewPort8 ActiveX control's type library (VSViewPort8Lib), a third-party
// scrolling viewport: the enumerations, the control's interface and its event interface, as the
// wrappers (004 AxVSViewPort, 010) call them.
using System.Runtime.InteropServices;

namespace VSViewPort8Lib
{
    public enum BorderStyleSettings
    {
        bsNone = 0,
        bsFixedSingle = 1
    }

    public enum AppearanceSettings
    {
        apFlat = 0,
        ap3D = 1
    }

    public enum MousePointerSettings
    {
        mpDefault = 0,
        mpArrow = 1,
        mpCross = 2,
        mpIBeam = 3,
        mpSizeNESW = 6,
        mpSizeNS = 7,
        mpSizeNWSE = 8,
        mpSizeWE = 9,
        mpUpArrow = 10,
        mpHourglass = 11,
        mpNoDrop = 12,
        mpSizeAll = 15,
        mpCustom = 99
    }

    /// <summary>The viewport's properties and methods. Extents and positions are in pixels.</summary>
    public interface IVSViewPort
    {
        int hWnd { get; }
        bool Enabled { get; set; }
        BorderStyleSettings BorderStyle { get; set; }
        AppearanceSettings Appearance { get; set; }
        uint BackColor { get; set; }
        MousePointerSettings MousePointer { get; set; }
        stdole.IPictureDisp MouseIcon { get; set; }
        stdole.IPictureDisp Picture { get; set; }
        bool AutoScroll { get; set; }
        double VirtualWidth { get; set; }
        double VirtualLeft { get; set; }
        double VirtualHeight { get; set; }
        double VirtualTop { get; set; }
        double LargeChangeHorz { get; set; }
        double LargeChangeVert { get; set; }
        double SmallChangeHorz { get; set; }
        double SmallChangeVert { get; set; }
        bool Track { get; set; }
        short Version { get; set; }
        bool MouseScroll { get; set; }
        bool ProportionalBars { get; set; }
        bool FocusTrack { get; set; }
        double FocusMarginLeft { get; set; }
        double FocusMarginTop { get; set; }
        string AccessibleName { get; set; }
        string AccessibleDescription { get; set; }
        string AccessibleValue { get; set; }
        object AccessibleRole { get; set; }
        void About();
        void Refresh();
        void SetVirtualExtent([Optional] object VirtualWidth, [Optional] object VirtualHeight);
    }

    /// <summary>The viewport's outgoing events. Mouse buttons and shift keys use the VB codes.</summary>
    public interface _IVSViewPortEvents
    {
        void Click();
        void DblClick();
        void MouseDown(short Button, short Shift, float X, float Y);
        void MouseMove(short Button, short Shift, float X, float Y);
        void MouseUp(short Button, short Shift, float X, float Y);
        void Scroll();
    }
}
