' Builds attachment filenames from inspection records and runs the start-up licensing flow, with
' helpers that drive the application splash screen from any thread. GetAttachmentFilter reads a
' placeholder pattern from the variable store, fills it from one inspection row and, when given a
' detail ID, one joined detail row, and falls back to "Attachment". LicenseProduct loops over
' validation and the License dialog, hiding, showing or lowering the splash screen around each
' message or dialog and restoring it at the end. IPFType briefly binds the panoramo object to a
' hidden PictureBox to classify a film, and SelectDataFile shows an open dialog and records where
' it was browsing.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports MiviTix

Namespace PT.LorriLia
Partial Public Class RalnoVo
    Inherits System.Windows.Forms.Form

#Region "Local Variables"

#End Region

    ''' <summary>Get the filter pattern for file attachment.</summary>
    Private Function GetAttachmentFilter(ByVal DBPath As String, ByVal Type As InspectionType, ByVal InspectionID As Integer, ByVal DetailID As Integer) As String
        ' Stays empty unless a Select Case branch below sets it, so an inspection type outside
        ' both branches ends up with the default pattern and default formats.
        Dim strPattern As String = ""
        Dim strDateFormat As String = ""
        Dim strTimeFormat As String = ""

        Dim objConnection As OleDb.OleDbConnection = Nothing
        Dim objCommand As OleDb.OleDbCommand = Nothing
        Dim objAdapter As OleDb.OleDbDataAdapter = Nothing
        Dim objData As DataTable = Nothing
        Try

            ' Every early exit returns the generic name "Attachment", so callers always get a
            ' usable base filename and never an empty string or an exception.
            If DBPath.Length <= 0 Then Return "Attachment"
            If Not System.IO.File.Exists(DBPath) Then Return "Attachment"

            If Not [Enum].IsDefined(GetType(InspectionType), Type) Then Return "Attachment"

            If InspectionID <= 0 Then Return "Attachment"

            Select Case Type
                Case InspectionType.Mainline
                    strPattern = VariableData.GetVariable(DBPath, "Attachment Filter")
                    strDateFormat = VariableData.GetVariable(DBPath, "DateFormat")
                    strTimeFormat = VariableData.GetVariable(DBPath, "TimeFormat")
                Case InspectionType.Manhole
                    strPattern = VariableData.GetVariable(DBPath, "MH Attachment Filter")
                    strDateFormat = VariableData.GetVariable(DBPath, "ManholeDateFormat")
                    strTimeFormat = VariableData.GetVariable(DBPath, "ManholeTimeFormat")
            End Select
            ' A configured pattern may be a full path with an extension, so only the bare name is
            ' kept: "C:\Out\{RunID}_{Date}.jpg" becomes "{RunID}_{Date}".
            If strPattern.Length <= 0 Then strPattern = "{Incident Code}@{Footage}" Else strPattern = System.IO.Path.GetFileNameWithoutExtension(strPattern)

            ' With no brace pair there is nothing to substitute, so the literal text is used
            ' without opening the database.
            If Not strPattern.Contains("{") Or Not strPattern.Contains("}") Then Return RemoveInvaildCharacters(strPattern)

            ' Defaults are VB6 format strings, because substitution below goes through VB6.Format.
            If strDateFormat.Length <= 0 Then strDateFormat = "m/d/yyyy"
            If strTimeFormat.Length <= 0 Then strTimeFormat = "h:mm AMPM"

            objConnection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" & DBPath & """;Jet OLEDB:Database Password=YOUR_DB_PASSWORD")
            objConnection.Open()
            objCommand = objConnection.CreateCommand
            ' The same command object is reused for the detail query later, so its parameters are
            ' cleared before that reuse.
            Select Case Type
                Case InspectionType.Mainline
                    objCommand.CommandText = "SELECT * FROM Runs WHERE RunID = ?"
                    objCommand.Parameters.AddWithValue("@RunID", InspectionID)
                Case InspectionType.Manhole
                    objCommand.CommandText = "SELECT * FROM Manholes WHERE MHID = ?"
                    objCommand.Parameters.AddWithValue("@MHID", InspectionID)
            End Select
            ' The adapter keeps this command as its select command, so changing the command's text
            ' and parameters later changes what the second Fill reads.
            objAdapter = New OleDb.OleDbDataAdapter(objCommand)
            objData = New Data.DataTable
            objAdapter.Fill(objData)

            ' Only the first row is used for substitution, so a missing inspection record means no
            ' values and falls back at once.
            If objData.Rows.Count <= 0 Then Return "Attachment"

            ' Placeholders in this pass match inspection column names exactly, e.g. "{RunID}" or a
            ' date column name in braces.
            For Each column As DataColumn In objData.Columns
                If strPattern.Contains("{" & column.ColumnName & "}") Then
                    ' A null or DBNull value removes its placeholder instead of leaving braces
                    ' that would force the fallback later.
                    If objData.Rows(0).Item(column.ColumnName) IsNot Nothing AndAlso Not objData.Rows(0).Item(column.ColumnName).Equals(DBNull.Value) Then
                        ' Only DateTime columns are formatted; those whose name contains "TIME" in
                        ' any case use the time format, all others the date format.
                        If column.DataType.Equals(GetType(System.DateTime)) Then
                            If column.ColumnName.ToUpper.Contains("TIME") Then
                                strPattern = strPattern.Replace("{" & column.ColumnName & "}", VB6.Format(objData.Rows(0).Item(column.ColumnName).ToString, strTimeFormat))
                            Else
                                strPattern = strPattern.Replace("{" & column.ColumnName & "}", VB6.Format(objData.Rows(0).Item(column.ColumnName).ToString, strDateFormat))
                            End If
                        Else
                            strPattern = strPattern.Replace("{" & column.ColumnName & "}", objData.Rows(0).Item(column.ColumnName).ToString)
                        End If
                    Else
                        strPattern = strPattern.Replace("{" & column.ColumnName & "}", "")
                    End If
                End If
            Next

            ' Without a detail ID, any brace still present means a placeholder had no matching
            ' column, so the whole result is rejected rather than kept partly filled.
            If DetailID <= 0 Then
                If strPattern.Contains("{") And strPattern.Contains("}") Then Return "Attachment" Else Return RemoveInvaildCharacters(strPattern)
            End If

            objCommand.Parameters.Clear()
            ' Joins the detail to its condition code and that code's category so one row carries
            ' every value the detail placeholders can name.
            objCommand.CommandText = "SELECT * FROM Details, ConditionCodes, ConditionCategories WHERE Details.DetailID = ? AND ConditionCodes.ConditionCode = Details.ConditionCode AND ConditionCategories.ConditionCategory = ConditionCodes.ConditionCategory;"
            objCommand.Parameters.AddWithValue("@DetailID", DetailID)
            ' The first table is disposed and replaced so the second Fill starts from a table with
            ' no columns left over from the inspection query.
            objData.Dispose()
            objData = New Data.DataTable
            objAdapter.Fill(objData)

            If objData.Rows.Count <= 0 Then Return "Attachment"

            For Each column As DataColumn In objData.Columns
                Dim strColumn As String = ""
                ' Joined tables may share column names, so both plain and table-qualified forms
                ' are mapped onto one friendly placeholder name; unmapped columns keep their own
                ' name.
                Select Case column.ColumnName.ToUpper
                    Case "CONDITIONCODES.CONDITIONCODE", "CONDITIONCODE", "DETAILS.CONDITIONCODE"
                        strColumn = "Incident Code"
                    Case "DETAILS.FOOTAGE", "FOOTAGE"
                        strColumn = "Footage"
                    Case "CONDITIONCODES.DESCRIPTION", "DESCRIPTION"
                        strColumn = "Incident Description"
                    Case "DETAILS.POSITION_FROM", "POSITION_FROM", "POSITION_TO", "DETAILS.POSITION_TO"
                        strColumn = "Position"
                    Case "CONDITIONCATEGORIES.CONDITIONCATEGORY", "CONDITIONCATEGORY"
                        strColumn = "Incident Category"
                    Case "DETAILS.CONNECTION_ADDRESS", "CONNECTION_ADDRESS"
                        strColumn = "Connection Address"
                    Case "DETAILS.JOINT_NUMBER", "JOINT_NUMBER"
                        strColumn = "Joint Number"
                    Case "DETAILS.GROUT_VOLUME", "GROUT_VOLUME"
                        strColumn = "Grout Volume"
                    Case "DETAILS.SEVERITY", "SEVERITY"
                        strColumn = "Severity"
                    Case "DETAILS.VIDEOFRAMENUMBER", "VIDEOFRAMENUMBER", "FRAMEID"
                        strColumn = "Frame"
                    Case "DETAILS.MODIFIERCODE", "MODIFIERCODE"
                        strColumn = "Incident Modifier"
                    Case "CONTINUOUS", "DETAILS.CONTINUOUS"
                        strColumn = "Continuous Defect"
                    Case "DIMENSION1", "DETAILS.DIMENSION1"
                        strColumn = "Dimension 1"
                    Case "DIMENSION2", "DETAILS.DIMENSION2"
                        strColumn = "Dimension 2"
                    Case "PERCENTAGE", "DETAILS.PERCENTAGE"
                        strColumn = "Percentage"
                    Case "INTRUSION", "DETAILS.INTRUSION"
                        strColumn = "Intrusion"
                    Case "PASS_FAIL", "DETAILS.PASS_FAIL"
                        strColumn = "Joint Pass/Fail"
                    Case Else
                        strColumn = column.ColumnName
                End Select

                ' Each friendly name is looked for as "{name}" in the pattern left over from the
                ' inspection pass.
                If strPattern.Contains("{" & strColumn & "}") Then
                    ' Position_From and Position_To both map here, so the first of them reached
                    ' fills the placeholder from both columns and the second finds nothing left to
                    ' replace.
                    If strColumn = "Position" Then
                        Dim strReturn As String
                        strReturn = ""
                        ' Example: From 3 and To 5 give "3 to 5"; only From 3 gives "3 o'clock";
                        ' only To 5 gives "5 o'clock"; neither gives an empty string.
                        If objData.Rows(0).Item("Position_From") IsNot Nothing AndAlso Not objData.Rows(0).Item("Position_From").Equals(DBNull.Value) Then
                            strReturn = objData.Rows(0).Item("Position_From").ToString
                        End If
                        If objData.Rows(0).Item("Position_To") IsNot Nothing AndAlso Not objData.Rows(0).Item("Position_To").Equals(DBNull.Value) Then
                            If strReturn.Length > 0 Then
                                strReturn = strReturn & " to " & objData.Rows(0).Item("Position_To").ToString
                            Else
                                strReturn = objData.Rows(0).Item("Position_To").ToString & " o'clock"
                            End If
                        Else
                            If strReturn.Length > 0 Then strReturn = strReturn & " o'clock"
                        End If
                        strPattern = strPattern.Replace("{" & strColumn & "}", strReturn)
                    ElseIf strColumn = "Frame" Then
                        ' The frame placeholder is always replaced with "0", whatever the row
                        ' holds.
                        strPattern = strPattern.Replace("{" & strColumn & "}", "0")
                    Else
                        ' Other columns substitute their text, or an empty string when null, just
                        ' as in the inspection pass.
                        If objData.Rows(0).Item(column.ColumnName) IsNot Nothing AndAlso Not objData.Rows(0).Item(column.ColumnName).Equals(DBNull.Value) Then
                            strPattern = strPattern.Replace("{" & strColumn & "}", objData.Rows(0).Item(column.ColumnName).ToString)
                        Else
                            strPattern = strPattern.Replace("{" & strColumn & "}", "")
                        End If
                    End If
                End If

            Next

            If strPattern.Contains("{") And strPattern.Contains("}") Then Return "Attachment" Else Return RemoveInvaildCharacters(strPattern)

        Catch ex As Exception
            ' Any failure, including a failed open or query, is reported to the user and still
            ' yields the generic name.
            MessageBox.Show("Error getting the attachment filter filename." & Chr(13) & Chr(10) & ex.ToString, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Return "Attachment"
        Finally
            ' Resources are released in reverse order of creation, and the connection is closed
            ' only if it reached the open state.
            If objData IsNot Nothing Then objData.Dispose()
            objData = Nothing
            If objAdapter IsNot Nothing Then objAdapter.Dispose()
            objAdapter = Nothing
            If objCommand IsNot Nothing Then objCommand.Dispose()
            objCommand = Nothing
            If objConnection IsNot Nothing Then
                If objConnection.State = ConnectionState.Open Then objConnection.Close()
                objConnection.Dispose()
            End If
            objConnection = Nothing
        End Try
    End Function

    Private Sub SplashScreenShow()
        Try
            ' The splash screen may run on its own UI thread, so the call is posted to that thread
            ' when needed.
            If My.Application.SplashScreen.InvokeRequired Then
                Dim mi As System.Reflection.MethodInfo = GetType(Form).GetMethod("Show", System.Type.EmptyTypes)
                ' Binding the instance method Show with no target gives an open delegate whose
                ' single Form argument becomes the instance it is called on.
                Dim MethodDelegate As System.Action(Of Form) = DirectCast([Delegate].CreateDelegate(GetType(System.Action(Of Form)), Nothing, mi), Action(Of Form))
                ' BeginInvoke queues the call and returns at once, so the splash screen may not be
                ' visible yet when this method returns.
                My.Application.SplashScreen.BeginInvoke(MethodDelegate, My.Application.SplashScreen)
            Else
                My.Application.SplashScreen.Show()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SplashScreenHide()
        ' Make sure that the form was loaded before trying to hide it so
        ' that it won't show up again.
        Dim handle As IntPtr

        Try
            ' Reading Handle forces the window handle to be created, so the hide below acts on a
            ' real window.
            If Not My.Application.SplashScreen.IsHandleCreated Then
                handle = My.Application.SplashScreen.Handle
            End If

            If My.Application.SplashScreen.InvokeRequired Then
                ' Form has one parameterless Hide, so looking it up by name alone is unambiguous,
                ' unlike Show, which needs the empty type list.
                Dim mi As System.Reflection.MethodInfo = GetType(Form).GetMethod("Hide")
                Dim MethodDelegate As System.Action(Of Form) = DirectCast([Delegate].CreateDelegate(GetType(Action(Of Form)), Nothing, mi), Action(Of Form))
                My.Application.SplashScreen.BeginInvoke(MethodDelegate, My.Application.SplashScreen)
            Else
                My.Application.SplashScreen.Hide()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SplashScreenTopMost(ByVal value As Boolean)
        Try
            If My.Application.SplashScreen.InvokeRequired Then
                Dim mi As System.Reflection.PropertyInfo = GetType(Form).GetProperty("TopMost")
                ' The property setter is bound the same way, as an open delegate taking the form
                ' and the new value.
                Dim MethodDelegate As System.Action(Of Form, Boolean) = DirectCast([Delegate].CreateDelegate(GetType(Action(Of Form, Boolean)), Nothing, mi.GetSetMethod), Action(Of Form, Boolean))
                My.Application.SplashScreen.BeginInvoke(MethodDelegate, My.Application.SplashScreen, value)
            Else
                My.Application.SplashScreen.TopMost = value
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>Show the license dialog.</summary>
    Private Function LicenseProduct(ByRef Modules As Integer, ByVal EnableChangeProduct As Boolean) As Boolean
        ' Starts false, so any Exit While before a successful check returns False.
        Dim bolLicensed As Boolean
        ' Filled by reference by the validation calls and handed back through Modules; -1 remains
        ' if no call sets it.
        Dim intModules As Integer
        Dim strSerialNumber As String

        ' One License dialog is created and reused on every pass of the loop.
        Dim objLicense As License = Nothing

        bolLicensed = False
        intModules = -1
        strSerialNumber = ""

        ' Records whether the splash screen was lowered, so Finally restores it on every exit
        ' path, including exceptions.
        Dim bolTopMost As Boolean = True

        Try
            objLicense = New License
            objLicense.EnableChangeProduct = EnableChangeProduct

            ' Each pass validates again, so a successful activation in one pass is confirmed by
            ' the validation call at the top of the next pass.
            While Not bolLicensed

                ' Each refusal hides the splash screen so the message box is not covered, then
                ' shows it again before leaving the loop.
                If Common.IsWindows8() AndAlso Not Common.IsAdmin() Then
                    SplashScreenHide()
                    MessageBox.Show("Running RalnoVo under Windows 8 requires administrator privileges.  Right-Click the program and select ""Run As Administrator"".", "Administrator Required", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    SplashScreenShow()
                    Exit While
                End If

                ' The one-letter activation type comes from the licensed-product setting: "M" or
                ' "D" for two products, "I" for all others.
                Dim strActivation_Type As String
                strActivation_Type = "I"
                If My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                    strActivation_Type = "M"
                ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                    strActivation_Type = "D"
                End If
                ' GenFuncs chooses which validation and activation pair is used; the same choice
                ' is repeated for activation further down.
                If GenFuncs.Version6OrLaterLicensing() Then
                    bolLicensed = ElraVik.CodeValidate.IsLicensedv6(strActivation_Type, intModules, strSerialNumber, "07D4-7719")
                Else
                    bolLicensed = ElraVik.CodeValidate.IsLicensed(strActivation_Type, intModules, strSerialNumber, "07D4-7719")
                End If

                If bolLicensed Then
                    Exit While
                End If

                Dim intLicenseCode2 As Integer
                intLicenseCode2 = 0
                ' The reason code from this check is shown to the user and is also printed in the
                ' next message, where it is still 0 if this check passed.
                If Not ElraVik.CodeValidate.IsAbleToLicense(intLicenseCode2, "07D4-7719") Then
                    SplashScreenHide()
                    MessageBox.Show("License activation requires administrator privileges.  Once the application is activated, the application may run with standard user privileges." & vbCrLf & "License Code: " & intLicenseCode2, "Administrator Required", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    SplashScreenShow()
                    Exit While
                End If

                If Not Common.IsAdmin() Then
                    SplashScreenHide()
                    MessageBox.Show("License activation requires administrator privileges.  Right-Click the program and select ""Run As Administrator"".  Once the application is activated, the application may run with standard user privileges." & vbCrLf & "License Code: " & intLicenseCode2, "Administrator Required", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    SplashScreenShow()
                    Exit While
                End If

                ' Activation needs the serial number returned by validation; without one the
                ' dialog cannot be filled, so the loop ends unlicensed.
                If strSerialNumber.Length <= 0 Then Exit While

                objLicense.txtSerialNumber.Text = strSerialNumber

                ' The splash screen is lowered before the modal dialog so it cannot sit on top of
                ' it.
                bolTopMost = False
                SplashScreenTopMost(False)

                ' Mono's ShowDialog keeps the last result, so a dialog shown again and closed from its
                ' title bar would hand back the previous OK.
                objLicense.DialogResult = Windows.Forms.DialogResult.None
                ' Closing or cancelling the dialog ends the loop with the result still false.
                If objLicense.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit While

                Dim strError_Code_3 As String

                If GenFuncs.Version6OrLaterLicensing() Then
                    strError_Code_3 = ""
                    ' The result of activation is not read here; the next pass's validation
                    ' decides whether the product is now licensed.
                    ElraVik.CodeValidate.LicenseProductv6(strActivation_Type, strSerialNumber, objLicense.ActivationCode, intModules, strError_Code_3, "07D4-7719")
                Else
                    strError_Code_3 = ""
                    ElraVik.CodeValidate.LicenseProduct(strActivation_Type, strSerialNumber, objLicense.ActivationCode, intModules, strError_Code_3, "07D4-7719")
                End If
            End While


            ' Modules is written only at the end, so the caller's variable changes only once the
            ' outcome is known.
            Modules = intModules
            Return bolLicensed

        Catch ex As Exception
            ' An exception reports no modules and no license.
            Modules = -1
            Return False
        Finally
            ' Restores topmost only if it was actually lowered.
            If Not bolTopMost Then SplashScreenTopMost(True)
            If objLicense IsNot Nothing Then objLicense.Dispose()
            objLicense = Nothing
        End Try
    End Function

    ''' <summary>Check if the IPF file is mainline/manhole inspection.</summary>
    Private Function IPFType(ByVal IPFPath As String, ByRef IsMainline As Boolean, ByRef IsManhole As Boolean) As Boolean
        ' Stays false unless ShowPanoramo succeeds; it is the function's return value.
        Dim bolPanorama As Boolean
        Dim picCanvas As PictureBox = Nothing

        bolPanorama = False

        Try
            ' The panoramo object is created on demand; if it still cannot be created, the
            ' component is treated as missing.
            If mobjPanorama Is Nothing Then Call CreatePanoramoObjects(mbolBiDirectionalMode)
            If mobjPanorama Is Nothing Then
                MessageBox.Show("MIRAVEL panoramo is not installed properly.", "Unable to Open Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            ' A hidden PictureBox supplies a temporary owner window handle, so the film can be
            ' opened without using a visible control.
            picCanvas = New PictureBox
            Me.Controls.Add(picCanvas)
            picCanvas.Visible = False

            ' Both owner handles are set because the mode chosen below uses only one of them.
            mobjPanorama.ReadableOwner = CInt(picCanvas.Handle)
            mobjPanorama.ReadOnlyOwner = CInt(picCanvas.Handle)

            mobjPanorama.PanoramoPath = IPFPath

            ' The initialization matches the mode the objects were created for with
            ' mbolBiDirectionalMode.
            If mbolBiDirectionalMode Then
                mobjPanorama.InitializeReadable()
            Else
                mobjPanorama.InitializeReadOnly()
            End If
            If mbol3DMode Then mobjPanorama.Initialize3D("YOUR-3D-LICENSE-KEY")

            ' Its result becomes the return value; the classification below runs whatever that
            ' result is.
            bolPanorama = mobjPanorama.ShowPanoramo()

            tsb3DMeasure.Enabled = mbol3DMode 'You may not be able to measure the 3D view at that moment,
            'but you should be able to measure at least once when you're in 3D mode.
            If mbol3DMode Then mobjPanorama.Measure3D()

            ' A point cloud marks the film as a manhole inspection, and anything else as mainline,
            ' so exactly one output is true.
            tsbShowPointCloud.Enabled = mobjPanorama.HasPointCloud
            IsManhole = mobjPanorama.HasPointCloud
            IsMainline = Not IsManhole

            ' CreatePanoramoObjects is called again after probing, on both the success and the
            ' failure path.
            Call CreatePanoramoObjects(mbolBiDirectionalMode)

            Return bolPanorama

        Catch ex As Exception
            Call CreatePanoramoObjects(mbolBiDirectionalMode)
            Return False
        Finally
            ' Disposing the PictureBox also removes it from the form's Controls collection.
            If picCanvas IsNot Nothing Then picCanvas.Dispose()
            picCanvas = Nothing
        End Try
    End Function

    ''' <summary>Show the open file dialog.</summary>
    ''' <param name="OmitMSAccess">If true search only for *.txt files.</param>
    ''' <returns>Filename.</returns>
    Private Function SelectDataFile(Optional ByVal OmitMSAccess As Boolean = False) As String
        Dim diagOpen As System.Windows.Forms.OpenFileDialog = Nothing

        Try
            diagOpen = New System.Windows.Forms.OpenFileDialog
            With diagOpen
                .AddExtension = False
                .CheckFileExists = True
                .FileName = ""
                ' The licensed-product setting chooses between database and header-text files and
                ' panoramo films.
                If My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                    If OmitMSAccess Then
                        .Filter = "Header Text File (*.txt)|*.txt"
                    Else
                        .Filter = "MSAccess Database (*.mdb)|*.mdb|Header Text File (*.txt)|*.txt"
                    End If
                    .Title = "Select Data File"
                Else
                    .Filter = "Panoramo Film (*.ipf)|*.ipf"
                    .Title = "Select IPF File"
                End If
                .FilterIndex = 0
                ' A missing setting is stored as an empty string, which leaves the dialog's start
                ' folder unset.
                If My.Settings.IPFOpenLastDirectory Is Nothing Then
                    My.Settings.IPFOpenLastDirectory = ""
                    My.Settings.Save()
                End If
                .InitialDirectory = My.Settings.IPFOpenLastDirectory
                .Multiselect = False
                If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                    Try
                        ' Remembers the parent of the file's folder: picking
                        ' "D:\Jobs\Job1\film.ipf" stores "D:\Jobs", so sibling job folders are one
                        ' step away next time.
                        If System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(.FileName)) IsNot Nothing Then
                            My.Settings.IPFOpenLastDirectory = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(.FileName))
                            My.Settings.Save()
                        End If
                    Catch ex As Exception

                    End Try
                    Return .FileName
                Else
                    ' An empty string means the user cancelled, which callers must treat as no
                    ' selection.
                    Return ""
                End If
            End With
        Catch ex As Exception
            ' The error text names the file kind to match the filter that was shown.
            If My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                MessageBox.Show("Error selecting a data file." & Chr(13) & Chr(10) & ex.ToString, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Else
                MessageBox.Show("Error selecting an IPF file." & Chr(13) & Chr(10) & ex.ToString, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End If
            Return ""
        Finally
            If diagOpen IsNot Nothing Then diagOpen.Dispose()
            diagOpen = Nothing
        End Try
    End Function

End Class
End Namespace
