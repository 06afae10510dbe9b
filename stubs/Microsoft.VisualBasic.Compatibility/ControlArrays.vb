' Stand-in for the VB6 control arrays of Microsoft.VisualBasic.Compatibility (namespace
' Microsoft.VisualBasic.Compatibility.VB6): ToolStripMenuItemArray and RadioButtonArray. A form's
' designer code puts each element in with SetIndex; the array then raises the elements' events with
' the element as sender, and the form finds its index with GetIndex.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>The elements of one control array by index, and the events they share.</summary>
    Public MustInherit Class BaseControlArray(Of T As Class)
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly mobjItems As New SortedDictionary(Of Short, T)

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal Container As IContainer)
            If Container IsNot Nothing Then Container.Add(Me)
        End Sub

        ''' <summary>Puts the element in at the index (replacing what stood there) and takes on its events.</summary>
        Public Sub SetIndex(ByVal o As T, ByVal Index As Short)
            If mobjItems.ContainsKey(Index) Then
                Unhook(mobjItems(Index))
                mobjItems.Remove(Index)
            End If
            Dim intOld As Short = GetIndex(o)
            If intOld >= 0 Then
                Unhook(o)
                mobjItems.Remove(intOld)
            End If
            mobjItems(Index) = o
            Hook(o)
        End Sub

        ''' <summary>The index of the element, or -1 when it is not in this array.</summary>
        Public Function GetIndex(ByVal o As T) As Short
            For Each kv In mobjItems
                If kv.Value Is o Then Return kv.Key
            Next
            Return -1
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Short) As T
            Get
                Return mobjItems(Index)
            End Get
        End Property

        Public Function Count() As Short
            Return CShort(mobjItems.Count)
        End Function

        Protected MustOverride Sub Hook(ByVal o As T)
        Protected MustOverride Sub Unhook(ByVal o As T)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    Public Class ToolStripMenuItemArray
        Inherits BaseControlArray(Of ToolStripMenuItem)

        Public Event Click As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub Hook(ByVal o As ToolStripMenuItem)
            AddHandler o.Click, AddressOf OnClick
        End Sub

        Protected Overrides Sub Unhook(ByVal o As ToolStripMenuItem)
            RemoveHandler o.Click, AddressOf OnClick
        End Sub

        Private Sub OnClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub
    End Class

    Public Class RadioButtonArray
        Inherits BaseControlArray(Of RadioButton)

        Public Event Click As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub Hook(ByVal o As RadioButton)
            AddHandler o.Click, AddressOf OnClick
        End Sub

        Protected Overrides Sub Unhook(ByVal o As RadioButton)
            RemoveHandler o.Click, AddressOf OnClick
        End Sub

        Private Sub OnClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub
    End Class

End Namespace
