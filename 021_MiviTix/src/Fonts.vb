Imports System.Runtime.InteropServices
Imports System.ComponentModel

''' <summary>
''' The fonts and graphics installed in the overlay unit, keyed by the unit's index. ActiveChanged
''' asks the device to select a font; ColumnsRowsChanged tells GOB the active font's size is known,
''' which sets the room that page text and rows may use.
''' </summary>
<Guid("C8B2E3F1-6A4D-4F9B-8E2C-7D1A5B3C9E42"), ComVisible(True)> _
Public Class Fonts
    Inherits Component
    Implements IFonts

    Public Event ActiveChanged(ByVal Index As Integer)
    Public Event ColumnsRowsChanged()

    <ComVisible(False)> Private mcolFonts As New Dictionary(Of Integer, Font)
    <ComVisible(False)> Private mobjActive As Font = Nothing
    <ComVisible(False)> Private mobjActiveGraphic As Font = Nothing

    ''' <summary>
    ''' Adds a font under Key, or under the next free index when no key (or -1) is given.
    ''' </summary>
    Public Function Add(ByVal objFont As Font, Optional ByVal Key As Integer = -1) As Font
        If Key < 0 Then Key = mcolFonts.Count
        objFont.SetIndex = Key
        objFont.mobjFonts = Me
        mcolFonts(Key) = objFont
        If objFont.Active Then MarkActive(objFont)
        Return objFont
    End Function

    Default Public ReadOnly Property Item(ByVal Key As Integer) As Font
        Get
            Return mcolFonts(Key)
        End Get
    End Property

    Friend Sub MarkActive(ByVal objFont As Font)
        If Not IsNothing(mobjActive) AndAlso mobjActive IsNot objFont Then mobjActive.SetActive = False
        mobjActive = objFont
    End Sub

    Friend Sub ActiveChangedBy(ByVal objFont As Font)
        RaiseEvent ActiveChanged(objFont.Index)
    End Sub

    Friend Sub SizeChanged()
        RaiseEvent ColumnsRowsChanged()
    End Sub

    Public ReadOnly Property GraphicTotal() As Integer Implements IFonts.GraphicTotal
        Get
            Return mcolFonts.Values.Where(Function(f) f.IsGraphic).Count()
        End Get
    End Property

    Public ReadOnly Property FontTotal() As Integer Implements IFonts.FontTotal
        Get
            Return mcolFonts.Values.Where(Function(f) f.IsFont).Count()
        End Get
    End Property

    Public ReadOnly Property Total() As Integer Implements IFonts.Total
        Get
            Return mcolFonts.Count
        End Get
    End Property

    ''' <summary>
    ''' The font in use. Set it with a font of this collection or its index.
    ''' </summary>
    Public Property ActiveFont() As Object Implements IFonts.ActiveFont
        Get
            Return mobjActive
        End Get
        Set(ByVal value As Object)
            If TypeOf value Is IFont Then
                CType(value, IFont).Active = True
            Else
                Item(CInt(value)).Active = True
            End If
        End Set
    End Property

    Public Property ActiveGraphic() As Object Implements IFonts.ActiveGraphic
        Get
            Return mobjActiveGraphic
        End Get
        Set(ByVal value As Object)
            If TypeOf value Is Font Then mobjActiveGraphic = CType(value, Font) Else mobjActiveGraphic = Item(CInt(value))
        End Set
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mcolFonts.Values.GetEnumerator()
    End Function

End Class
