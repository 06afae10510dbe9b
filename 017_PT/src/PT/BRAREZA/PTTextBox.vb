' Filters what the user types into a text box. Keystrokes and changed text (including pasted text)
' are checked against one allowed-character set, built from the numeric, range and decimal
' settings plus any extra valid characters. Changed text also has surplus decimal places trimmed
' and is optionally uppercased. InternalValidate clamps the value to the range, enforces Required
' with message boxes, and formats numbers to the configured decimals. mbolPrevalidated is shared
' between the text-change handler and its own write-back, so the nested change event passes
' straight through.
Namespace PT.BRAREZA
Public Class PTTextBox
    Inherits TextBox

    ''' <summary>
    ''' Set only while OnTextChanged assigns the filtered text, so the TextChanged event raised by
    ''' that assignment skips filtering.
    ''' </summary>
    Private mbolPrevalidated As Boolean
    Private mbolNumeric As Boolean = True
    Private mstrValidCharacters As String = ""
    Private mbolEnforceRange As Boolean
    ''' <summary>
    ''' With 0 decimals, "." is excluded from the allowed set and NumberFormat changes nothing.
    ''' </summary>
    Private mintDecimals As Integer
    ''' <summary>
    ''' The default range of 0 to 100 applies only when EnforceRange is on.
    ''' </summary>
    Private msngMin As Single = 0
    Private msngMax As Single = 100
    Private mbolAllCaps As Boolean
    Private mbolTabOnEnter As Boolean
    Private mbolBeepOnEnter As Boolean
    Private mbolSelectOnFocus As Boolean
    Private mbolRequired As Boolean
    ''' <summary>
    ''' When True, OnKeyPress accepts characters outside the allowed set.
    ''' </summary>
    Private mbolAllow As Boolean

    ''' <summary>
    ''' Reformats Text to the configured decimals. For example, with 2 decimals "3.14159" becomes
    ''' "3.14". CSng raises an exception on text it cannot convert.
    ''' </summary>
    Private Sub NumberFormat()

        Dim intCount As Integer
        Dim sngTemp As Single
        Dim strTemp As String

        ' Do number formatting if necessary
        strTemp = ""
        If mbolNumeric And mintDecimals > 0 Then
            ' Builds one zero per decimal place after "0.", so 2 decimals gives the format "0.00".
            For intCount = 1 To mintDecimals
                strTemp = strTemp & "0"

            Next
            sngTemp = CSng(Me.Text)
            Me.Text = sngTemp.ToString("0." & strTemp)
        End If

    End Sub

    ''' <summary>
    ''' Keeps only the allowed characters, in their original order. For example, when numeric with 0
    ''' decimals and an enforced range of 0 to 100, "a-12.5" becomes "125". A non-numeric box with
    ''' no extra characters returns the input untouched.
    ''' </summary>
    Private Function RemoveChars(ByRef strText As String) As String

        Dim intCount As Integer
        Dim strReturn As String
        Dim strTemp As String
        Dim strCharacter As String

        strReturn = ""
        strTemp = ""

        ' Strip out invalid characters
        If Not mbolNumeric And Len(mstrValidCharacters) = 0 Then
            RemoveChars = strText
            Exit Function
        End If

        If mbolNumeric = True Then
            strTemp = "0123456789"
            ' The minus sign is allowed unless the range is enforced with a non-negative minimum.
            If (msngMin < 0 And mbolEnforceRange) Or Not mbolEnforceRange Then strTemp = strTemp & "-"
            If mintDecimals > 0 Then strTemp = strTemp & "."
        End If

        If Len(mstrValidCharacters) > 0 Then
            strTemp = strTemp & mstrValidCharacters
        End If

        For intCount = 1 To Len(strText)
            strCharacter = Mid(strText, intCount, 1)
            If InStr(strTemp, strCharacter) > 0 Then
                strReturn = strReturn & Mid(strText, intCount, 1)
            End If
        Next

        RemoveChars = strReturn

    End Function

    Public Property TabOnEnter() As Boolean

        Get
            TabOnEnter = mbolTabOnEnter
        End Get

        Set(ByVal Value As Boolean)
            mbolTabOnEnter = Value
        End Set

    End Property

    Public Property BeepOnEnter() As Boolean

        Get
            BeepOnEnter = mbolBeepOnEnter
        End Get

        Set(ByVal Value As Boolean)
            mbolBeepOnEnter = Value
        End Set

    End Property

    Public Property Numeric() As Boolean

        Get
            Numeric = mbolNumeric
        End Get

        Set(ByVal Value As Boolean)
            mbolNumeric = Value
        End Set

    End Property

    Public Property Required() As Boolean

        Get
            Required = mbolRequired
        End Get

        Set(ByVal Value As Boolean)
            mbolRequired = Value
        End Set

    End Property

    Public Property AllCaps() As Boolean

        Get
            AllCaps = mbolAllCaps
        End Get

        Set(ByVal Value As Boolean)
            mbolAllCaps = Value
        End Set

    End Property

    Public Property Max() As Single

        Get
            Max = msngMax
        End Get

        Set(ByVal Value As Single)
            msngMax = Value
        End Set

    End Property

    Public Property Min() As Single

        Get
            Min = msngMin
        End Get

        Set(ByVal Value As Single)
            msngMin = Value
        End Set

    End Property

    Public Property EnforceRange() As Boolean

        Get
            EnforceRange = mbolEnforceRange
        End Get

        Set(ByVal Value As Boolean)
            mbolEnforceRange = Value
            ' MaxLength becomes the length of the longer of Min and Max as strings: Min 0 and Max
            ' 100 give 3. Min and Max are read at this moment, so they must be set before
            ' EnforceRange.
            If mbolEnforceRange = True And mintDecimals = 0 Then
                ' Do range enforcement; Set max length of edit box to generate flow-over events.
                Dim intMaxLength As Integer  'Find max length of beginning and ending values
                intMaxLength = Len(CStr(msngMin))
                If Len(CStr(msngMax)) > intMaxLength Then intMaxLength = Len(CStr(msngMax))
                MaxLength = intMaxLength
                Exit Property
            End If
            ' For a TextBox, MaxLength 0 means the platform's default maximum rather than no
            ' characters.
            MaxLength = 0 ' Don't set max length
        End Set

    End Property

    Public Property SelectOnFocus() As Boolean

        Get
            SelectOnFocus = mbolSelectOnFocus
        End Get

        Set(ByVal Value As Boolean)
            mbolSelectOnFocus = Value
        End Set

    End Property

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim intKeyChar As Keys
        Dim strValid As String

        strValid = ""
        ' Keys values match character codes for Back (8) and Return (13), so the enum can be
        ' compared with the typed character.
        intKeyChar = Asc(e.KeyChar)
        Select Case intKeyChar
            Case System.Windows.Forms.Keys.Back
            Case System.Windows.Forms.Keys.Return
                ' Enter is swallowed unless BeepOnEnter is on and TabOnEnter is off, which leaves
                ' the base text box to react to it.
                If mbolTabOnEnter Or Not mbolBeepOnEnter Then
                    intKeyChar = 0
                    e.Handled = True
                End If
                ' Moves focus to the next tab stop, searching nested controls and wrapping around.
                If mbolTabOnEnter AndAlso Parent IsNot Nothing Then Parent.SelectNextControl(Me, True, True, True, True)
            Case Else
                If mbolNumeric = True Then
                    strValid = "0123456789"
                    If (msngMin < 0 And mbolEnforceRange) Or Not mbolEnforceRange Then strValid = strValid & "-"
                    If mintDecimals > 0 Then strValid = strValid & "."
                    ' If AllCaps is turned on, then force to uppercase
                End If
                If mstrValidCharacters.Length > 0 Then strValid = strValid & mstrValidCharacters
                ' Keys are rejected only when an allowed set exists, so a non-numeric box with no
                ' extra characters accepts every key.
                If (Len(strValid) > 0) AndAlso _
                    (InStr(strValid, Chr(intKeyChar), CompareMethod.Binary) = 0 AndAlso Not mbolAllow) Then
                    Beep()
                    e.Handled = True
                End If
                If mbolAllCaps = True Then
                    intKeyChar = Asc(UCase(Chr(intKeyChar)))
                End If
        End Select

        MyBase.OnKeyPress(e)

    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)

        Dim intCount As Integer
        Dim strText As String
        Dim intActual As Integer

        ' Make sure user can't enter more decimal places than is specified,
        ' and also can't type characters other than those specified
        If Not mbolPrevalidated Then
            ' Assigning Text moves the caret, so its position is saved here and restored
            ' afterwards.
            Dim intStart As Integer = SelectionStart

            ' First strip out unwanted characters
            strText = RemoveChars(Text)

            If mbolNumeric = True AndAlso Len(strText) > 0 Then

                Dim intDecimal As Integer

                intDecimal = InStr(strText, ".")
                If intDecimal = 0 Then
                    ' No decimal point
                    intActual = 0
                Else
                    intActual = 0
                    ' Counts the digits after the first decimal point. For example, with 1 decimal
                    ' "12.345" counts 3 and loses 2 characters from the end, leaving "12.3".
                    For intCount = intDecimal + 1 To Len(strText)
                        If IsNumeric(Mid(strText, intCount, 1)) Then
                            intActual += 1
                        End If
                    Next
                End If

                If intActual > mintDecimals Then
                    ' Trims from the end of the string, so the surplus is assumed to be the
                    ' trailing digits.
                    strText = strText.Substring(0, strText.Length - (intActual - mintDecimals))
                End If

            End If

            If mbolAllCaps Then strText = strText.ToUpper()

            mbolPrevalidated = True

            Me.Text = strText

            SelectionStart = intStart

            mbolPrevalidated = False

        End If
        MyBase.OnTextChanged(e)
    End Sub

    ''' <summary>
    ''' The range is checked before Required. A clamp returns False at once, with the clamped,
    ''' formatted value shown and fully selected. For example, with a range of 0 to 100, "150"
    ''' becomes "100" and a message appears. Disabled or read-only boxes skip the checks but are
    ''' still formatted.
    ''' </summary>
    Private Function InternalValidate() As Boolean

        ' Do special validation
        Dim bolOK As Boolean

        bolOK = True
        If Enabled = True And Me.ReadOnly = False Then

            If mbolNumeric = True And mbolEnforceRange = True And Len(Text) > 0 Then
                ' Val reads only a leading numeric prefix, so "12abc" counts as 12 and text with
                ' no leading number counts as 0.
                If Val(Text) < msngMin Then
                    Text = CStr(msngMin)
                    NumberFormat()
                    MsgBox("The minimum value for this field is " & Text & ".", vbInformation, "Invalid Entry")
                    SelectionStart = 0
                    SelectionLength = Text.Length
                    InternalValidate = False
                    Exit Function
                End If

                If Val(Text) > msngMax Then
                    Text = CStr(msngMax)
                    NumberFormat()

                    MsgBox("The maximum value for this field is " & Text & ".", vbInformation, "Invalid Entry")
                    SelectionStart = 0
                    SelectionLength = Text.Length
                    InternalValidate = False
                    Exit Function
                End If
            End If

            ' Text is trimmed first, so whitespace alone counts as missing.
            If mbolRequired = True And Len(Trim(Text)) = 0 Then

                If mbolNumeric = True Then
                    Dim strMsg As String
                    If mintDecimals = 0 Then
                        strMsg = "an integer"
                    Else
                        strMsg = "a number"
                    End If

                    If mbolEnforceRange Then
                        MsgBox("This field requires " & strMsg & " between " & msngMin & " and " & msngMax & ".", vbInformation, "Invalid Entry")
                    Else
                        MsgBox("This field requires " & strMsg & ".", vbInformation, "Invalid Entry")
                    End If

                Else
                    MsgBox("This is a required field.", vbInformation, "Missing Value")
                End If
                SelectionStart = 0
                SelectionLength = Text.Length
                bolOK = False

            End If
        End If

        ' Formatting runs only when validation passed and there is text, so empty optional fields
        ' stay empty.
        If bolOK AndAlso Len(Text) > 0 Then NumberFormat()
        InternalValidate = bolOK

    End Function


End Class
End Namespace
