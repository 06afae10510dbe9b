' Holds one row of overlay text and turns its semicolon-separated raw data into wrapped display
' text plus a device-specific colour code string. DisplayableData splits RawData on ';', strips
' context tags, keeps or drops bracketed dynamic labels, replaces plain segments with values
' fetched through DataRequest when DataType is a measurement type, and feeds each piece to
' SplitString, which rewraps the last line of the text to AvailableColumns. Rows counts the lines
' of that result, and ColorString builds a code string from DeviceType, BackColor and ForeColor.
' Setters that change visible state raise events carrying Index, and AvailableColumns has to be
' above zero before any text is produced.
Imports System.Runtime.InteropServices
Imports PT.Logging

''' <summary>
''' The fixed Guid gives COM clients a stable class identity, and members marked ComVisible(False)
''' stay hidden from COM while still usable from .NET code.
''' </summary>
<Guid("837107CF-09F0-4157-9990-E7FF8FE52D04"), ComVisible(True)> _
Public Class DataRow
    Inherits System.ComponentModel.Component
    Implements IDataRow

#Region "Windows Visible variables"
    '"Windows Visible" variables are stored as properties in the "Windows" namespace
    '....and are visible +/- throught the COM interface

#End Region

#Region "Windows NOT Visible variables"
    ''' <summary>
    ''' The default Transparent background and White foreground match the fallback letters T and W
    ''' in the first ColorString branch.
    ''' </summary>
    <ComVisible(False)> Private menuBackColor As IDataRow.DataColor = IDataRow.DataColor.Transparent
    <ComVisible(False)> Private menuForeColor As IDataRow.DataColor = IDataRow.DataColor.White
    ''' <summary>
    ''' Set through DeviceType; while it is None, ColorString returns an empty string because no
    ''' case matches.
    ''' </summary>
    <ComVisible(False)> Private menuOverlayType As IGOB.OverlayTypes = IGOB.OverlayTypes.None
    ''' <summary>
    ''' Wrap width used by SplitString; while it is zero or negative the wrap loop never runs, so no
    ''' segment text reaches the output.
    ''' </summary>
    <ComVisible(False)> Private mintColumns As Integer = 0
    ''' <summary>
    ''' Passed with every change event so a listener can tell which row changed; changed only
    ''' through SetIndex.
    ''' </summary>
    <ComVisible(False)> Private mintIndex As Integer = 0
    <ComVisible(False)> Private mintPage As Integer = 0
    <ComVisible(False)> Private mstrRawData As String = ""
    ''' <summary>
    ''' Backing field for DataType; the measurement values make DisplayableData ask for text instead
    ''' of using the RawData segments.
    ''' </summary>
    <ComVisible(False)> Private menuFootageRow As IDataRow.ValueType = IDataRow.ValueType.Normal
    ''' <summary>
    ''' Backing field for ShowDynamicLabels; when True, bracketed label text stays in the output
    ''' with only its brackets removed.
    ''' </summary>
    <ComVisible(False)> Private mbolDynamicLabels As Boolean = True
#End Region

#Region "Delegates section for Windows"
    ''' <summary>
    ''' Raised by SplitString with the length of text it cannot fit; a handler may enlarge
    ''' AvailableColumns, which is re-checked right after the event returns.
    ''' </summary>
    Public Delegate Sub ColumnChangeEventHandler(ByVal NewAvailableColumns As Integer)
    Event ColumnChange As ColumnChangeEventHandler
    Public Delegate Sub RawDataChangedEventHandler(ByVal Index As Integer)
    Event RawDataChanged As RawDataChangedEventHandler
    Public Delegate Sub ColorChangedEventHandler(ByVal Index As Integer)
    Event ColorChanged As ColorChangedEventHandler
    Public Delegate Sub ShowDynamicChangedEventHandler(ByVal Index As Integer)
    Event ShowDynamicChanged As ShowDynamicChangedEventHandler
    ''' <summary>
    ''' Handlers fill strString by reference with the text for the given measurement type; if no
    ''' handler sets it, the empty string stays and the segment adds nothing.
    ''' </summary>
    Friend Delegate Sub DataRequestEventHandler(ByRef strString As String, ByVal [Type] As IDataRow.ValueType)
    Friend Event DataRequest As DataRequestEventHandler
#End Region

#Region "Methods section for Windows"

#End Region

#Region "Properties section for Windows"
    ''' <summary>
    ''' Read by SplitString on every wrap; setting it raises no event and does not rebuild text
    ''' already produced.
    ''' </summary>
    Protected Friend Property AvailableColumns() As Integer
        Get
            Return mintColumns
        End Get
        Set(ByVal Value As Integer)
            mintColumns = Value
        End Set
    End Property

    Public Property BackColor() As IDataRow.DataColor Implements IDataRow.BackColor
        Get
            Return menuBackColor
        End Get
        Set(ByVal Value As IDataRow.DataColor)
            ' The event fires only on a real change, so assigning the same colour again does not
            ' make listeners redraw.
            If menuBackColor <> Value Then
                menuBackColor = Value
                RaiseEvent ColorChanged(Index)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string for Rausch, K2 and any other unlisted device type, and on any
    ''' exception.
    ''' </summary>
    <ComVisible(False)> _
    Public ReadOnly Property ColorString() As String Implements IDataRow.ColorString
        Get
            Dim strString As String = ""
            Dim intDataStart As Integer = 0

            Try
                Select Case menuOverlayType
                    Case IGOB.OverlayTypes.PII, IGOB.OverlayTypes.PODPassive, IGOB.OverlayTypes.PODActive
                        ' Example with the default colours (Transparent back, White fore): this
                        ' branch yields "{VT{OW".
                        strString = "{V"
                        ' Background letter: W or B for those colours, T for Transparent and any
                        ' other value.
                        Select Case BackColor
                            Case IDataRow.DataColor.White
                                strString &= "W"
                            Case IDataRow.DataColor.Black
                                strString &= "B"
                            Case Else
                                strString &= "T"
                        End Select

                        strString &= "{O"

                        ' The foreground falls back to W, so only Transparent and Black change
                        ' this letter.
                        Select Case ForeColor
                            Case IDataRow.DataColor.Transparent
                                strString &= "T"
                            Case IDataRow.DataColor.Black
                                strString &= "B"
                            Case Else
                                strString &= "W"
                        End Select

                    Case IGOB.OverlayTypes.VL2000
                        ' Only the foreground matters for this device type: Black gives "{DB}",
                        ' any other colour "{DW}".
                        strString = "{D"
                        Select Case ForeColor
                            Case IDataRow.DataColor.Black : strString &= "B"
                            Case Else : strString &= "W"
                        End Select
                        strString &= "}"

                    Case IGOB.OverlayTypes.XBob4
                        ' Builds ESC [ code m; a White or Black background decides the code on its
                        ' own, and only a Transparent or other background looks at the foreground.
                        ' With the default colours the result is ESC[64m.
                        strString = ChrW(27) & "["
                        'First, check for Background
                        Select Case BackColor
                            Case IDataRow.DataColor.White
                                'Reverse
                                strString &= "74"
                            Case IDataRow.DataColor.Black
                                'Bold
                                strString &= "66"
                            Case Else
                                'Transparent
                                Select Case ForeColor
                                    Case IDataRow.DataColor.Black
                                        'Inverse
                                        strString &= "72"
                                    Case Else
                                        'Normal
                                        strString &= "64"
                                End Select
                        End Select
                        strString &= "m"

                    Case IGOB.OverlayTypes.Rausch

                    Case IGOB.OverlayTypes.K2

                End Select
                Return strString
            Catch objException As System.Threading.ThreadAbortException
                ' ResetAbort cancels the pending thread abort, so the getter returns an empty
                ' string and the thread keeps running instead of ending.
                System.Threading.Thread.ResetAbort()
                Return ""
            Catch objException As Exception
                Return ""
            End Try
        End Get
    End Property

    Public Property DeviceType() As IGOB.OverlayTypes
        Get
            Return menuOverlayType
        End Get
        Friend Set(ByVal Value As IGOB.OverlayTypes)
            ' No event is raised here, unlike the colour setters, so a device type change by
            ' itself does not notify listeners.
            If menuOverlayType <> Value Then menuOverlayType = Value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt from scratch on every read, so it can raise DataRequest and ColumnChange while
    ''' running. WithContextTags True leaves &lt;CONTEXT ...&gt; markup in place, and empty RawData
    ''' gives an empty string.
    ''' </summary>
    <ComVisible(False)> _
    Public ReadOnly Property DisplayableData(Optional ByVal WithContextTags As Boolean = False) As String
        Get
            Dim intPos As Integer = 0
            Dim strDisplayableData As String = ""
            Dim strLines() As String = Nothing
            Dim strTempString As String = ""

            Try
                If mstrRawData.Length > 0 Then
                    ' Each ';' segment is handled on its own but appended to the same growing
                    ' text, so segments join on one line unless a segment is exactly CRLF or
                    ' wrapping breaks it.
                    strLines = mstrRawData.Split(";"c)

                    If WithContextTags = False Then
                        'First look for Context Sensitive information, and if found, REPLACE IT and remove it
                        'Remove the ENTIRE <CONTEXT ...> string including the ">"
                        For intPos = strLines.GetLowerBound(0) To strLines.GetUpperBound(0)
                            ' Removes each opening tag from "<CONTEXT" through the next ">",
                            ' keeping the text between the tags; a "<CONTEXT" with no later ">"
                            ' ends the loop and stays. Example: "a<CONTEXT x=1>b</CONTEXT>c"
                            ' becomes "ab</CONTEXT>c" here and "abc" after the Replace below.
                            Do Until strLines(intPos).IndexOf("<CONTEXT") < 0 OrElse strLines(intPos).IndexOf(">", strLines(intPos).IndexOf("<CONTEXT")) < 0
                                strLines(intPos) = strLines(intPos).Remove(strLines(intPos).IndexOf("<CONTEXT"), strLines(intPos).IndexOf(">", strLines(intPos).IndexOf("<CONTEXT")) - strLines(intPos).IndexOf("<CONTEXT") + 1)
                            Loop
                            strLines(intPos) = strLines(intPos).Replace("</CONTEXT>", "")
                        Next
                    End If
                    For intPos = strLines.GetLowerBound(0) To strLines.GetUpperBound(0)
                        Select Case True
                            ' A segment that is exactly CRLF is appended directly, without
                            ' SplitString, so it forces a line break with no width check.
                            Case strLines(intPos).Equals(vbCrLf)
                                strDisplayableData &= vbCrLf
                            ' Needs a "[" and a "]" anywhere in the segment; their order is not
                            ' checked here.
                            Case strLines(intPos).IndexOf("[") >= 0 And strLines(intPos).IndexOf("]") >= 0
                                'This line contains a segment that may be dynamically filled in with data
                                If Not Me.ShowDynamicLabels Then
                                    strTempString = strLines(intPos)
                                    ' Cuts each "[...]" span, label and brackets included, and
                                    ' Replace removes every copy of that span at once. Example:
                                    ' "Depth [ft]: 12" becomes "Depth : 12".
                                    Do Until strTempString.IndexOf("[") < 0 OrElse strTempString.IndexOf("]", strTempString.IndexOf("[")) < 0
                                        strTempString = strTempString.Replace(strTempString.Substring(strTempString.IndexOf("["), strTempString.IndexOf("]", strTempString.IndexOf("[")) - strTempString.IndexOf("[") + 1), "")
                                    Loop
                                    SplitString(strTempString, strDisplayableData)
                                Else
                                    ' Labels kept: SplitString strips only the bracket characters,
                                    ' so "Depth [ft]" shows as "Depth ft".
                                    SplitString(strLines(intPos), strDisplayableData)
                                End If
                            Case Else
                                strTempString = ""
                                ' For the five measurement types the segment's own text is
                                ' discarded and replaced by whatever the DataRequest handler
                                ' returns; Normal and other types pass the segment through.
                                Select Case DataType
                                    Case IDataRow.ValueType.Location
                                        RaiseEvent DataRequest(strTempString, IDataRow.ValueType.Location)
                                        SplitString(strTempString, strDisplayableData)
                                    Case IDataRow.ValueType.Inclination
                                        RaiseEvent DataRequest(strTempString, IDataRow.ValueType.Inclination)
                                        SplitString(strTempString, strDisplayableData)
                                    Case IDataRow.ValueType.Pressure
                                        RaiseEvent DataRequest(strTempString, IDataRow.ValueType.Pressure)
                                        SplitString(strTempString, strDisplayableData)
                                    Case IDataRow.ValueType.Volume
                                        RaiseEvent DataRequest(strTempString, IDataRow.ValueType.Volume)
                                        SplitString(strTempString, strDisplayableData)
                                    Case IDataRow.ValueType.RealTimeClock
                                        RaiseEvent DataRequest(strTempString, IDataRow.ValueType.RealTimeClock)
                                        SplitString(strTempString, strDisplayableData)
                                    Case Else
                                        SplitString(strLines(intPos), strDisplayableData)
                                End Select
                        End Select
                    Next
                End If
                Return strDisplayableData
            Catch objException As System.Threading.ThreadAbortException
                System.Threading.Thread.ResetAbort()
                Return ""
            Catch objException As Exception
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Appends strCurrentData to strData, rewrapping the current last line of strData together with
    ''' the new text so no added line exceeds AvailableColumns. Breaks prefer an existing CRLF, then
    ''' a space, then the punctuation characters in the order below, and finally a hard cut.
    ''' </summary>
    Private Sub SplitString(ByVal strCurrentData As String, ByRef strData As String)
        Dim strRemaining As String = ""
        Dim strData2 As String

        'Need to remove any Dynamic Label signifiers ("[","]")
        strData2 = strCurrentData.Replace("[", "").Replace("]", "")

        Try
            'Dumps the contents of the line starting at the last line feed into strRemaining
            'The last line feed is consumed as part of the last "line"
            'The line at the end is then dumped back into /data/
            'So column length adjustments do not affect the last line of a page
            If strData.LastIndexOf(vbCrLf) >= 0 Then
                ' Example: strData "AB" & CRLF & "CD" gives strRemaining "CD", and strData is then
                ' cut back to "AB" & CRLF.
                strRemaining = strData.Substring(strData.LastIndexOf(vbCrLf) + vbCrLf.Length)
            Else
                strRemaining = strData
            End If
            'This line is to dump whatever is currently on the last line of the field
            'so we can split the last line up if necessary
            '(otherwise we're just concatenating parts of line 1 and line 2)
            strData = strData.Substring(0, (strData.Length - strRemaining.Length))
        Catch objException As System.Threading.ThreadAbortException
            System.Threading.Thread.ResetAbort()
            ' On failure the whole existing text is treated as the unfinished last line and is
            ' rewrapped with the new text.
            strRemaining = strData
            strData = ""
        Catch objException As Exception
            strRemaining = strData
            strData = ""
        End Try

        'Addin data to the "Remnent" from the current LastLine of data
        strData2 = strRemaining & strData2
        'Continue until we dump all the add-on data back into "strData" to add to the page
        Do Until AvailableColumns <= 0
            ' The joined text fits the width: append it and stop.
            Select Case strData2.Length
                Case Is <= AvailableColumns
                    strData &= strData2
                    Exit Do
                Case Else
                    ' Handlers can change AvailableColumns here, so the length is compared again
                    ' with the possibly new width before any split.
                    RaiseEvent ColumnChange(strData2.Length)
                    Select Case strData2.Length
                        Case Is <= AvailableColumns
                            'done with this entire string
                            strData &= strData2
                            Exit Sub
                        Case Is > AvailableColumns
                            ' A CRLF within the first AvailableColumns characters wins: everything
                            ' through it moves out unchanged and wrapping continues with the rest.
                            If strData2.LastIndexOf(vbCrLf, AvailableColumns - 1) >= 0 Then
                                strData &= strData2.Substring(0, strData2.LastIndexOf(vbCrLf, AvailableColumns - 1) + vbCrLf.Length)
                                strData2 = strData2.Substring(strData2.LastIndexOf(vbCrLf, AvailableColumns - 1) + vbCrLf.Length)
                            Else
                                Select Case True
                                    ' The space itself is dropped: text before it goes out with a
                                    ' new CRLF and wrapping continues after it. Example with 10
                                    ' columns: "Hello brave world" becomes "Hello", "brave" and
                                    ' "world" on three lines.
                                    Case strData2.LastIndexOf(" ", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf(" ", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf(" ", AvailableColumns - 1) + 1)
                                    ' The following characters are tried in this fixed order only
                                    ' when no space fits; like the space, each break character
                                    ' appears on neither line.
                                    Case strData2.LastIndexOf("-", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf("-", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf("-", AvailableColumns - 1) + 1)
                                    Case strData2.LastIndexOf(".", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf(".", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf(".", AvailableColumns - 1) + 1)
                                    Case strData2.LastIndexOf("?", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf("?", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf("?", AvailableColumns - 1) + 1)
                                    Case strData2.LastIndexOf("!", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf("!", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf("!", AvailableColumns - 1) + 1)
                                    Case strData2.LastIndexOf(")", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf(")", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf(")", AvailableColumns - 1) + 1)
                                    ' Unlike most cases, "(" must not be at position 0 and stays
                                    ' as the first character of the next line.
                                    Case strData2.LastIndexOf("(", AvailableColumns - 1) > 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf("(", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf("(", AvailableColumns - 1))
                                    Case strData2.LastIndexOf("=", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf("=", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf("=", AvailableColumns - 1) + 1)
                                    Case strData2.LastIndexOf("&", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf("&", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf("&", AvailableColumns - 1) + 1)
                                    Case strData2.LastIndexOf("+", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf("+", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf("+", AvailableColumns - 1) + 1)
                                    Case strData2.LastIndexOf(">", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf(">", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf(">", AvailableColumns - 1) + 1)
                                    Case strData2.LastIndexOf("<", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf("<", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf("<", AvailableColumns - 1) + 1)
                                    Case strData2.LastIndexOf("*", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf("*", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf("*", AvailableColumns - 1) + 1)
                                    Case strData2.LastIndexOf("%", AvailableColumns - 1) >= 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf("%", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf("%", AvailableColumns - 1) + 1)
                                    ' Handled like "(": a "$" at position 0 is ignored, and the
                                    ' character is kept at the start of the next line.
                                    Case strData2.LastIndexOf("$", AvailableColumns - 1) > 0
                                        strData &= strData2.Substring(0, strData2.LastIndexOf("$", AvailableColumns - 1)) & vbCrLf
                                        strData2 = strData2.Substring(strData2.LastIndexOf("$", AvailableColumns - 1))

                                    Case Else
                                        ' No break character fits, so the line is cut at exactly
                                        ' AvailableColumns characters. Substring(1,
                                        ' AvailableColumns).Length equals AvailableColumns, so the
                                        ' rest starts right after the cut and nothing is lost.
                                        ' Example with 4 columns: "ABCDEFG" gives "ABCD" and
                                        ' continues with "EFG".
                                        strData &= strData2.Substring(0, AvailableColumns) & vbCrLf
                                        'split string "as is" (nothing lost)
                                        strData2 = strData2.Substring(strData2.Substring(1, AvailableColumns).Length)

                                End Select

                            End If
                    End Select
            End Select
        Loop
    End Sub



    Public Property ForeColor() As IDataRow.DataColor Implements IDataRow.ForeColor
        Get
            Return menuForeColor
        End Get
        Set(ByVal Value As IDataRow.DataColor)
            If menuForeColor <> Value Then
                menuForeColor = Value
                RaiseEvent ColorChanged(Index)
            End If
        End Set
    End Property

    Public ReadOnly Property Index() As Integer Implements IDataRow.Index
        Get
            Return mintIndex
        End Get
    End Property

    ''' <summary>
    ''' A Friend-only setter that raises no event, so an index change alone does not notify
    ''' listeners.
    ''' </summary>
    <ComVisible(False)> _
    Friend WriteOnly Property SetIndex() As Integer
        Set(ByVal Value As Integer)
            If mintIndex <> Value Then
                mintIndex = Value
            End If
        End Set
    End Property

    Public ReadOnly Property Page() As Integer Implements IDataRow.Page
        Get
            Return mintPage
        End Get
    End Property
    ''' <summary>
    ''' Like SetIndex: a Friend-only setter with no change event.
    ''' </summary>
    Friend WriteOnly Property SetPage() As Integer
        Set(ByVal Value As Integer)
            If mintPage <> Value Then
                mintPage = Value
            End If
        End Set
    End Property

    Public Property RawData() As String Implements IDataRow.RawData
        Get
            Return mstrRawData
        End Get
        Set(ByVal strString As String)
            ' The event fires only when the text differs; DisplayableData is not cached, so the
            ' next read uses the new data.
            If mstrRawData <> strString Then
                mstrRawData = strString
                RaiseEvent RawDataChanged(Index)
            End If
        End Set
    End Property

    Public ReadOnly Property Rows() As Integer Implements IDataRow.Rows
        Get
            Dim intPos As Integer
            Dim intRows As Integer
            Dim strDisplayableData As String = ""

            Try
                intRows = 1
                intPos = 0
                ' Reading DisplayableData rebuilds the whole text, so Rows can also raise
                ' DataRequest and ColumnChange.
                strDisplayableData = Me.DisplayableData

                ' Counts one row plus one per CRLF, except a CRLF that ends the text. Example: "A"
                ' & CRLF & "B" & CRLF gives 2 rows; an empty result gives 1.
                Do While strDisplayableData.IndexOf(vbCrLf, intPos) >= 0 And strDisplayableData.IndexOf(vbCrLf, intPos) <> strDisplayableData.Length - vbCrLf.Length
                    intRows += 1
                    intPos = strDisplayableData.IndexOf(vbCrLf, intPos) + vbCrLf.Length
                Loop
                Return intRows
            Catch objException As System.Threading.ThreadAbortException
                System.Threading.Thread.ResetAbort()
                ' Errors report a single row.
                Return 1
            Catch objException As Exception
                Return 1
            End Try
        End Get
    End Property

    Public Property ShowDynamicLabels() As Boolean Implements IDataRow.ShowDynamicLabels
        Get
            Return mbolDynamicLabels
        End Get
        Set(ByVal Value As Boolean)
            If mbolDynamicLabels <> Value Then
                mbolDynamicLabels = Value
                ' Switching labels changes the DisplayableData output, so listeners get the row
                ' Index to refresh it.
                RaiseEvent ShowDynamicChanged(Index)
            End If
        End Set
    End Property

    Public Property DataType() As IDataRow.ValueType Implements IDataRow.DataType
        Get
            Return menuFootageRow
        End Get
        Set(ByVal Value As IDataRow.ValueType)
            If menuFootageRow <> Value Then
                menuFootageRow = Value
                ' A type change alters what DisplayableData produces, so it raises RawDataChanged
                ' rather than a separate event.
                RaiseEvent RawDataChanged(Index)
            End If
        End Set
    End Property
#End Region
End Class
