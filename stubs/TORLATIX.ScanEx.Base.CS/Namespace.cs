// The scan-side library's own namespace, which PostProcess imports; its classes above lie in the
// global namespace, so this holds only the namespace.
namespace TORLATIX.ScanEx.Base.CS
{
    internal static class NamespaceHolder { }
}
