' Defines the callback through which an implementer is handed an overlay Bitmap.
Namespace PT.Media
    Interface IOverlayCallback
        Sub OverlayImageCB(ByVal image As Bitmap)
    End Interface
End Namespace
