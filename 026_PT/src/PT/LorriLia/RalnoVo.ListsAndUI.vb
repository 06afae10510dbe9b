' Loads inspection data from the database behind ctlHeaderInfo into the form's lists, empties a
' database file, and keeps menus, toolbar buttons and panels in step with the licensed product and
' the form's flags. SetInletOutletList and SetIncidentList each open their own connection, fill a
' DataTable and bind it to a list; the inlet/outlet list then feeds the position control row by
' row. RegulateUI reads mbolMACP, mbolNeedIPF, mbolBiDirectionalMode, mbolAbandonableInspection,
' the viewer objects and ctlHeaderInfo.ConnData, so it has to run again after any of them change.
' The rest maps the video frame to navigation items and back, and keeps picPanomorph at a fixed
' aspect ratio when its panel resizes.
Imports System.IO
Imports OleDb
Imports PT
Imports PT.LorriLia.MacpCS
Imports PT.LorriLia.Printing
Imports PT.Media
Imports PT.Media.Geometry
Imports PT.Security
Imports PT.Common.PrintOptions
Imports PT.Common.Enums
Imports PTHeaderOCX
Namespace PT.LorriLia
Partial Public Class RalnoVo
    Inherits System.Windows.Forms.Form

#Region "Form Control Methods"

    ''' <summary>
    ''' Rebuilds the inlet/outlet grid and the position control for the current manhole run, and
    ''' leaves both empty when there is no connection, no run or a non-manhole inspection.
    ''' </summary>
    Private Sub SetInletOutletList()
        Dim dbCon As OleDbConnection = Nothing
        Dim dncmdLoad As OleDbCommand = Nothing
        Dim dndtaList As OleDbDataAdapter = Nothing
        Dim dntblList As DataTable = Nothing

        Dim sTmpPosField As String = ""
        Dim sTmpOutgoingField As String = ""

        Try
            ' Both views are cleared before the guards, so an early exit leaves them empty rather
            ' than showing the previous run's rows.
            lvwInletOutlets.DataSource = Nothing
            lvwInletOutlets.ClearFields()
            ctlInletOutletPosition.Clear()
            ctlInletOutletPosition.DataLineClear()
            ctlInletOutletPosition.Refresh()
            If ctlHeaderInfo.ConnData Is Nothing Then Exit Sub
            If ctlHeaderInfo.Runs Is Nothing Then Exit Sub
            ' A RunID of zero or less counts as no run, and nothing is queried.
            If ctlHeaderInfo.Runs.RunID <= 0 Then Exit Sub

            If ctlHeaderInfo.InspectionType <> enuInspectionType.Manhole Then Exit Sub

            dbCon = New OleDbConnection(ctlHeaderInfo.ConnData.ConnectionString)
            dbCon.Open()
            dncmdLoad = dbCon.CreateCommand

            ' Only the Manhole case can be reached here because the guard above has already left
            ' for every other type.
            Select Case ctlHeaderInfo.InspectionType
                Case enuInspectionType.Manhole
                    dncmdLoad.CommandText = "SELECT * FROM MHRuns WHERE MHID = ?"
                    dncmdLoad.Parameters.AddWithValue("@MHID", ctlHeaderInfo.Runs.RunID)
            End Select

            dndtaList = New OleDbDataAdapter(dncmdLoad)
            dntblList = New DataTable

            ' Fill opens and closes nothing itself here because dbCon is already open, and the
            ' connection is released in Finally.
            dndtaList.Fill(dntblList)

            'Rename columns
            lvwInletOutlets.DataSource = dntblList
            Dim c1dcTempCol As C1.Win.C1List.C1DataColumn
            ' Underscores in the captions become spaces, so a column named Pipe_Size is shown as
            ' "Pipe Size"; DataField keeps the real name.
            For Each c1dcTempCol In lvwInletOutlets.Columns
                c1dcTempCol.Caption = c1dcTempCol.Caption.Replace("_", " ")
            Next
            dntblList = Nothing

            ' The position and outgoing field names come from stored variables, and an empty value
            ' falls back to "Position" and "Outgoing".
            sTmpPosField = VariableData.GetVariable(ctlHeaderInfo.DBPath, "MHRuns_Position")
            sTmpOutgoingField = VariableData.GetVariable(ctlHeaderInfo.DBPath, "MHRuns_Outgoing")

            If sTmpPosField.Length <= 0 Then sTmpPosField = "Position"
            If sTmpOutgoingField.Length <= 0 Then sTmpOutgoingField = "Outgoing"

            ctlInletOutletPosition.Clear()
            ctlInletOutletPosition.DataLineClear()

            Dim bolTmpGotIt As Boolean = False
            ' A missing column may make the Columns lookup throw, so that case is caught and
            ' treated the same as a Nothing result, which skips the loop.
            Try
                If (Not lvwInletOutlets.Columns.Item(sTmpPosField) Is Nothing And _
                    Not lvwInletOutlets.Columns.Item(sTmpOutgoingField) Is Nothing) Then bolTmpGotIt = True
            Catch ex As Exception
                bolTmpGotIt = False
            End Try
            If bolTmpGotIt Then

                'Iterate through listview, add each line so gets added to control
                Dim i As Integer
                Dim bolTmpOut As Boolean
                Dim iTmpPos As Integer
                ' Each grid row is labelled by its index, so row 0 is "A" and row 2 is "C",
                ' whether or not earlier rows were skipped.
                For i = 0 To lvwInletOutlets.ListCount - 1
                    bolTmpOut = False
                    iTmpPos = -1
                    ' On failure TryParse sets iTmpPos to 0 and bolTmpOut to False, so a blank or
                    ' non-numeric position is skipped below and only "True" or "False" text sets
                    ' the outgoing flag.
                    Integer.TryParse(lvwInletOutlets.Columns.Item(sTmpPosField).CellText(i), iTmpPos)
                    Boolean.TryParse(lvwInletOutlets.Columns.Item(sTmpOutgoingField).CellText(i), bolTmpOut)

                    ' Only positive positions are drawn, so a row with position 0 keeps its letter
                    ' but adds no line.
                    If iTmpPos > 0 Then
                        'Add to control
                        ctlInletOutletPosition.DataLineAdd(iTmpPos, Chr(i + Asc("A")), bolTmpOut)
                    End If
                Next
            End If

            ctlInletOutletPosition.Refresh()

        Catch ex As Exception
            ' The full exception text is shown, and the grid keeps whatever was bound before the
            ' failure.
            MessageBox.Show("Error setting inlet/outlet list data." & vbNewLine & ex.ToString, _
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' Finally disposes the adapter, then the command, then closes and disposes the
            ' connection, and runs after the early Exit Sub guards as well.
            dntblList = Nothing

            If dndtaList IsNot Nothing Then dndtaList.Dispose()
            dndtaList = Nothing
            If dncmdLoad IsNot Nothing Then dncmdLoad.Dispose()
            dncmdLoad = Nothing

            If dbCon IsNot Nothing Then
                If dbCon.State = ConnectionState.Open Then dbCon.Close()
                dbCon.Dispose()
            End If
            dbCon = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Binds lvwDetails to the Details rows of the current run, for mainline or manhole inspections
    ''' only.
    ''' </summary>
    Private Sub SetIncidentList()
        Dim dbCon As OleDbConnection = Nothing
        Dim dncmdLoad As OleDbCommand = Nothing
        Dim dndtaList As OleDbDataAdapter = Nothing
        Dim dntblList As DataTable = Nothing
        Try
            lvwDetails.DataSource = Nothing  'do this instead of Clear, and properties used below, so settings are maintained
            If ctlHeaderInfo.ConnData Is Nothing Then Exit Sub
            If ctlHeaderInfo.Runs Is Nothing Then Exit Sub
            If ctlHeaderInfo.Runs.RunID <= 0 Then Exit Sub

            ' Any type other than Mainline or Manhole leaves the list unbound after the reset
            ' above.
            If ctlHeaderInfo.InspectionType <> enuInspectionType.Mainline And ctlHeaderInfo.InspectionType <> enuInspectionType.Manhole Then Exit Sub

            dbCon = New OleDbConnection(ctlHeaderInfo.ConnData.ConnectionString)
            dbCon.Open()
            dncmdLoad = dbCon.CreateCommand

            'Only Manholes and Mainlines are handled
            Select Case ctlHeaderInfo.InspectionType
                ' Both cases pass the same ctlHeaderInfo.Runs.RunID; a mainline matches it against
                ' the RunID column and a manhole matches it against MHID.
                Case enuInspectionType.Mainline
                    dncmdLoad.CommandText = "SELECT * FROM Details WHERE RunID = ?"
                    dncmdLoad.Parameters.AddWithValue("@RunID", ctlHeaderInfo.Runs.RunID)
                Case enuInspectionType.Manhole
                    dncmdLoad.CommandText = "SELECT * FROM Details WHERE MHID = ?"
                    dncmdLoad.Parameters.AddWithValue("@MHID", ctlHeaderInfo.Runs.RunID)
            End Select

            dndtaList = New OleDbDataAdapter(dncmdLoad)
            dntblList = New DataTable

            dndtaList.Fill(dntblList)

            lvwDetails.DataSource = dntblList
            dntblList = Nothing
        Catch ex As Exception
            MessageBox.Show("Error setting incident list data." & vbNewLine & ex.ToString, _
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            dntblList = Nothing

            If dndtaList IsNot Nothing Then dndtaList.Dispose()
            dndtaList = Nothing
            If dncmdLoad IsNot Nothing Then dncmdLoad.Dispose()
            dncmdLoad = Nothing

            If dbCon IsNot Nothing Then
                If dbCon.State = ConnectionState.Open Then dbCon.Close()
                dbCon.Dispose()
            End If
            dbCon = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Empties the inspection tables of the database file at DBPath inside one transaction, so
    ''' either every table is emptied or none is.
    ''' </summary>
    Private Sub ClearDataFromDB(ByVal DBPath As String)
        Dim dbCon As OleDbConnection = Nothing
        Dim dncmdDelete As OleDbCommand = Nothing
        Dim dntrnDelete As OleDbTransaction = Nothing

        Try
            ' An empty path goes straight to Finally and a missing file leaves the method; in both
            ' cases nothing has been opened yet.
            If DBPath.Length <= 0 Then Exit Try
            If Not File.Exists(DBPath) Then Exit Sub

            dbCon = New OleDbConnection(String.Concat("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""", DBPath, """;Jet OLEDB:Database Password=<DATABASE_PASSWORD>"))
            dbCon.Open()
            dncmdDelete = dbCon.CreateCommand
            ' One command object is reused for every DELETE, and each statement is enlisted in the
            ' transaction through its Transaction property.
            dntrnDelete = dbCon.BeginTransaction
            dncmdDelete.Transaction = dntrnDelete

            ' Tables are emptied in this order: Attachments, Details, MHRuns, Runs, Manholes, then
            ' Connections.
            dncmdDelete.CommandText = "DELETE FROM Attachments"
            dncmdDelete.ExecuteNonQuery()

            dncmdDelete.CommandText = "DELETE FROM Details"
            dncmdDelete.ExecuteNonQuery()

            dncmdDelete.CommandText = "DELETE FROM MHRuns"
            dncmdDelete.ExecuteNonQuery()

            dncmdDelete.CommandText = "DELETE FROM Runs"
            dncmdDelete.ExecuteNonQuery()

            dncmdDelete.CommandText = "DELETE FROM Manholes"
            dncmdDelete.ExecuteNonQuery()

            dncmdDelete.CommandText = "DELETE FROM Connections"
            dncmdDelete.ExecuteNonQuery()

            dntrnDelete.Commit()

        Catch ex As Exception
            ' A failed DELETE or commit rolls back every earlier DELETE in this call, and the
            ' error is not reported to the caller.
            If Not dntrnDelete Is Nothing Then dntrnDelete.Rollback()

        Finally
            If Not dntrnDelete Is Nothing Then dntrnDelete.Dispose()
            dntrnDelete = Nothing
            If Not dncmdDelete Is Nothing Then dncmdDelete.Dispose()
            dncmdDelete = Nothing

            If Not dbCon Is Nothing Then
                If dbCon.State = ConnectionState.Open Then dbCon.Close()
                dbCon.Dispose()
            End If
            dbCon = Nothing
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' The method first disables and hides, then turns things back on per product, so a control
    ''' that no branch sets keeps the value from the last call. Any exception is swallowed, which
    ''' leaves every control after the failing step as it was before.
    ''' </summary>
    Private Sub RegulateUI()
        'Desc     :This is used to enable / disable menu and toolbar buttons based on the current status of the application.

        Try
            'Default to disabling almost everything
            mnuFileMainline.Enabled = False
            tsbNewMainline.Enabled = False
            mnuFileManhole.Enabled = False
            tsbNewManhole.Enabled = False

            'Do this shows/hides only, enabling handled below
            MacpHeader.Visible = False
            ctlHeaderInfo.Visible = False
            ctlDetail.Visible = False

            ' Each product branch does something only when its own viewer object (mobjPanorama,
            ' mobjPanomorph or mobjDigiSewer) exists.
            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
                If mobjPanorama Is Nothing Then
                    'Leave everything disabled except for the filename display labels
                Else
                    ' MIRAVEL in bidirectional mode needs ReadOnlyAvailable. Otherwise it needs
                    ' ReadableAvailable. If the flag does not match, both menus stay disabled.
                    If (mbolBiDirectionalMode And mobjPanorama.ReadOnlyAvailable) _
                        Or (Not mbolBiDirectionalMode And mobjPanorama.ReadableAvailable) Then
                        'New inspections are allowed if we're in Bi-Directional mode, or playback in the other direction is allowed
                        If mnuFileMainline.DropDownItems Is Nothing OrElse mnuFileMainline.DropDownItems.Count <= 0 Then
                            ' A New Mainline or New Manhole entry is enabled only when its menu
                            ' has at least one drop-down item, and the toolbar button follows the
                            ' menu.
                            mnuFileMainline.Enabled = False
                            tsbNewMainline.Enabled = False
                        Else
                            mnuFileMainline.Enabled = True
                            tsbNewMainline.Enabled = True
                        End If
                        If mnuFileManhole.DropDownItems Is Nothing OrElse mnuFileManhole.DropDownItems.Count <= 0 Then
                            mnuFileManhole.Enabled = False
                            tsbNewManhole.Enabled = False
                        Else
                            mnuFileManhole.Enabled = True
                            tsbNewManhole.Enabled = True
                        End If
                    End If
                End If
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                ' For the product using mobjPanomorph, the new-inspection menus depend only on
                ' their drop-down items, with no direction check.
                If mobjPanomorph Is Nothing Then
                    'Leave everything disabled except for the filename display labels
                Else
                    If mnuFileMainline.DropDownItems Is Nothing OrElse mnuFileMainline.DropDownItems.Count <= 0 Then
                        mnuFileMainline.Enabled = False
                        tsbNewMainline.Enabled = False
                    Else
                        mnuFileMainline.Enabled = True
                        tsbNewMainline.Enabled = True
                    End If
                    If mnuFileManhole.DropDownItems Is Nothing OrElse mnuFileManhole.DropDownItems.Count <= 0 Then
                        mnuFileManhole.Enabled = False
                        tsbNewManhole.Enabled = False
                    Else
                        mnuFileManhole.Enabled = True
                        tsbNewManhole.Enabled = True
                    End If
                End If
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                ' For the product using mobjDigiSewer, the same drop-down item rule applies to the
                ' two new-inspection menus.
                If mobjDigiSewer Is Nothing Then
                    'Leave everything disabled except for the filename display labels
                Else
                    'enable only mainline and manhole
                    If mnuFileMainline.DropDownItems Is Nothing OrElse mnuFileMainline.DropDownItems.Count <= 0 Then
                        mnuFileMainline.Enabled = False
                        tsbNewMainline.Enabled = False
                    Else
                        mnuFileMainline.Enabled = True
                        tsbNewMainline.Enabled = True
                    End If
                    If mnuFileManhole.DropDownItems Is Nothing OrElse mnuFileManhole.DropDownItems.Count <= 0 Then
                        mnuFileManhole.Enabled = False
                        tsbNewManhole.Enabled = False
                    Else
                        mnuFileManhole.Enabled = True
                        tsbNewManhole.Enabled = True
                    End If
                End If
            End If

            ' The label is shown only when it has text.
            lblPanoramo1.Visible = lblPanoramo1.Text.Length > 0

            ' With a connection, exactly one of the two headers shows: MacpHeader when mbolMACP is
            ' True and ctlHeaderInfo otherwise. Without a connection, neither shows.
            ctlHeaderInfo.Visible = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolMACP
            MacpHeader.Visible = ctlHeaderInfo.ConnData IsNot Nothing And mbolMACP
            ctlDetail.Visible = ctlHeaderInfo.ConnData IsNot Nothing

            'Enabled handled inside this If
            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL _
                Or My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                ' The scanner launch needs both an open connection and mbolNeedIPF, which is the
                ' reverse of most tools below that need mbolNeedIPF to be False.
                mnuFileLaunchMIRAVELScanner.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And mbolNeedIPF
                tsbLaunchScanner.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And mbolNeedIPF
            End If

            tsbSave.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
            mnuFileSave.Enabled = ctlHeaderInfo.ConnData IsNot Nothing

            ' The component snapshot button needs the viewer object of the licensed product;
            ' bolTmpEnable then differs per product, and the mobjDigiSewer product always gets
            ' False.
            If (My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL AndAlso Not mobjPanorama Is Nothing) _
                OrElse (My.Settings.LicensedProduct = My.MySettings.Products.Aries AndAlso Not mobjPanomorph Is Nothing) _
                OrElse (My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer AndAlso Not mobjDigiSewer Is Nothing) Then
                Dim bolTmpEnable As Boolean = False

                If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
                    bolTmpEnable = mbolBiDirectionalMode And ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF
                ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                    bolTmpEnable = ctlHeaderInfo.ConnData IsNot Nothing
                ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                    bolTmpEnable = False
                End If

                ' The snapshot button is visible only for manhole inspections, and is hidden and
                ' disabled for every other type.
                If ctlHeaderInfo.InspectionType = enuInspectionType.Manhole Then
                    tsbComponentSnapshot.Visible = True
                    tsbComponentSnapshot.Enabled = bolTmpEnable
                Else
                    tsbComponentSnapshot.Visible = False
                    tsbComponentSnapshot.Enabled = False
                End If
            Else
                tsbComponentSnapshot.Visible = False
                tsbComponentSnapshot.Enabled = False
            End If

            ' For the product using mobjPanorama, tagging also needs bidirectional mode; the other
            ' tools need a connection and no pending IPF.
            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
                tsbTag.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF And mbolBiDirectionalMode
                mnuToolsShowUnfoldedView.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF
                mnuToolsConfigureGPS.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF
                mnuToolsPanoramoSettings.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF
                tsbMIRAVELSettings.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF
                tsbUnfoldedView.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF
                tsbDigiSewerSnapshot.Visible = False : tsbDigiSewerSnapshot.Enabled = False
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                tsbTag.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
                mnuToolsShowUnfoldedView.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
                mnuToolsConfigureGPS.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
                mnuToolsPanoramoSettings.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
                tsbMIRAVELSettings.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
                tsbUnfoldedViewMorph.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
                tsbDigiSewerSnapshot.Visible = False : tsbDigiSewerSnapshot.Enabled = False
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                tsbTag.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF
                mnuToolsShowUnfoldedView.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF
                mnuToolsConfigureGPS.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF
                mnuToolsPanoramoSettings.Enabled = False
                tsbMIRAVELSettings.Enabled = False
                tsbUnfoldedView.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF
                tsbUnfoldedViewMorph.Enabled = False
                tsbDigiSewerSnapshot.Visible = True
                tsbDigiSewerSnapshot.Enabled = ctlHeaderInfo.ConnData IsNot Nothing And Not mbolNeedIPF
                ' The second splitter panel shows only while a connection is open and mbolNeedIPF
                ' is set, and is collapsed in every other case.
                spltPanoramo.Panel2Collapsed = Not (ctlHeaderInfo.ConnData IsNot Nothing And mbolNeedIPF)
            End If

            tsbPreviewReports.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
            tabData.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
            mnuToolsReportOptions.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
            mnuFileImportHeader.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
            tsbImportHeader.Enabled = ctlHeaderInfo.ConnData IsNot Nothing
            ' Abandon is both shown and enabled only for an abandonable inspection with an open
            ' connection.
            tsbAbandon.Enabled = mbolAbandonableInspection And Not ctlHeaderInfo.ConnData Is Nothing
            tsbAbandon.Visible = mbolAbandonableInspection And Not ctlHeaderInfo.ConnData Is Nothing

            Dim c1dcTmpCol As C1.Win.C1List.C1DataColumn
            Dim sFieldName As String
            ' Key and frame columns are hidden by DataField compared in upper case, so "RunID" and
            ' "RUNID" both match; captions play no part.
            For Each c1dcTmpCol In lvwInletOutlets.Columns
                sFieldName = c1dcTmpCol.DataField.ToUpper
                If sFieldName = "RUNID" _
                    Or sFieldName = "MHID" _
                    Or sFieldName = "CONNECTIONID" _
                    Or sFieldName = "DETAILID" _
                    Or sFieldName = "PANORAMOFRAME" _
                    Or sFieldName = "VIDEOFRAMENUMBER" _
                    Or sFieldName = "INSPECTIONID" _
                    Or sFieldName = "MHRUNID" _
                    Or sFieldName = "VIDEOID" _
                    Then
                    lvwInletOutlets.Splits(0).DisplayColumns.Item(c1dcTmpCol).Visible = False
                End If
            Next

            'HACK: to get PTIncident to repaint more quickly
            ctlHeaderInfo.Width += 1
            ' These nudges run on every call, so the widths grow each time: by 1 for ctlHeaderInfo
            ' and ctlDetail and by 2 for ctlInletOutletHeader.
            ctlDetail.Width += 1
            ctlInletOutletHeader.Width += 1
            ctlInletOutletHeader.Width += 1

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Gives code elsewhere in the assembly read-only access to mbolMACP, the flag that picks
    ''' MacpHeader over ctlHeaderInfo.
    ''' </summary>
    Friend ReadOnly Property MACP() As Boolean
        Get
            Return mbolMACP
        End Get
    End Property

    ''' <summary>
    ''' Opens the inspection file named by the first argument, using optional /I and /T switches.
    ''' Unknown switches and files with other extensions are ignored without notice.
    ''' </summary>
    Public Sub ProcessCommandLine(ByVal args As System.Collections.ObjectModel.ReadOnlyCollection(Of String))
        If args Is Nothing Then Exit Sub

        Dim lstArgs As New List(Of String)(args)
        If lstArgs.Count > 0 Then
            ' The help box does not stop processing, so a valid file path in the first argument is
            ' still opened afterwards.
            If lstArgs.Contains("/?") Then
                MessageBox.Show(Path.GetFileName(Application.ExecutablePath) & " [Path of file to open] /? /I[number] /T[number]" & vbNewLine & vbNewLine & _
                                "/? - Show information about the command" & vbNewLine & _
                                "[Path of file to open] - Full path and file name of the file to open (required)" & vbNewLine & _
                                "/I[number] - InspectionID number of inspection to open (optional)" & vbNewLine & _
                                "/T[number] - Inspection Type of the inspection to open [1=Manhole, 2=Mainline] (required with /I, otherwise optional)", _
                                "Switches", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Only the first argument is taken as the file, and only a file that exists with a
            ' .PTD or .PTL extension (any case) goes further.
            If File.Exists(lstArgs(0)) Then
                Dim iInspectionID As Integer
                Dim eType As InspectionType
                Dim i As Integer
                Dim sExtension As String = Path.GetExtension(lstArgs(0)).ToUpper
                If sExtension = ".PTD" OrElse sExtension = ".PTL" Then
                    iInspectionID = 0
                    eType = InspectionType.None
                    For i = 1 To lstArgs.Count - 1
                        ' The switch must begin the argument and is case sensitive; "/I42" gives
                        ' 42, and a value Val cannot read gives 0, which leaves the ID at its
                        ' default.
                        If lstArgs(i).IndexOf("/I") = 0 Then
                            iInspectionID = CInt(Val(lstArgs(i).Replace("/I", "")))
                        ElseIf lstArgs(i).IndexOf("/T") = 0 Then
                            ' "/T1" selects Manhole and "/T2" selects Mainline; any other value
                            ' leaves the type as None.
                            Dim dblType As Double = Val(lstArgs(i).Replace("/T", ""))
                            If dblType = 1 Then
                                eType = InspectionType.Manhole
                            ElseIf dblType = 2 Then
                                eType = InspectionType.Mainline
                            End If
                        End If
                    Next
                    ' The empty string and False are passed as given, and the form is made topmost
                    ' afterwards so it appears above other windows.
                    OpenInspection(lstArgs(0), "", eType, False, iInspectionID)
                    TopMost = True
                End If
            End If
        End If
    End Sub

#Region "Form Events"

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over this frequent handler.
    ''' </summary>
    <DebuggerStepThrough()> _
    Private Sub RalnoVo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Draws a one-pixel separator across the client width at the top edge of tspMain, in the
        ' system dark control colour.
        Using penLine As New Pen(SystemColors.ControlDark)
            e.Graphics.DrawLine(penLine, New Point(0, tspMain.Top), New Point(Me.ClientRectangle.Width, tspMain.Top))
        End Using
    End Sub

#Region " Inlet/Outlet Lists "

    ''' <summary>
    ''' Re-running the selection handler happens only while ctlDetail is disabled, so a row that is
    ''' clicked again reloads when no edit is in progress. Errors are ignored.
    ''' </summary>
    Private Sub lvwDetails_RowReSelected(ByVal index As Integer) Handles lvwDetails.RowReSelected
        Try
            If ctlDetail.Enabled Then Exit Sub
            lvwDetails_RowSelected(index)
        Catch ex As Exception
            'Not worried about it
        End Try

    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Moves the panomorph view to the navigation item that matches the playback's current frame.
    ''' </summary>
    Private Sub NavigateToLocation()
        If Not Me.mobjPanomorph Is Nothing Then
            If Me.mobjPlayback Is Nothing Then Exit Sub
            If Not Me.mobjPanomorph.NavigationItems Is Nothing AndAlso Me.mobjPanomorph.NavigationItems.Count > 0 Then
                ' The frame is converted to 100-nanosecond ticks, 10,000,000 per second; frame 150
                ' at 30 frames per second gives 5 seconds, or 50,000,000.
                Dim curTimeInVideo As Long = Long.Parse(CStr(Math.Round((Double.Parse(CStr(Me.mobjPlayback.CurrentFrame)) / Me.mobjPlayback.Rendering.AverageFrameRate) * 10000000, 0)))
                ' FindLast returns the last item in list order whose time is at or before the
                ' current time, so the result depends on the list's order.
                Dim p As PT.Media.PanomorphNavigationItem = _
                    Me.mobjPanomorph.NavigationItems.FindLast( _
                        Function(item As PT.Media.PanomorphNavigationItem) item.TimeInVideo <= curTimeInVideo _
                     )
                ' When the playback is before every item's time, the first item in the list is
                ' used.
                If p Is Nothing Then
                    p = Me.mobjPanomorph.NavigationItems.First
                End If
                If Not p Is Nothing Then
                    Me.mobjPanomorph.Location = p.Location
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does the reverse of NavigateToLocation: finds the navigation item for the panomorph's
    ''' CurrentTime and seeks playback to that item's frame.
    ''' </summary>
    Private Sub NavigateToFrame()
        If Not Me.mobjPanomorph Is Nothing Then
            If Me.mobjPlayback Is Nothing Then Exit Sub
            If Not Me.mobjPanomorph.NavigationItems Is Nothing AndAlso Me.mobjPanomorph.NavigationItems.Count > 0 Then
                Dim p As PT.Media.PanomorphNavigationItem = _
                    Me.mobjPanomorph.NavigationItems.FindLast( _
                         Function(tempItem As PanomorphNavigationItem) tempItem.TimeInVideo <= Me.mobjPanomorph.CurrentTime _
                     )
                If p Is Nothing Then
                    p = Me.mobjPanomorph.NavigationItems.First
                End If
                If Not p Is Nothing Then
                    ' Ticks are turned back into a frame; 50,000,000 ticks is 5 seconds, which at
                    ' 30 frames per second gives frame 150, rounded to the nearest frame.
                    Me.mobjPlayback.CurrentFrame = Long.Parse(CStr(Math.Round(Double.Parse(CStr(p.TimeInVideo)) / 10000000 * mobjPlayback.Rendering.AverageFrameRate, 0)))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fits picPanomorph inside pnlPanoramo minus its padding at a fixed aspect ratio, centred on
    ''' the unused axis; a hidden or fill-docked picture is left alone.
    ''' </summary>
    <DebuggerStepThrough()> _
    Private Sub ResizeLockedPanomorph()
        Try
            If Not picPanomorph.Visible Then Exit Sub
            If picPanomorph.Dock = DockStyle.Fill Then Exit Sub
            Dim c As Control = pnlPanoramo
            Dim aviableWidth As Integer = c.Width - picPanomorph.Padding.Horizontal
            Dim aviableHeight As Integer = c.Height - picPanomorph.Padding.Vertical
            ' Width divided by height is held at this value in both branches.
            Dim aspectRatio As Single = 1.4666667F
            ' With padding 0 and 800 by 400 available, 400 times 1.4666667 is about 586.7, which
            ' fits, so the picture is 587 by 400 at x about 107.
            If (aviableHeight * aspectRatio) <= aviableWidth Then
                picPanomorph.Location = New Point(CType(picPanomorph.Padding.Left + ((aviableWidth - (aviableHeight * aspectRatio)) / 2), Integer), picPanomorph.Padding.Top)
                picPanomorph.Size = New Size(CType(aviableHeight * aspectRatio, Integer), aviableHeight)
            Else
                ' With 300 by 400 available, the width decides: height is 300 divided by
                ' 1.4666667, about 204.5, giving 300 by 205 at y about 98.
                picPanomorph.Location = New Point(picPanomorph.Padding.Left, CType(picPanomorph.Padding.Top + ((aviableHeight - (aviableWidth * (1 / aspectRatio))) / 2), Integer))
                picPanomorph.Size = New Size(aviableWidth, CType(aviableWidth * (1 / aspectRatio), Integer))
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Every panel resize re-fits the picture, and ResizeLockedPanomorph swallows its own errors.
    ''' </summary>
    <DebuggerStepThrough()> _
    Private Sub pnlPanoramo_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlPanoramo.Resize
        ResizeLockedPanomorph()
    End Sub

End Class
End Namespace
