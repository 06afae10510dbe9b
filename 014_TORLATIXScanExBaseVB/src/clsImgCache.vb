' Supplies scan images by index from a slot array, loading each from a shared stream, an IPF
' source or its own file, and applying gamma and contrast once on load. GetImg is the entry point:
' it returns a cached image, drops images outside the current index window, and grows and empties
' the cache when no slot is free. GetSSImage does the loading. The cache owns the images it
' returns, since Clear and Dispose dispose them. clsFormState saves a form's window state so
' Maximize can switch it to borderless full screen and Restore can put it back.
Imports System.Drawing.Image
Imports System.Drawing.Bitmap
Imports TORLATIX.Tech.Multimedia.ScanExplorer.clsSS

Public Class clsImgCache
    Implements IDisposable

    ''' <summary>
    ''' A slot with iIndex = -1 is free; any other value is the scan index whose image oImg holds.
    ''' </summary>
    Private m_oCache() As oCachedImg
    Private m_eScanApp As enmScanApp
    Private m_oIPF As TORLATIX.Tech.Multimedia.ScanExplorer.clsIPF
    Private m_oarrSS() As TORLATIX.Tech.Multimedia.ScanExplorer.clsSS
    Private m_oGamma As clsGammaCorrector
    ''' <summary>
    ''' When set, this stream is the image source for every index, and GetSSImage moves its
    ''' Position.
    ''' </summary>
    Private m_oStreamSS As System.IO.FileStream

    <System.CLSCompliant(False)> _
    Public Sub New(ByVal iCacheSize As Integer, ByVal scanApp As enmScanApp, ByRef oIPF As TORLATIX.Tech.Multimedia.ScanExplorer.clsIPF, ByVal oarrSS() As TORLATIX.Tech.Multimedia.ScanExplorer.clsSS, ByRef oGamma As clsGammaCorrector, ByRef oStreamSS As System.IO.FileStream)
        ' ReDim takes an upper bound, so an iCacheSize of 5 gives six slots. Clear then marks them
        ' all free.
        ReDim m_oCache(iCacheSize)
        Me.Clear()
        Me.m_eScanApp = scanApp
        Me.m_oIPF = oIPF
        Me.m_oarrSS = oarrSS
        Me.m_oGamma = oGamma
        Me.m_oStreamSS = oStreamSS
    End Sub

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Me.Clear()
    End Sub

    Public Sub Clear()
        Dim i As Integer
        For i = 0 To m_oCache.Length - 1
            m_oCache(i).iIndex = -1
            If Not m_oCache(i).oImg Is Nothing Then m_oCache(i).oImg.Dispose()
            m_oCache(i).oImg = Nothing
        Next i
    End Sub

    ''' <summary>
    ''' minI and maxI bound the index window to keep, and curI is the image wanted. A hit returns
    ''' the image as corrected on its first load, whatever gammaExp and contrast are now.
    ''' </summary>
    Public Function GetImg(ByVal minI As Integer, ByVal maxI As Integer, ByVal curI As Integer, ByVal gammaExp As Single, ByVal contrast As Single) As System.Drawing.Image
        Dim i As Integer

        For i = 0 To m_oCache.Length - 1
            ' A hit returns at once, so slots after it are not checked for eviction on this call.
            If m_oCache(i).iIndex = curI Then
                Return m_oCache(i).oImg
            ElseIf m_oCache(i).iIndex <> -1 And (m_oCache(i).iIndex < minI Or m_oCache(i).iIndex > maxI) Then
                m_oCache(i).iIndex = -1
                If Not m_oCache(i).oImg Is Nothing Then
                    m_oCache(i).oImg.Dispose()
                End If
            End If
        Next i
GET_FREE_CACHE_POS:
        For i = 0 To m_oCache.Length - 1
            If m_oCache(i).iIndex = -1 Then
                m_oCache(i).iIndex = curI
                m_oCache(i).oImg = Me.GetSSImage(curI)

                ' A value of 1 means no change. Gamma 1.2 with contrast 1 calls only Correct, both
                ' values at 1 apply nothing, and both other than 1 use the combined call.
                If gammaExp <> 1 And contrast = 1 Then
                    m_oGamma.Correct(m_oCache(i).oImg, gammaExp)
                ElseIf gammaExp = 1 And contrast <> 1 Then
                    m_oGamma.CorrectContrast(m_oCache(i).oImg, contrast)
                ElseIf gammaExp <> 1 And contrast <> 1 Then
                    m_oGamma.CorrectGammaAndContrast(m_oCache(i).oImg, gammaExp, contrast)
                End If
                Return m_oCache(i).oImg
            End If
        Next i


        'Kein freier Cache Speicherplatz gefunden, Cache muß vergrößert werden!
        ReDim Preserve m_oCache(m_oCache.Length + 10)
        ' The array grew by 11 slots, because ReDim Preserve takes an upper bound (6 slots become
        ' 17). Clear then frees every slot and disposes every image returned so far, so the retry
        ' always fills slot 0.
        Me.Clear()

        GoTo GET_FREE_CACHE_POS
    End Function

    ''' <summary>
    ''' The source is chosen in order: the shared stream if one was given, otherwise the IPF object
    ''' when the scan app is IPF, otherwise the file of the matching clsSS entry. In the stream and
    ''' file cases, index must be valid for m_oarrSS.
    ''' </summary>
    Public Function GetSSImage(ByVal index As Integer) As System.Drawing.Image
        Dim oBinReader As System.IO.BinaryReader
        Dim bData() As Byte
        Dim oImgStream As IO.MemoryStream
        If m_oStreamSS IsNot Nothing Then
            'Load from Shared Stream
            m_oStreamSS.Position = m_oarrSS(index).iStreamPos
            ' The reader is left undisposed, because disposing a BinaryReader also closes the
            ' shared stream.
            oBinReader = New System.IO.BinaryReader(m_oStreamSS)
            ReDim bData(m_oarrSS(index).iStreamLen)
            bData = oBinReader.ReadBytes(m_oarrSS(index).iStreamLen)
            ' The bytes get their own MemoryStream, which stays open because an Image loaded with
            ' FromStream needs its stream for its lifetime.
            oImgStream = New IO.MemoryStream(bData)
            Return System.Drawing.Image.FromStream(oImgStream)
        ElseIf m_eScanApp = enmScanApp.IPF Then
            If Not Me.m_oIPF Is Nothing Then
                Return DirectCast(Me.m_oIPF, TORLATIX.Tech.Multimedia.ScanExplorer.clsAVI).GetStreamImage(2, index)
            Else
                TORLATIX.Core.clsMB.ErrMsg("Error in GetSSImage: m_oIPF is nothing.")
                Return Nothing
            End If
        Else
            Return clsBMP.LoadBitmapFromFile(Me.m_oarrSS(index).oImgSSFile.FullName)
        End If
    End Function

#Region "enums und private structures"
        Private Structure oCachedImg
            Friend oImg As Image
            Friend iIndex As Integer
        End Structure
#End Region

End Class

''' <summary>
''' Holds one saved copy of a form's state, and each Save overwrites it.
''' </summary>
Public Class clsFormState
    Dim _winState As FormWindowState
    Dim _brdStyle As FormBorderStyle
    Dim _isTopMost As Boolean
    Dim _rcBounds As Drawing.Rectangle
    Dim _isMaximized As Boolean = False

    Public ReadOnly Property IsMaximized() As Boolean
        Get
            Return _isMaximized
        End Get
    End Property

    Public Sub Maximize(ByVal targetForm As Form)
        ' This guard stops a second Maximize from saving the full-screen state over the state
        ' Restore needs.
        If _isMaximized Then Exit Sub
        _isMaximized = True
        Me.Save(targetForm)
        targetForm.WindowState = FormWindowState.Maximized
        targetForm.FormBorderStyle = FormBorderStyle.None
        targetForm.TopMost = True
        TORLATIX.Core.clsWinAPI.SetWndFullScreen(targetForm.Handle)
    End Sub

    Public Sub Save(ByVal targetForm As Form)
        _winState = targetForm.WindowState
        _brdStyle = targetForm.FormBorderStyle
        _isTopMost = targetForm.TopMost
        _rcBounds = targetForm.Bounds
    End Sub

    ''' <summary>
    ''' Applies whatever was last saved. With no prior Save, that is WindowState Normal,
    ''' FormBorderStyle None, TopMost False and an empty Rectangle for Bounds.
    ''' </summary>
    Public Sub Restore(ByVal targetForm As Form)
        targetForm.WindowState = _winState
        targetForm.FormBorderStyle = _brdStyle
        targetForm.TopMost = _isTopMost
        targetForm.Bounds = _rcBounds
        _isMaximized = False
    End Sub
End Class
