' Holds a read-only list of navigation points parsed from text, each pairing a Location with a
' TimeInVideo and kept sorted by Location. FromData builds filled instances through the private
' constructor. FindFirst and FindLast search copies of the sorted list, and
' PanomorphNavigationItem supplies the ordering used by the sort and the equality used by
' Contains.
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices

Namespace PT.Media
    <ComClass(PanomorphNavigation.ClassId, PanomorphNavigation.InterfaceId, PanomorphNavigation.EventsId)>
    Public Class PanomorphNavigation
        Inherits ReadOnlyCollection(Of PanomorphNavigationItem)

#Region "COM GUIDs"
        Public Const ClassId As String = "0267c635-1ca2-4baa-8bda-94e74b6b5a36"
        Public Const InterfaceId As String = "f14a8ef3-58e4-4933-b4ac-797211384916"
        Public Const EventsId As String = "61eebc8b-ca5a-4190-9a5b-611728579ffe"
#End Region

        ''' <summary>
        ''' An empty navigation; filled ones come from FromData through the private constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New(New List(Of PanomorphNavigationItem))
        End Sub
        Private Sub New(items As IList(Of PanomorphNavigationItem))
            MyBase.New(items)
        End Sub

        ''' <summary>
        ''' A line needs at least two comma-separated fields: the first becomes Location and the
        ''' last becomes TimeInVideo, and any fields between are ignored. E.g. "12.5,7,4000" gives
        ''' 12.5 and 4000, a single-field or empty line is skipped, and a non-numeric field reads as
        ''' 0.
        ''' </summary>
        Friend Shared Function FromData(data As String) As PanomorphNavigation
            Dim list As New List(Of PanomorphNavigationItem)
            For Each line As String In data.Split(vbCrLf)
                Dim item As New PanomorphNavigationItem
                If Not String.IsNullOrEmpty(line) Then
                    If line.Split(",").Length >= 2 Then
                        item.Location = Val(line.Split(",")(0))
                        item.TimeInVideo = Val(line.Split(",")(line.Split(",").Length - 1))
                        list.Add(item)
                    End If
                End If
            Next
            ' Sorts by Location only, so items with equal Locations keep no guaranteed order among
            ' themselves.
            list.Sort()
            Return New PanomorphNavigation(list)
        End Function

        <Runtime.InteropServices.ComVisible(False)>
        Public Function FindLast(match As Predicate(Of PanomorphNavigationItem)) As PanomorphNavigationItem
            Dim list As New List(Of PanomorphNavigationItem)(Items)
            Return list.FindLast(match)
        End Function

        <Runtime.InteropServices.ComVisible(False)>
        Public Function FindFirst(match As Predicate(Of PanomorphNavigationItem)) As PanomorphNavigationItem
            Dim list As New List(Of PanomorphNavigationItem)(Items)
            list.Reverse()
            Return list.FindLast(match)
        End Function

        Public Shadows Sub CopyTo(array As PanomorphNavigationItem(), index As Integer)
            MyBase.CopyTo(array, index)
        End Sub

        Public Shadows Function Contains(value As PanomorphNavigationItem) As Boolean
            Return MyBase.Contains(value)
        End Function

        Public Shadows ReadOnly Property Count As Integer
            Get
                Return MyBase.Count
            End Get
        End Property

    End Class

    Public Class PanomorphNavigationItem
        Implements IComparable(Of PanomorphNavigationItem)
        Public Property Location As Single
        Public Property TimeInVideo As Long

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If Not TypeOf obj Is PanomorphNavigationItem Then Return False
            Dim o As PanomorphNavigationItem = obj
            Return Location = o.Location And TimeInVideo = o.TimeInVideo
        End Function

        ''' <summary>
        ''' Nothing sorts before every item, and two items at the same Location compare as 0 even
        ''' when their times differ, though Equals would call them different.
        ''' </summary>
        Public Function CompareTo(other As PanomorphNavigationItem) As Integer Implements System.IComparable(Of PanomorphNavigationItem).CompareTo
            If other Is Nothing Then Return 1
            If Location - other.Location = 0 Then
                Return 0
            ElseIf Location - other.Location > 0 Then
                Return 1
            Else
                Return -1
            End If
        End Function
    End Class
End Namespace
