''' <summary>
''' One header field as the host sees it: its column (FieldName), caption, type and current value.
''' Setting Data to another value raises DataChanged, which the header uses to show the value.
''' </summary>
Public Class Field

    Public Event DataChanged(ByVal FieldName As String, ByVal NewData As String, ByVal OldData As String)

    Private mobjData As Object

    Public Property FieldName As String
    Public Property Label As String
    Public Property DataType As OleDb.OleDbType

    Public Property Data() As Object
        Get
            Return mobjData
        End Get
        Set(ByVal value As Object)
            Dim strOld As String = If(mobjData Is Nothing, "", mobjData.ToString())
            Dim strNew As String = If(value Is Nothing, "", value.ToString())
            mobjData = value
            If strNew <> strOld Then RaiseEvent DataChanged(FieldName, strNew, strOld)
        End Set
    End Property

End Class

''' <summary>
''' The header's fields by column name (any case) and by position in the order they were added. An
''' unknown name gives Nothing.
''' </summary>
Public Class Fields

    Private ReadOnly mdictFields As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mlstFields As New List(Of Field)

    Public Sub Add(ByVal Key As String, ByVal Item As Field)
        mdictFields.Add(Key, Item)
        mlstFields.Add(Item)
    End Sub

    Default Public ReadOnly Property Item(ByVal Key As String) As Field
        Get
            Dim objField As Field = Nothing
            mdictFields.TryGetValue(Key, objField)
            Return objField
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Field
        Get
            Return mlstFields(Index)
        End Get
    End Property

    Public ReadOnly Property Keys() As Dictionary(Of String, Field).KeyCollection
        Get
            Return mdictFields.Keys
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mlstFields.Count
        End Get
    End Property

    Public Sub Clear()
        mdictFields.Clear()
        mlstFields.Clear()
    End Sub

End Class
