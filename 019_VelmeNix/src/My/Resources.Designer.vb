Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The part's strongly typed resources (My/Resources.resx): the map icon and the toolbar images.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("VelmeNix.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property earth() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("earth"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Load() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Load"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Link() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Link"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Hide() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Hide"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
