' Builds the list of NASSCO custom fields in lvwPACPCustomFields and pairs each one with a column
' of the PT exchange database. LoadCustomFields chooses which inspection types to show from optMH
' and My.Settings.ExportVersionTarget. For each type it asks NASSCOCustomFields for the
' field-name-to-label pairs of custom fields that hold at least one non-blank value in the NASSCO
' exchange file. Each pair becomes a list item carrying two keyed subitems, "Match" and
' "CustomID". MatchCustomFields then fills "Match" with a matching column name from the Runs
' table, or with "[New Field]", and ExportFile reads that subitem later to decide which fields to
' create.
Imports System.IO
Imports adodb
Namespace PT.NASSCO
Partial Public Class NASSCOUtility


    ''' <summary>
    ''' Any exception is swallowed, so a failure partway leaves the list only partly filled and
    ''' MatchCustomFields is not called.
    ''' </summary>
    Private Sub LoadCustomFields()
        Try
            lvwPACPCustomFields.Items.Clear()
            Dim kvp As KeyValuePair(Of String, String)
            Dim lvItem As ListViewItem
            Dim lvSubItem As ListViewItem.ListViewSubItem

            ' Manhole items are added without a group; only the pipeline branches place items in
            ' the "PACP" or "LACP" groups.
            If optMH.Checked Then
                'manhole
                For Each kvp In NASSCOCustomFields(NASSCOExchange.InspectionTypes.itManhole)
                    lvItem = lvwPACPCustomFields.Items.Add(kvp.Value)

                    'add 2 extra columns for the collection
                    lvSubItem = New ListViewItem.ListViewSubItem
                    ' The subitem is named so that SubItems.Item("Match") can find it by key;
                    ' empty text means no PT column has been matched yet.
                    lvSubItem.Name = "Match"
                    lvSubItem.Text = ""
                    lvItem.SubItems.Add(lvSubItem)

                    lvSubItem = New ListViewItem.ListViewSubItem
                    ' Holds the dictionary key, which is the Field_Name from the labels table;
                    ' ExportFile passes it to CustomFieldAdd.
                    lvSubItem.Name = "CustomID"
                    lvSubItem.Text = kvp.Key
                    lvItem.SubItems.Add(lvSubItem)

                Next

            Else
                'pipeline
                'mainline
                If My.Settings.ExportVersionTarget > 2.2F Then


                    ' The first argument is the group key that Groups.Item("PACP") looks up below;
                    ' the second is the header shown to the user.
                    lvwPACPCustomFields.Groups.Add("PACP", "Custom Fields: Mainline")

                    lvSubItem = New ListViewItem.ListViewSubItem
                    For Each kvp In NASSCOCustomFields(NASSCOExchange.InspectionTypes.itMainline)
                        lvItem = lvwPACPCustomFields.Items.Add(kvp.Value)

                        'add 2 extra columns for the collection
                        lvSubItem = New ListViewItem.ListViewSubItem
                        lvSubItem.Name = "Match"
                        lvSubItem.Text = ""
                        lvItem.SubItems.Add(lvSubItem)

                        lvSubItem = New ListViewItem.ListViewSubItem
                        lvSubItem.Name = "CustomID"
                        lvSubItem.Text = kvp.Key
                        lvItem.SubItems.Add(lvSubItem)

                        'add group id

                        lvItem.Group = lvwPACPCustomFields.Groups.Item("PACP")
                    Next

                End If

                'lateral

                If My.Settings.ExportVersionTarget > 4.3F Then
                    lvwPACPCustomFields.Groups.Add("LACP", "Custom Fields: Lateral")

                    lvSubItem = New ListViewItem.ListViewSubItem
                    For Each kvp In NASSCOCustomFields(NASSCOExchange.InspectionTypes.itLateral)
                        lvItem = lvwPACPCustomFields.Items.Add(kvp.Value)

                        'add 2 extra columns for the collection
                        lvSubItem = New ListViewItem.ListViewSubItem
                        lvSubItem.Name = "Match"
                        lvSubItem.Text = ""
                        lvItem.SubItems.Add(lvSubItem)

                        lvSubItem = New ListViewItem.ListViewSubItem
                        lvSubItem.Name = "CustomID"
                        lvSubItem.Text = kvp.Key
                        lvItem.SubItems.Add(lvSubItem)

                        'add group id

                        lvItem.Group = lvwPACPCustomFields.Groups.Item("LACP")
                    Next
                End If


            End If

            ' Runs only after every item exists, since it matches PT columns against the text of
            ' all items at once.
            MatchCustomFields()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty dictionary when the file does not exist or its labels table cannot be
    ''' opened. Mainline and any type other than manhole or lateral read Custom_Labels and
    ''' Custom_Fields. A Field_Name that repeats in the labels table makes Dictionary.Add throw; the
    ''' Finally still closes the connection and the exception goes to the caller.
    ''' </summary>
    Public Function NASSCOCustomFields(ByVal inspType As NASSCOExchange.InspectionTypes) As Dictionary(Of String, String)
        Dim rsFields As ADOR.Recordset
        Dim rsLabels As ADOR.Recordset
        Dim sLabel As String
        Dim sFieldName As String
        Dim conn As Connection
        Dim bEmpty As Boolean
        Dim bHasLabel As Boolean
        Dim sSQL As String

        rsLabels = New ADOR.Recordset
        rsFields = New ADOR.Recordset

        Dim sFields As New Dictionary(Of String, String)

        If File.Exists(txtFile_NASSCOExchange.Text) Then
            conn = New Connection
            With conn
                .Provider = mProvider
                .ConnectionString = "Data Source=" & txtFile_NASSCOExchange.Text
                ' Share-exclusive mode keeps other connections out while this one is open, which
                ' is why the connection is closed again in the Finally.
                .Mode = ConnectModeEnum.adModeRead Or ConnectModeEnum.adModeShareExclusive
                .Open()
            End With

            If inspType = NASSCOExchange.InspectionTypes.itManhole Then
                sSQL = "SELECT * FROM MH_Custom_Labels"
            ElseIf inspType = NASSCOExchange.InspectionTypes.itLateral Then
                sSQL = "SELECT * FROM LACP_Custom_Labels"
            Else
                sSQL = "SELECT * FROM Custom_Labels"
            End If

            rsLabels = New ADOR.Recordset
            Try
                ' A missing labels table only leaves the recordset closed, and the state check
                ' below then skips straight to returning the empty dictionary.
                rsLabels.Open(sSQL, conn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            Catch ex As Exception
            End Try

            Try
            If rsLabels.State = ADOR.ObjectStateEnum.adStateOpen Then
                While Not rsLabels.EOF
                    sFieldName = rsLabels.Fields.Item("Field_Name").Value.ToString
                    rsFields = New ADOR.Recordset
                    If inspType = NASSCOExchange.InspectionTypes.itManhole Then
                        ' Any closing bracket is removed from the name so that it stays inside one
                        ' bracketed identifier.
                        sSQL = "SELECT [" & sFieldName.Replace("]", "") & "] FROM MH_Custom_Fields"
                        rsFields.Open(sSQL, conn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    ElseIf inspType = NASSCOExchange.InspectionTypes.itLateral Then
                        sSQL = "SELECT [" & sFieldName.Replace("]", "") & "] FROM LACP_Custom_Fields"
                        rsFields.Open(sSQL, conn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    Else
                        sSQL = "SELECT [" & sFieldName.Replace("]", "") & "] FROM Custom_Fields"
                        rsFields.Open(sSQL, conn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    End If
                    If rsFields.State = ADOR.ObjectStateEnum.adStateOpen Then
                        bEmpty = False
                        ' The scan stops at the first row whose value is non-null and not all
                        ' whitespace. For example, rows of Null, "  " and "12" set the flag on the
                        ' third row.
                        Do Until rsFields.EOF
                            If Not IsDBNull(rsFields.Fields.Item(sFieldName).Value) _
                                    AndAlso rsFields.Fields.Item(sFieldName).Value.ToString.Trim.Length > 0 Then
                                'found value in field
                                bEmpty = True
                                Exit Do
                            End If
                            rsFields.MoveNext()
                        Loop

                        If bEmpty Then
                            'pipe has value for this custom field, so get label
                            bHasLabel = False
                            ' A null Label falls back to the raw Field_Name, so every field that
                            ' is kept gets a display text.
                            If IsDBNull(rsLabels.Fields.Item("Label").Value) Then
                                sLabel = rsLabels.Fields.Item("Field_Name").Value.ToString
                            Else
                                sLabel = rsLabels.Fields.Item("Label").Value.ToString
                            End If

                            sFields.Add(sFieldName, sLabel)
                        End If
                    End If


                    rsLabels.MoveNext()
                End While

                rsLabels.Close()

                conn.Close()

                ' Clearing the reference stops the Finally from closing the connection a second
                ' time.
                conn = Nothing
            End If
            Finally
                If conn IsNot Nothing Then conn.Close()
            End Try
        End If

        Return sFields

    End Function


    ''' <summary>
    ''' Does nothing unless the PT exchange file exists and the list has items. It tries a
    ''' read-write connection first and falls back to read-only. Only a COMException is caught at
    ''' the outer level; other exceptions reach the caller's handler.
    ''' </summary>
    Private Sub MatchCustomFields()

        Dim rsCustoms As ADOR.Recordset
        Dim conn As Connection
        Dim sSQL As String
        Dim Field As ADOR.Field
        Dim lvItem As ListViewItem

        rsCustoms = New ADOR.Recordset


        If File.Exists(txtFile_PTExchange.Text) And lvwPACPCustomFields.Items.Count > 0 Then
            Try
                conn = New Connection
                conn.Provider = mProvider
                conn.ConnectionString = "Data Source=" & txtFile_PTExchange.Text
                conn.Mode = ConnectModeEnum.adModeReadWrite
                conn.Properties.Item("Jet OLEDB:Database Password").Value = "YOUR_DB_PASSWORD"

                Try
                    conn.Open()

                Catch ex As Exception
                    'try readonly
                    conn.Mode = ConnectModeEnum.adModeRead
                    conn.Properties.Item("Jet OLEDB:Database Password").Value = "YOUR_DB_PASSWORD"
                    conn.Open()
                End Try


                'get field list
                Try
                    sSQL = "SELECT * FROM Runs"

                    rsCustoms = New ADOR.Recordset
                    rsCustoms.Open(sSQL, conn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                    ' Each Runs column is tested against the items in list order, and the first
                    ' item that RoughMatch accepts takes that column's name. A later column that
                    ' also matches the same item overwrites its Match text.
                    For Each Field In rsCustoms.Fields
                        For Each lvItem In lvwPACPCustomFields.Items
                            If RoughMatch(Field.Name, lvItem.Text) Then
                                lvItem.SubItems.Item("Match").Text = Field.Name

                                Exit For
                            End If
                        Next
                    Next

                    rsCustoms.Close()
                    rsCustoms = Nothing
                Catch ex As Exception
                    ' When the Runs table cannot be read, the method leaves early, so unmatched
                    ' items keep empty Match text instead of "[New Field]".
                    conn.Close()
                    conn = Nothing
                    Exit Sub
                End Try

                'if no match is found then add as new field

                Try

                    ' This runs only when the Runs query succeeded.
                    For Each lvItem In lvwPACPCustomFields.Items
                        'check for match field
                        If lvItem.SubItems.Item("Match").Text = "" Then
                            'no matching field
                            lvItem.SubItems.Item("Match").Text = "[New Field]"
                        End If
                    Next

                Catch ex As Exception

                End Try

                ' Errors from closing are ignored, so a failed close does not stop the list from
                ' being shown.
                Try
                    conn.Close()

                    conn = Nothing
                Catch ex As Exception

                End Try



            Catch ex As Runtime.InteropServices.COMException

            End Try
        End If
    End Sub
End Class
End Namespace
