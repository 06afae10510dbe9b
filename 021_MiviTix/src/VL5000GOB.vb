' Turns the overlay's current foreground and background colors into a device color code, sent as
' an ANSI ESC [code m sequence inside an STX/ETX frame through SendCommand.
Option Explicit On

Partial Public Class VL5000
    Inherits GOB

#Region "Field declarations"
#End Region

#Region "Overridden variables"
#End Region

#Region "Shadowed properties"
#End Region

#Region "Event code"

    Protected Overrides Sub DataColorChanged(ByVal Index As Integer)
        Dim DataColor As IDataRow.DataColor
        Dim BackColor As IDataRow.DataColor
        Dim strColor As String

        Try
            DataColor = IDataRow.DataColor.White
            BackColor = IDataRow.DataColor.Transparent
            strColor = "@"
            ColorGet(DataColor, BackColor)
            ' Only three color pairs have their own code; every other pair, including white on
            ' transparent, uses "64". The screen is cleared and the base handler runs in Finally
            ' even when sending fails.
            Select Case True
                Case DataColor = IDataRow.DataColor.White And BackColor = IDataRow.DataColor.Black
                    strColor = "66"
                Case DataColor = IDataRow.DataColor.Black And BackColor = IDataRow.DataColor.White
                    strColor = "74"
                Case DataColor = IDataRow.DataColor.Black And BackColor = IDataRow.DataColor.Transparent
                    strColor = "72"
                Case Else 'IDataRow.DataColor.White And BackColor = IDataRow.DataColor.Transparent
                    strColor = "64"
            End Select
            SendCommand(STX & "V" & Chr(27) & "[" & strColor & "m" & ETX, 3, False)
        Catch ex As Exception
        Finally
            Clear()
            MyBase.DataColorChanged(Index)
        End Try
    End Sub
#End Region

#Region "Property code"
#End Region

#Region "Methods"
#End Region
#Region "Constructors/Destructors"
#End Region
End Class
