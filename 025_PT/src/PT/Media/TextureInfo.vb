' Keeps an image, its Direct3D texture, its width and height, and a vertex buffer, and releases
' the image, texture and buffer together. Dispose frees them only on its first call, and
' FreeResources also clears the loaded flag.
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing

Namespace PT.Media
    Class TextureInfo
        Implements IDisposable

        Public Property IsTextureLoaded As Boolean = False
        Public Property Image As Image = Nothing
        Public Property Texture As Texture = Nothing
        ''' <summary>
        ''' Assigning Nothing to an Integer gives 0, so Height and Width start at zero.
        ''' </summary>
        Public Property Height As Integer = Nothing
        Public Property Width As Integer = Nothing
        Public Property VertexDataBuffer As VertexBuffer = Nothing

        ''' <summary>
        ''' Each reference is set to Nothing after it is disposed, so a later call skips it.
        ''' </summary>
        Private Sub FreeResources(ByVal [Managed] As Boolean)
            If [Managed] Then
                IsTextureLoaded = False
                If (Image IsNot Nothing) Then Image.Dispose()
                Image = Nothing
                If (Texture IsNot Nothing) Then Texture.Dispose()
                Texture = Nothing
                If (VertexDataBuffer IsNot Nothing) Then VertexDataBuffer.Dispose()
                VertexDataBuffer = Nothing
            End If
        End Sub

        Private disposedValue As Boolean

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    FreeResources(True)
                End If
                FreeResources(False)
            End If
            ' Because this flag is set, any later Dispose call frees nothing.
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class
End Namespace
