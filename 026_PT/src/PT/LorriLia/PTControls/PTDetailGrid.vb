' Shows inspection observations, conditions, connections or laterals in one read-only grid and
' converts stored distances, sizes, volumes and pressures into the chosen display units as cells
' are painted. Assigning DataSource picks the table kind from its columns, reshapes the caller's
' table in place, binds it and then styles the grid. The reshaping adds derived clock, sort key
' and summary columns, merges continuous pairs, prunes empty columns and fixes column names.
' SegmentLength, InspectionGUID and Constraints are read during that reshaping, so they must be
' set first. Selection copies the row's IDs, distance and frames into fields the read-only
' properties expose, then raises RowSelected.
Imports ElraVik
Namespace PT.LorriLia.PTControls
''' <summary>
''' Wraps the grid dgvDetails, the icon list imlIcons and the popup menus. All display state lives
''' in the fields below and is shared by the loading, formatting, selection and deletion routines.
''' </summary>
Public Class PTDetailGrid
    Inherits UserControl

#Region "Member Variables"

    'Used to decide what the vertical distance column will
    'be labelled - feet, or meters
    Private mIsMetric As Boolean, mUnitsDistance As String = "Feet"

    'what the column header is for reverse measurement
    Private mReverseColumnHeader As String = "(rev.)"

    'stores the length of each individual survey segment. If the survey
    'has not been split yet, this value is zero. Otherwise, it is supplied by
    'the calling form.
    Private mSegmentLength As Single

    'total number of access points in the record...
    Private mTotalAccessPoints As Integer

    'the farthest that the access point goes (used for the inspection length in MS-2003)
    Private mFarthestAP, mFarthestNonAP As Single

    'whether the survey was abandoned
    Private mSurveyAbandoned As Boolean

    'Database key on which code column is used...
    Private mCodeColumnName As String

    'display units. these should be metric (millimeters, meters) or imperial - feet
    Private mDisplayUnitsBig As Units = Units.feet
    ''' <summary>
    ''' Small display unit, used for sizes, diameters and dimensions. It is millimetres for both
    ''' metric display systems and inches otherwise, while mDisplayUnitsBig governs distances,
    ''' lengths, depths, grout and pressure labels.
    ''' </summary>
    Private mDisplayUnitsSmall As Units = Units.inches
    ''' <summary>
    ''' Unit system of the stored values, set from DefineUnits' source argument. The formatter and
    ''' InferUnitsSource read it to decide what a raw cell value is measured in before converting
    ''' it.
    ''' </summary>
    Private mDBUnits As UnitSystem = UnitSystem.feet_and_inches

    'stores if some measurements are upstream, and others downstream/reverse
    Private mbAllReverse As Boolean 'if ALL are reverse, though...

    'what kind of rows the grid holds
    Private mRowItems As RowItems

    ''' <summary>
    ''' Stored or displayed measurement systems. DefineUnits treats any display value other than the
    ''' first two like millimeters_only.
    ''' </summary>
    Public Enum UnitSystem
        feet_and_inches
        meters_and_millimeters
        millimeters_only
    End Enum

    ''' <summary>
    ''' Units for single values, covering length, angle, count, volume and pressure. The conversion
    ''' functions switch on it, and a member without a matching case passes its value through
    ''' unchanged; UnitsLabel gives an empty label for unspecified and unrecognized.
    ''' </summary>
    Public Enum Units
        unspecified = -1
        millimeters = 0
        inches = 1
        meters = 2
        feet = 3
        degrees = 4
        vermin = 5
        gallons = 6
        litres = 7
        psi = 8
        kPa = 9
        unrecognized = 99
    End Enum

#End Region

#Region "Properties"

    'Unique identifiers for the current record (with respect to the grid)
    Private mCurrentDetailID As Long
    ''' <summary>
    ''' The current-row fields below are filled only by dgvDetails_SelectionChanged from the single
    ''' selected row. They keep their last values when the selection is cleared or a new table is
    ''' assigned.
    ''' </summary>
    Private mCurrentDetailGUID As Guid
    Private mCurrentVideoFrame As Long
    ''' <summary>
    ''' Raw text of the selected row's CryptoFrame cell, handed out undecrypted; Nothing when that
    ''' cell is DBNull.
    ''' </summary>
    Private mCurrentCryptoFrame As String

    Private mRelatedDetailID As Long
    Private mRelatedDetailGUID As Guid
    ''' <summary>
    ''' Taken from LateralInspectionGUID when the bound table keeps that column; the popup delete
    ''' reports it when a lateral row is removed.
    ''' </summary>
    Private mCurrentLateralGUID As Guid
    ''' <summary>
    ''' Receives the ConnectionID of the selected row, but only when none of DetailID,
    ''' ObservationID, rowid or ConditionID exists in the table.
    ''' </summary>
    Private mCurrentSelectedItemID As Long

    'The current MS-2003 distance (depends on the units that the source
    'database is in, and the "reverse" flag)
    Private mCurrentDistance As String

    'Stores the reference to the observations database
    Private mInspectionGUID As Guid

    'Stores the flag that controls the WSA codes
    Private mbWSA As Boolean

    ''' <summary>
    ''' Distance of the selected row in stored units, with the arrow moved to the end for reverse
    ''' rows, e.g. a cell holding "↑ 12.5" gives "12.5↑".
    ''' </summary>
    Public ReadOnly Property CurrentDistance As String
        Get
            Return mCurrentDistance
        End Get
    End Property

    Public ReadOnly Property RelatedDetailID As Long
        Get
            Return mRelatedDetailID
        End Get
    End Property

    Public ReadOnly Property CurrentLateralGUID As Guid
        Get
            Return mCurrentLateralGUID
        End Get
    End Property

    Public ReadOnly Property CurrentDetailGUID As Guid
        Get
            Return mCurrentDetailGUID
        End Get
    End Property

    Public ReadOnly Property SelectedItemID As Long
        Get
            Return mCurrentSelectedItemID
        End Get
    End Property

    Public ReadOnly Property CurrentDetailID As Long
        Get
            Return mCurrentDetailID
        End Get
    End Property

    ''' <summary>
    ''' Frame number from the selected row's Frame column, or 0 when that cell is DBNull or the
    ''' table has no Frame column.
    ''' </summary>
    Public ReadOnly Property CurrentVideoFrame As Long
        Get
            Return mCurrentVideoFrame
        End Get
    End Property

    Public ReadOnly Property CurrentCryptoFrame As String
        Get
            Return mCurrentCryptoFrame
        End Get
    End Property

    ''' <summary>
    ''' Count of rows whose category is "Access Points", computed while loading and computed again
    ''' by RefreshStats after a detail deletion.
    ''' </summary>
    Public ReadOnly Property TotalAccessPoints As Integer
        Get
            Return mTotalAccessPoints
        End Get
    End Property

    ''' <summary>
    ''' Greatest stored distance among access point rows, in database units with no conversion; 0
    ''' when there are none.
    ''' </summary>
    Public ReadOnly Property FarthestAP As Single
        Get
            Return mFarthestAP
        End Get
    End Property

    Public ReadOnly Property FarthestNonAP As Single
        Get
            Return mFarthestNonAP
        End Get
    End Property

    ''' <summary>
    ''' True when any row's code is "MSA"; set while loading and again by RefreshStats.
    ''' </summary>
    Public ReadOnly Property SurveyAbandoned As Boolean
        Get
            Return mSurveyAbandoned
        End Get

    End Property

    ''' <summary>
    ''' Per-code description of how Dimension1, Dimension2 and percent values are measured: one unit
    ''' per value for each system, a suffix written after the percent sign, and the decimal places
    ''' used for imperial and metric display.
    ''' </summary>
    Public Structure ValueUnits
        Public Value1Imperial As Units
        Public Value2Imperial As Units
        Public Value1Metric As Units
        Public Value2Metric As Units
        Public ValuePercent As String
        ''' <summary>
        ''' Passed on as the decimals argument of ConvertForDisplay_Decimals, where 0 rounds
        ''' millimetres and inches to whole numbers but still leaves one decimal for masked units
        ''' such as meters and feet.
        ''' </summary>
        Public ValueDecimalsImperial As Integer
        Public ValueDecimalsMetric As Integer
    End Structure

    ''' <summary>
    ''' Keyed by the displayed Code text of a row. When it is Nothing, CellFormatting falls back to
    ''' plain small units for dimensions and a bare percent sign for percents.
    ''' </summary>
    Private mdictValueUnits As Dictionary(Of String, ValueUnits)

    ''' <summary>
    ''' The setter repaints and resizes, so every visible Dimension and Percent cell goes through
    ''' CellFormatting again with the new units.
    ''' </summary>
    Public Property ValueUnitsDictionary As Dictionary(Of String, ValueUnits)
        Get
            Return mdictValueUnits
        End Get
        Set(value As Dictionary(Of String, ValueUnits))
            mdictValueUnits = value
            dgvDetails.Invalidate()
            dgvDetails.AutoResizeColumns()
        End Set
    End Property

    'Storage for constraint info to customize units
    Private mdtConstraints As DataTable
    ''' <summary>
    ''' Rows with ConditionCode, ConstrainedField and MeasurementUnits columns, read by CustomUnits
    ''' while quantifications are combined. A change affects only tables assigned to DataSource
    ''' afterwards.
    ''' </summary>
    Public Property Constraints As DataTable
        Get
            Return mdtConstraints
        End Get
        Set(value As DataTable)
            mdtConstraints = value
        End Set
    End Property

    ''' <summary>
    ''' Its string form is the key for decrypting VideoFrame values during loading, so it must match
    ''' the table before DataSource is assigned.
    ''' </summary>
    Public Property InspectionGUID As Guid
        Get
            Return mInspectionGUID
        End Get
        Set(value As Guid)
            mInspectionGUID = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns -1 when nothing is selected; with MultiSelect off there is at most one
    ''' selected row.
    ''' </summary>
    Public Property SelectedIndex As Integer
        Get
            If dgvDetails.SelectedRows Is Nothing Then Return -1
            If dgvDetails.SelectedRows.Count = 0 Then Return -1
            Return dgvDetails.SelectedRows(0).Index
        End Get
        Set(value As Integer)
            ' The selection is cleared only when something was selected, and SelectionCleared is
            ' raised only for a negative value in that case, so setting -1 on an empty selection
            ' raises nothing.
            If dgvDetails.SelectedRows.Count > 0 Then
                dgvDetails.ClearSelection()
                If value < 0 Then
                    RaiseEvent SelectionCleared()
                End If
            End If

            ' Selecting a row fires SelectionChanged, which copies the row's IDs and raises
            ' RowSelected. An index past the last row throws inside the Try and is swallowed,
            ' leaving no selection.
            Try
                If value >= 0 Then
                    dgvDetails.Rows(value).Selected = True
                End If
            Catch e As Exception
            End Try
        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised after the current-row fields are updated, so a handler can read CurrentDetailID,
    ''' CurrentDistance and the frame properties straight away.
    ''' </summary>
    Public Event RowSelected(ByVal index As Integer)
    ''' <summary>
    ''' Raised from the mouse click handler when the clicked row is the one already selected.
    ''' </summary>
    Public Event RowReSelected(ByVal index As Integer) 'clicked again!
    ''' <summary>
    ''' Raised by the popup delete: DetailDeleted when the table has ObservationGUID,
    ''' ConditionDeleted with the numeric ID otherwise, LateralDeleted for lateral rows.
    ''' </summary>
    Public Event DetailDeleted(ByVal DetailGUID As Guid)
    Public Event ConditionDeleted(ByVal ConditionID As Long)
    Public Event LateralDeleted(ByVal LateralGUID As Guid)
    Public Event SelectionCleared()
#End Region

#Region "Set Units"

    ''' <summary>
    ''' Volume label for grout: litres only when the big display unit is meters, so every other
    ''' display, millimetre-only included, gets gallons.
    ''' </summary>
    Private Function UnitsGrout() As String
        'grout takes different units
        If mDisplayUnitsBig = Units.meters Then
            Return "litres"
        Else
            Return "gal."
        End If
    End Function

    ''' <summary>
    ''' Small-unit label: millimetres only for a millimetre small unit, inches otherwise.
    ''' </summary>
    Private Function UnitsDimension() As String
        If mDisplayUnitsSmall = Units.millimeters Then
            Return "mm."
        Else
            Return "in."
        End If

    End Function

    ''' <summary>
    ''' Pressure label: kPa only with a meters display; feet and millimetre-only displays give psi.
    ''' </summary>
    Public Function UnitsPressure() As String
        If mDisplayUnitsBig = Units.meters Then
            Return "kPa"
        Else
            Return "psi"
        End If
    End Function

#End Region

#Region "Populate Grid"

    ''' <summary>
    ''' The getter returns the bound table after reshaping, so its columns carry the display names
    ''' such as Code, Category and DisplayDistance rather than the source names.
    ''' </summary>
    Public Property DataSource As DataTable
        Get
            Return CType(dgvDetails.DataSource, DataTable)
        End Get
        Set(value As DataTable)
            ' A Nothing value only unbinds and zeroes the access point count; the other statistics
            ' and the current-row fields keep their old values.
            If Not IsNothing(value) Then

                ' Mono's grid draws no cell text in rows lower than the font height plus 4.
                dgvDetails.RowTemplate.Height = dgvDetails.Font.Height + 4


                ' Rebinding and sorting select and deselect rows; this flag keeps SelectionChanged
                ' from copying IDs or raising RowSelected until formatting is done.
                mbIgnoreSelection = True

                ' Reset before InternalTable, which sets mbAllReverse again only when every row is
                ' reverse.
                mbAllReverse = False
                mTotalAccessPoints = 0

                Dim bObservations As Boolean

                dgvDetails.SuspendLayout()

                ' Clearing the columns lets AutoGenerateColumns build a fresh set from the new
                ' table, so no style, header or visibility carries over from the previous table
                ' kind.
                dgvDetails.Columns.Clear()

                ' The kind is chosen by marker columns in this order: a frame column means
                ' observations, MACP_Code means conditions, ConnectionID means connections, and
                ' anything else is treated as laterals. Observations and conditions share
                ' InternalTable.
                If value.Columns.Contains("VideoFrame") Or value.Columns.Contains("VideoFrameNumber") Then
                    ''observations
                    dgvDetails.DataSource = InternalTable(value)
                ElseIf value.Columns.Contains("MACP_Code") Then
                    ''conditions

                    dgvDetails.DataSource = InternalTable(value)
                ElseIf value.Columns.Contains("ConnectionID") Then

                    ' Connections get their own pruning routine and their own formatter;
                    ' bObservations only records that this path was taken.
                    dgvDetails.DataSource = InternalTableConnections(value)
                    bObservations = True
                Else
                    ' mRowItems decides which deletion event the popup delete raises and whether
                    ' statistics are recounted.
                    dgvDetails.DataSource = InternalTableLaterals(value)
                    mRowItems = RowItems.riLaterals

                End If

                If bObservations Then
                    GridFormatConnections()
                Else
                    ' GridFormat also runs for lateral tables; statements that touch columns a
                    ' lateral table lacks, such as SortOrder, fail and are stepped past by its
                    ' error handler.
                    GridFormat()
                End If

                dgvDetails.ResumeLayout()

                mbIgnoreSelection = False
            Else
                mTotalAccessPoints = 0
                dgvDetails.DataSource = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' Only labels and unit fields change; stored values stay as they are and are converted again
    ''' when cells next paint. Any display system other than the first two gives millimetres for
    ''' both big and small units and the header "(mm)".
    ''' </summary>
    Public Sub DefineUnits(ByVal source As UnitSystem, ByVal display As UnitSystem)
        'Don't need to change the DB - just the way we display
        Select Case display
            Case UnitSystem.feet_and_inches
                mUnitsDistance = "Feet"
                mDisplayUnitsBig = Units.feet
                mDisplayUnitsSmall = Units.inches
                mIsMetric = False
            Case UnitSystem.meters_and_millimeters
                mUnitsDistance = "Meters"
                mDisplayUnitsBig = Units.meters
                mDisplayUnitsSmall = Units.millimeters
                mIsMetric = True

            Case Else
                mUnitsDistance = "(mm)"
                mDisplayUnitsBig = Units.millimeters
                mDisplayUnitsSmall = Units.millimeters
                mIsMetric = True

        End Select

        mDBUnits = source

        UpdateGridHeaders()
    End Sub

    ''' <summary>
    ''' Decrypts a VideoFrame string with the inspection GUID text as key and returns the frame
    ''' number, or -1 when the decrypted text is not numeric; the error text is not passed back to
    ''' the caller.
    ''' </summary>
    Private Function DecryptedFrame(ByVal cryptoframe As String) As Long

        Dim sFrame As String, sErr As String = Nothing
        sFrame = ElraVik.StringEncrypt.DecryptText(cryptoframe, mInspectionGUID.ToString, sErr, True)

        If IsNumeric(sFrame) Then
            Return CLng(sFrame)
        Else
            sErr = "Frame decryption failed."
            Return -1
        End If

    End Function


    ''' <summary>Holds the length of each individual survey segment. If the survey has not been split yet, this value is zero. Otherwise, it is supplied by the calling form.</summary>
    ''' <remarks></remarks>
    Public Property SegmentLength As Single
        Get
            Return mSegmentLength
        End Get
        Set(ByVal value As Single)
            ' Read only while rows are built in InternalTable, so a new value takes effect on the
            ' next DataSource assignment.
            mSegmentLength = value

        End Set
    End Property

    ''' <summary>
    ''' The distance header gets an up arrow and a non-breaking space before the unit name when
    ''' every row is reverse, e.g. "↑ Meters"; tables without DisplayDistance are left as they are.
    ''' </summary>
    Private Sub UpdateGridHeaders()
        Try
            If dgvDetails.Columns.Contains("DisplayDistance") Then
                If mbAllReverse Then
                    dgvDetails.Columns("DisplayDistance").HeaderText = "↑" & Chr(160) & mUnitsDistance
                Else
                    dgvDetails.Columns("DisplayDistance").HeaderText = mUnitsDistance
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Styles a connections table after InternalTableConnections: full-row selection, centred
    ''' measurement columns, a hidden ConnectionID, short headers for pipe number and structure ID,
    ''' and a frozen Clock column.
    ''' </summary>
    Private Sub GridFormatConnections()
        Dim columnStyle As New DataGridViewCellStyle
        Dim rightStyle As New DataGridViewCellStyle
        Dim centreStyle As New DataGridViewCellStyle
        Dim headerStyle As New DataGridViewCellStyle
        ' With the Resume Next below, each failing statement, such as indexing a column the table
        ' lost in pruning, is skipped and formatting continues with the next one.
        On Error GoTo bye
        columnStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        ' rightStyle centres its text; columnStyle right-aligns.
        rightStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        centreStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        centreStyle.Font = New Font("Segoe UI", 9)

        With dgvDetails
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect

            .Columns("Clock").DefaultCellStyle = rightStyle

            If .Columns.Contains("Diam_1") Then

                .Columns("Diam_1").DefaultCellStyle = rightStyle
            End If

            If .Columns.Contains("Diam_2") Then

                .Columns("Diam_2").DefaultCellStyle = rightStyle
            End If


            .Columns("Seal_Condition").DefaultCellStyle = rightStyle
            .Columns("Special_Condition").DefaultCellStyle = rightStyle
            .Columns("Direction").DefaultCellStyle = rightStyle
            .Columns("Shape").DefaultCellStyle = rightStyle


            If .Columns.Contains("ConnectionID") Then
                .Columns("ConnectionID").Visible = False
            End If

            If .Columns.Contains("Pipe_Number") Then
                .Columns("Pipe_Number").HeaderText = "#"
                .Columns("Pipe_Number").DefaultCellStyle = rightStyle

            End If

            If .Columns.Contains("Structure_ID") Then
                .Columns("Structure_ID").HeaderText = "ID"

            End If

            ' Freezing Clock keeps it and every column left of it in view while scrolling
            ' sideways; InternalTableConnections put Pipe_Number, Structure_ID, Direction and
            ' Depth before it.
            .Columns("Clock").Frozen = True

            headerStyle.Font = New Font("Segoe UI Light", dgvDetails.Font.Size + 3)
            headerStyle.ForeColor = Color.WhiteSmoke
            headerStyle.BackColor = Color.Black
            headerStyle.WrapMode = DataGridViewTriState.True
            .ColumnHeadersDefaultCellStyle = headerStyle

        End With


        Dim dc As DataGridViewColumn
        For Each dc In dgvDetails.Columns
            dc.SortMode = DataGridViewColumnSortMode.NotSortable

            ' Underscored database names become readable headers, e.g. Seal_Condition shows as
            ' "Seal Condition"; "#" and "ID" set above contain no underscore and stay unchanged.
            dc.HeaderText = dc.HeaderText.Replace("_", " ")

        Next


        dgvDetails.ClearSelection()

        dgvDetails.AutoResizeColumnHeadersHeight()
        ' Mono sizes the band to the header font alone, and draws no header text in a band lower than its height plus 4.
        dgvDetails.ColumnHeadersHeight = Math.Max(dgvDetails.ColumnHeadersHeight, dgvDetails.ColumnHeadersDefaultCellStyle.Font.Height + 4)
        Exit Sub
' Whatever the error number, execution resumes at the statement after the one that failed.
bye:
        Select Case Err.Number
            Case 91
        End Select
        Resume Next
    End Sub

    ''' <summary>
    ''' Styles an observation or condition table after InternalTable: freezes the code column,
    ''' aligns and retitles measurement columns, hides ID, key and colour columns, pushes free text
    ''' to the end, sorts by SortOrder and colours category, code and reverse distance cells from
    ''' the row data. Errors in any statement are stepped past, so the same routine also runs over
    ''' lateral tables.
    ''' </summary>
    Private Sub GridFormat()
        Dim columnStyle As New DataGridViewCellStyle
        Dim rightStyle As New DataGridViewCellStyle
        Dim centreStyle As New DataGridViewCellStyle
        Dim headerStyle As New DataGridViewCellStyle
        Dim redStyle As New DataGridViewCellStyle
        Dim distanceText As String
        Dim column As DataGridViewColumn
        Dim ccolor As Integer
        Dim row As DataGridViewRow

        On Error GoTo bye
        columnStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        rightStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        redStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        redStyle.ForeColor = Color.DarkRed
        centreStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        centreStyle.Font = New Font("Segoe UI Semibold", 9)

        With dgvDetails
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect

            ' A WSA Code column becomes the frozen identifier and Code is hidden further down;
            ' without it Code is frozen. The wider divider marks the edge of the frozen area.
            If dgvDetails.Columns.Contains("WSA Code") Then

                .Columns("WSA Code").Frozen = True
                .Columns("WSA Code").DividerWidth = 2

            Else
                .Columns("Code").Frozen = True
                .Columns("Code").DividerWidth = 2
            End If


            .Columns("DisplayDistance").DefaultCellStyle = columnStyle
            .Columns("DisplayDistance").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            If mbAllReverse Then
                .Columns("DisplayDistance").HeaderText = "↑" & Chr(160) & mUnitsDistance
            Else
                .Columns("DisplayDistance").HeaderText = mUnitsDistance
            End If


            ' Symbol is an image column; a Nothing NullValue leaves rows without an icon blank
            ' instead of showing the grid's missing-image placeholder.
            If dgvDetails.Columns.Contains("Symbol") Then
                .Columns("Symbol").HeaderText = Nothing
                CType(.Columns("Symbol"), DataGridViewImageColumn).DefaultCellStyle.NullValue = Nothing
            End If

            If .Columns.Contains("Length") Then
                .Columns("Length").DefaultCellStyle = columnStyle

            End If
            .Columns("Code").DefaultCellStyle = centreStyle
            .Columns("Clock").DefaultCellStyle = rightStyle


            If .Columns.Contains("Dimension1") Then
                .Columns("Dimension1").DefaultCellStyle = rightStyle
            End If

            If .Columns.Contains("Frame") Then

                .Columns("Frame").DefaultCellStyle = columnStyle
            End If


            If .Columns.Contains("Quantifications") Then
                .Columns("Quantifications").DefaultCellStyle = rightStyle
            End If

            If .Columns.Contains("Characterisations") Then
                .Columns("Characterisations").DefaultCellStyle = rightStyle
            End If

            If .Columns.Contains("Continuous") Then
                .Columns("Continuous").DefaultCellStyle = rightStyle
            End If

            If .Columns.Contains("WSA Code") Then
                .Columns("WSA Code").DefaultCellStyle = centreStyle
                .Columns("Code").Visible = False
            End If

            If .Columns.Contains("Percentage") Then
                .Columns("Percentage").DefaultCellStyle = rightStyle
            End If

            If .Columns.Contains("Grout") Then
                .Columns("Grout").DefaultCellStyle = rightStyle
                .Columns("Grout").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If

            If .Columns.Contains("Connection Address") Then
                .Columns("Connection Address").HeaderText = "Address"
                .Columns("Connection Address").MinimumWidth = 100
            End If

            If .Columns.Contains("Pass Fail") Then
                .Columns("Pass Fail").HeaderText = "Pressure" & vbCrLf & "Test"
                .Columns("Pass Fail").DefaultCellStyle = rightStyle
                .Columns("Pass Fail").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If

            If .Columns.Contains("Percent") Then
                .Columns("Percent").DefaultCellStyle = rightStyle
                .Columns("Percent").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If

            If .Columns.Contains("Value_Percent") Then
                .Columns("Value_Percent").DefaultCellStyle = rightStyle
                .Columns("Value_Percent").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If

            If .Columns.Contains("Grade") Then
                .Columns("Grade").DefaultCellStyle = rightStyle
                .Columns("Grade").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
            If .Columns.Contains("Score") Then
                .Columns("Score").DefaultCellStyle = rightStyle
                .Columns("Score").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If

            If .Columns.Contains("MH_Component_ID") Then
                .Columns("MH_Component_ID").HeaderText = "Component"
                .Columns("MH_Component_ID").DefaultCellStyle = rightStyle
                .Columns("MH_Component_ID").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If

            ' ID, GUID, key and colour columns stay in the table because selection, deletion,
            ' GetValue and the colour loop below read them; they are only hidden.
            If .Columns.Contains("ConditionID") Then
                .Columns("ConditionID").Visible = False
            End If

            If .Columns.Contains("DetailID") Then
                .Columns("DetailID").Visible = False
            End If

            If .Columns.Contains("ObservationID") Then
                .Columns("ObservationID").Visible = False
            End If

            If .Columns.Contains("ObservationGUID") Then
                .Columns("ObservationGUID").Visible = False
            End If

            If .Columns.Contains("LateralInspectionGUID") Then
                .Columns("LateralInspectionGUID").Visible = False
            End If

            If .Columns.Contains("Frame") Then
                .Columns("Frame").Visible = False
            End If

            If .Columns.Contains("CryptoFrame") Then
                .Columns("CryptoFrame").Visible = False
            End If

            If .Columns.Contains("rowid") Then
                .Columns("rowid").Visible = False
            End If

            If .Columns.Contains("Defect_Type") Then
                .Columns("Defect_Type").Visible = False
            End If

            ' SortOrder is hidden rather than removed because the sort below needs it.
            .Columns("SortOrder").Visible = False

            If .Columns.Contains("PanoramoFrame") Then
                .Columns("PanoramoFrame").Visible = False

            End If

            If .Columns.Contains("ConditionCategories.Color") Then
                .Columns("ConditionCategories.Color").Visible = False
            End If

            If .Columns.Contains("Color") Then
                .Columns("Color").Visible = False
            End If
            If .Columns.Contains("Color1") Then
                .Columns("Color1").Visible = False
            End If

            If .Columns.Contains("DisplayOrder") Then
                .Columns("DisplayOrder").Visible = False
            End If

            If .Columns.Contains("ConditionCodes.Color") Then
                .Columns("ConditionCodes.Color").Visible = False
            End If


            ' The non-breaking space keeps the wrapping header from splitting "Value 1" across
            ' lines.
            If .Columns.Contains("Dimension1") Then
                .Columns("Dimension1").HeaderText = "Value" & Chr(160) & "1"
                .Columns("Dimension1").DefaultCellStyle = rightStyle
                .Columns("Dimension1").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If

            If .Columns.Contains("Size") Then
                .Columns("Size").DefaultCellStyle = rightStyle

            End If

            If .Columns.Contains("Dimension2") Then
                .Columns("Dimension2").HeaderText = "Value" & Chr(160) & "2"
                .Columns("Dimension2").DefaultCellStyle = rightStyle
                .Columns("Dimension2").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If

            If .Columns.Contains("Intrusion") Then
                .Columns("Intrusion").DefaultCellStyle = rightStyle
            End If

            If .Columns.Contains("JointText") Then
                .Columns("JointText").HeaderText = "at Joint"
                .Columns("JointText").DefaultCellStyle = rightStyle
                .Columns("JointText").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
            If .Columns.Contains("StepText") Then
                .Columns("StepText").HeaderText = "Step"
                .Columns("StepText").DefaultCellStyle = rightStyle
                .Columns("StepText").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If

            ' U is the renamed Measured_From_Up flag, exempt from pruning in InternalTable, so it
            ' exists in most loaded tables but is never shown.
            If .Columns.Contains("U") Then
                .Columns("U").Visible = False
            End If
            'new ones
            If .Columns.Contains("Comment") Then
                ' Comment and Remarks take the leftover width and move to the last display
                ' position; Remarks is moved after Comment, so it ends up last when both exist.
                .Columns("Comment").MinimumWidth = 200
                .Columns("Comment").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Columns("Comment").DisplayIndex = .Columns.Count - 1
            End If

            If .Columns.Contains("Remarks") Then
                .Columns("Remarks").MinimumWidth = 200
                .Columns("Remarks").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Columns("Remarks").DisplayIndex = .Columns.Count - 1
            End If

            ' Reapplies the arrow rule so the distance header matches mbAllReverse for the table
            ' just loaded.
            UpdateGridHeaders()
            headerStyle.Font = New Font("Segoe UI Light", dgvDetails.Font.Size + 3)
            headerStyle.ForeColor = Color.WhiteSmoke
            headerStyle.BackColor = Color.Black
            headerStyle.WrapMode = DataGridViewTriState.True
            .ColumnHeadersDefaultCellStyle = headerStyle

        End With

        ' Columns are made non-sortable so that clicking a header cannot reorder rows away from
        ' SortOrder; the popup sorting item can turn sorting back on.
        For Each column In Me.dgvDetails.Columns
            column.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        ' SortOrder is zero-padded text, so ascending string order equals ascending numeric order.
        ' Reverse rows carry a key based on their distance from the other end, which sets them
        ' among the forward rows by position.
        If mbAllReverse Then
            Me.dgvDetails.Sort(dgvDetails.Columns("SortOrder"), System.ComponentModel.ListSortDirection.Ascending)

        Else
            Me.dgvDetails.Sort(dgvDetails.Columns("SortOrder"), System.ComponentModel.ListSortDirection.Ascending)

        End If

        ' Sorting can leave a row selected; clearing it and raising SelectionCleared tell the host
        ' that no row is current after a load.
        dgvDetails.ClearSelection()

        RaiseEvent SelectionCleared()


        'color formatting
        For Each row In dgvDetails.Rows


            ' Colour columns hold a packed 32-bit ARGB integer with alpha in the top byte, as
            ' Color.FromArgb(Int32) reads it. When both category colour columns exist, Color1 is
            ' applied last and wins.
            If dgvDetails.Columns.Contains("ConditionCategories.Color") Then
                ccolor = (CType(row.Cells("ConditionCategories.Color").Value, Int32))
                row.Cells("Category").Style.ForeColor = Color.FromArgb(ccolor)

            End If

            If dgvDetails.Columns.Contains("Color1") Then
                ccolor = (CType(row.Cells("Color1").Value, Int32))
                row.Cells("Category").Style.ForeColor = Color.FromArgb(ccolor)
            End If


            ' The arrow prefix marks a reverse row. In an all-reverse table the arrows were
            ' stripped, so mbAllReverse colours every distance instead.
            distanceText = row.Cells("DisplayDistance").Value.ToString
            If distanceText.StartsWith("↑") Or mbAllReverse Then
                row.Cells("DisplayDistance").Style.ForeColor = Color.DarkRed

            End If

            ' A DBNull colour leaves the code in the default colour. When both code colour columns
            ' exist, the plain Color column is applied last and overrides ConditionCodes.Color.
            ccolor = 0

            If dgvDetails.Columns.Contains("ConditionCodes.Color") Then

                If Not IsDBNull(row.Cells("ConditionCodes.Color").Value) Then
                    ccolor = (CType(row.Cells("ConditionCodes.Color").Value, Int32))

                    row.Cells("Code").Style.ForeColor = Color.FromArgb(ccolor)
                End If

            End If

            If dgvDetails.Columns.Contains("Color") Then
                If Not IsDBNull(row.Cells("Color").Value) Then
                    ccolor = (CType(row.Cells("Color").Value, Int32))

                    row.Cells("Code").Style.ForeColor = Color.FromArgb(ccolor)
                End If
            End If


        Next

        dgvDetails.AutoResizeColumnHeadersHeight()
        ' Mono sizes the band to the header font alone, and draws no header text in a band lower than its height plus 4.
        dgvDetails.ColumnHeadersHeight = Math.Max(dgvDetails.ColumnHeadersHeight, dgvDetails.ColumnHeadersDefaultCellStyle.Font.Height + 4)
        Exit Sub
bye:
        Select Case Err.Number
            Case 91
        End Select
        Resume Next

    End Sub

    Private Function ColorFromInteger(ByVal iColor As Int32) As Color
        Color.FromArgb(iColor)
    End Function

    ''' <summary>
    ''' Converts a stored value to display text in the big or small display unit. numberFormat
    ''' applies only to big units, and small units are rounded to whole numbers. Example: 10 stored
    ''' feet with a meters display and mask "0.0" gives "3.0", or "3.0 m" when bDisplayUnits is set.
    ''' 6 stored inches shown in millimetres gives "152".
    ''' </summary>
    Private Function ConvertForDisplay_Format(ByVal dbValue As Single, ByVal bDisplayBig As Boolean, ByVal numberFormat As String, ByVal bDisplayUnits As Boolean) As String
        Dim result As String, unitLabel As String


        'DBUnits are either ft/in or meters
        Select Case mDBUnits
            Case UnitSystem.feet_and_inches
                'two systems only - imperial or big-small
                If bDisplayBig Then
                    If mDisplayUnitsBig = Units.meters Then
                        result = (dbValue * 0.3048).ToString(numberFormat)
                    ElseIf mDisplayUnitsBig = Units.millimeters Then
                        result = (dbValue * 304.8).ToString(numberFormat)
                    Else
                        result = dbValue.ToString(numberFormat)
                    End If
                Else
                    If mDisplayUnitsSmall = Units.millimeters Then
                        ' Rounding away from zero sends an exact half upward, e.g. 2.5 becomes 3
                        ' instead of the default round-to-even 2.
                        result = Math.Round(dbValue * 25.4, 0, MidpointRounding.AwayFromZero).ToString
                    Else
                        result = dbValue.ToString
                    End If
                End If
            Case UnitSystem.meters_and_millimeters

                If bDisplayBig Then ' metres / feet only
                    If mDisplayUnitsBig = Units.feet Then
                        result = (dbValue / 0.3048).ToString(numberFormat)
                    ElseIf mDisplayUnitsBig = Units.millimeters Then
                        result = (dbValue * 1000).ToString(numberFormat)
                    Else
                        result = dbValue.ToString(numberFormat)
                    End If
                Else
                    If mDisplayUnitsSmall = Units.inches Then
                        result = Math.Round(dbValue / 25.4, 0, MidpointRounding.AwayFromZero).ToString
                    Else
                        result = dbValue.ToString
                    End If
                End If

            Case UnitSystem.millimeters_only
                'two systems only - imperial or big-small
                If bDisplayBig Then
                    If mDisplayUnitsBig = Units.meters Then
                        ' Stored millimetres: 2500 shows as 2.5 in meters, and as 2500 / 1000 /
                        ' 0.3048, about 8.2, in feet.
                        result = (dbValue / 1000 * 1).ToString(numberFormat)
                    ElseIf mDisplayUnitsBig = Units.millimeters Then
                        result = dbValue.ToString(numberFormat)
                    Else
                        result = (dbValue / 1000 / 0.3048).ToString(numberFormat)
                    End If
                Else
                    If mDisplayUnitsSmall = Units.inches Then
                        result = Math.Round(dbValue / 25.4, 0, MidpointRounding.AwayFromZero).ToString
                    Else
                        result = dbValue.ToString
                    End If
                End If

            ' A system outside the three cases shows the raw value and suppresses the unit label.
            Case Else
                result = dbValue.ToString
                bDisplayUnits = False

        End Select

        If bDisplayUnits Then
            If bDisplayBig Then
                ' The label is chosen from the numeric value of the text so that singular forms
                ' apply to exactly 1; Val reads the number at the start of the string.
                unitLabel = UnitsLabel(CSng(Val(result)), mDisplayUnitsBig)
            Else

                unitLabel = UnitsLabel(CSng(Val(result)), mDisplayUnitsSmall)
            End If
            If Not String.IsNullOrEmpty(unitLabel) Then
                result = result & " " & unitLabel
            End If
        End If

        ConvertForDisplay_Format = result

    End Function

    ''' <summary>
    ''' Converts an entered value back to a metric base: lengths to millimetres, gallons to litres
    ''' and psi to kPa, with every other unit passed through. Example: 3 ft gives 3 × 25.4 × 12 =
    ''' 914.4 mm, and 10 psi gives about 68.95 kPa. Being Shared, it does not consult mDBUnits, so
    ''' its result is metric whatever the stored system.
    ''' </summary>
    Public Overloads Shared Function ConvertForDB(ByVal displayValue As Decimal, ByVal displayUnits As Units) As Decimal

        Select Case displayUnits
            Case Units.millimeters 'no conversion
                ConvertForDB = displayValue

            Case Units.meters 'meters to millimeters multiply by 1000
                ConvertForDB = displayValue * 1000


            Case Units.inches 'inches to millimeters
                ConvertForDB = CDec(CDbl(displayValue) * 25.4)

            Case Units.feet 'feet to inches multiply by twelve and then to millimeters
                ConvertForDB = CDec(CDbl(displayValue) * 25.4 * 12)

            Case Units.gallons 'gallons to litres
                ConvertForDB = CDec(CDbl(displayValue) * 3.78541)
            Case Units.litres 'no conversion
                ConvertForDB = displayValue

            Case Units.psi 'psi to kilopascals
                ConvertForDB = CDec(CDbl(displayValue) * 6.89475729)
            Case Units.kPa
                ConvertForDB = displayValue


            Case Units.degrees
                ConvertForDB = displayValue
            Case Units.vermin
                ConvertForDB = displayValue
            Case Units.unspecified
                ConvertForDB = displayValue
            Case Else
                ConvertForDB = displayValue
        End Select
    End Function

    ''' <summary>
    ''' Converts a stored value between two units and appends the display unit label. Millimetre and
    ''' inch results are rounded to the given number of decimals, while meter, feet, volume and
    ''' pressure results use a mask with that many decimals. Pairs with no case, such as feet to
    ''' feet or inches to inches, fall back to the raw value. Example: 300 mm in inches with 0
    ''' decimals gives "12 in", and 2.5 m in feet with 2 decimals gives "8.20 ft".
    ''' </summary>
    Public Shared Function ConvertForDisplay_Decimals(ByVal dbValue As Double, ByVal dbUnits As Units, ByVal displayUnits As Units, ByVal decimals As Integer) As String
        Dim unitName As String, result As String
        Dim mask As String = "0.0"

        ' A decimals value of 0 or less keeps the "0.0" mask, so masked results show at least one
        ' decimal; 3 gives "0.000".
        If decimals > 0 Then
            mask = New String("0"c, decimals)
            mask = "0." & mask
        End If

        Select Case dbUnits
            Case Units.millimeters
                Select Case displayUnits
                    Case Units.millimeters
                        result = Math.Round(dbValue, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.meters
                        result = (dbValue / 1000).ToString(mask)
                    Case Units.inches
                        result = Math.Round(dbValue / 25.4, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.feet
                        result = (dbValue / 25.4 / 12).ToString(mask)
                    Case Else
                        result = dbValue.ToString
                End Select
            Case Units.meters
                Select Case displayUnits
                    Case Units.millimeters
                        result = Math.Round(dbValue * 1000, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.inches
                        result = Math.Round(dbValue * 39.3701, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.feet
                        result = (dbValue * 3.28084).ToString(mask)
                    Case Units.meters
                        result = dbValue.ToString(mask)
                    Case Else
                        result = dbValue.ToString
                End Select

            Case Units.inches
                Select Case displayUnits

                    Case Units.millimeters
                        result = Math.Round(dbValue * 25.4, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.meters
                        result = (dbValue * 0.0254).ToString(mask)

                    Case Units.feet
                        result = (dbValue / 12).ToString(mask)
                    Case Else
                        result = dbValue.ToString
                End Select

            Case Units.feet

                Select Case displayUnits
                    Case Units.millimeters
                        result = Math.Round(dbValue * 304.8, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.meters
                        result = (dbValue * 0.3048).ToString(mask)
                    Case Units.inches
                        result = Math.Round(dbValue * 12, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Else
                        result = dbValue.ToString
                End Select
            Case Units.gallons
                Select Case displayUnits
                    Case Units.litres
                        result = (dbValue * 3.78541).ToString(mask)
                    Case Else
                        result = dbValue.ToString
                End Select
            Case Units.litres
                Select Case displayUnits
                    Case Units.gallons
                        result = (dbValue / 3.78541).ToString(mask)
                    Case Else
                        result = dbValue.ToString
                End Select
            Case Units.psi
                Select Case displayUnits
                    Case Units.kPa
                        result = (dbValue * 6.89475729).ToString(mask)
                    Case Else
                        result = dbValue.ToString
                End Select

            Case Units.kPa
                Select Case displayUnits
                    Case Units.psi
                        result = (dbValue / 6.89475729).ToString(mask)
                    Case Else
                        result = dbValue.ToString
                End Select
            Case Units.degrees
                result = dbValue.ToString
            Case Units.vermin
                result = dbValue.ToString
            Case Units.unspecified
                ' An unspecified source also makes the display unspecified, so the value is only
                ' rounded and gets no label.
                displayUnits = Units.unspecified
                result = Math.Round(dbValue, decimals, MidpointRounding.AwayFromZero).ToString
            Case Else
                result = dbValue.ToString
        End Select


        ' Val reads the number at the start of the converted text, so the choice between "degree"
        ' and "degrees" follows the shown, rounded value.
        unitName = UnitsLabel(CSng(Val(result)), displayUnits)
        If unitName.Length > 0 Then result = result & " " & unitName

        ConvertForDisplay_Decimals = result

    End Function


    ''' <summary>
    ''' Short label per unit. Only degrees and litres have a singular form, used when the value is
    ''' exactly 1, and unlabelled units give an empty string, which callers test before adding a
    ''' space.
    ''' </summary>
    Private Shared Function UnitsLabel(ByVal dbvalue As Single, ByVal du As Units) As String
        Select Case du
            Case Units.degrees
                If dbvalue = 1 Then
                    UnitsLabel = "degree"
                Else
                    UnitsLabel = "degrees"
                End If

            Case Units.feet
                UnitsLabel = "ft"
            Case Units.gallons
                UnitsLabel = "gal"
            Case Units.inches
                UnitsLabel = "in"
            Case Units.kPa
                UnitsLabel = "kPa"
            Case Units.litres
                If dbvalue = 1 Then
                    UnitsLabel = "litre"
                Else
                    UnitsLabel = "litres"
                End If
            Case Units.meters
                UnitsLabel = "m"
            Case Units.millimeters
                UnitsLabel = "mm"
            Case Units.psi
                UnitsLabel = "psi"
            Case Units.vermin
                UnitsLabel = "vermin"
            Case Else
                UnitsLabel = ""
        End Select
    End Function

#Region "Populate"
    ''' <summary>
    ''' Kind of rows bound; the popup delete branches on riDetails and riLaterals, and riDetails is
    ''' the default value.
    ''' </summary>
    Private Enum RowItems
        riDetails
        riLaterals
        riConnections
    End Enum

    ''' <summary>
    ''' Prepares a connections table in place. It renames Clock_Position and Rim_To_Invert and
    ''' deletes InspectionID along with every column that holds no meaningful value, keeping
    ''' Comments even when empty. It then orders Pipe_Number, Structure_ID, Direction, Depth, Clock,
    ''' Diam_1 and Diam_2 from the left and moves Comment to the end.
    ''' </summary>
    Private Function InternalTableConnections(ByVal dt As DataTable) As DataTable
        Dim dr As DataRow
        Dim dc As DataColumn
        Dim sCol As String
        Dim bFound As Boolean
        Dim sValue As String
        Dim mDeleteColumns As New List(Of String)
        Dim gDefault As Guid 'just an empty Guid
        Dim d As DataTable
        On Error GoTo bye
        If dt Is Nothing Then
            InternalTableConnections = Nothing
            Exit Function
        End If

        ' d and dt refer to the same DataTable object, so renaming and removing columns changes
        ' the caller's table, and the value returned is that same table.
        d = dt


        d.Columns("Clock_Position").ColumnName = "Clock"
        If d.Columns.Contains("Rim_To_Invert") Then
            d.Columns("Rim_To_Invert").ColumnName = "Depth"
        End If



        'making a list of columns to delete is more efficient.
        mDeleteColumns.Add("InspectionID")

        ' A column counts as used when any row holds a True boolean, a positive number, a
        ' non-empty string other than FALSE in any case, or a non-empty Guid. Columns of other
        ' types, such as dates or decimals, never count as used, and a table with no rows loses
        ' every column except Comments.
        For Each dc In d.Columns

            bFound = False
            For Each dr In d.Rows

                ' Are there any non-empty rows in this Column (field)?
                Select Case dc.DataType.Name
                    Case "Boolean"
                        If Not IsDBNull(dr(dc)) Then
                            If CBool(dr(dc)) Then
                                bFound = True
                                Exit For

                            End If
                        End If


                    Case "Double", "Single", "Int32", "Int16", "Int64"
                        ''begin a numeric check
                        If Not IsDBNull(dr(dc)) Then
                            ' Zero or negative numbers count as empty, so a column of zeros is
                            ' dropped; names containing Percent are the exception, where any
                            ' non-null number keeps the column.
                            If CSng(dr(dc)) > 0 Then
                                bFound = True
                                Exit For
                            Else
                                'exception to zero condition!
                                If dc.ColumnName.Contains("Percent") Then

                                    bFound = True
                                    Exit For
                                End If
                            End If

                        End If
                    Case "String"
                        sValue = dr(dc).ToString

                        If sValue.Length > 0 Then
                            If sValue.ToUpper <> "FALSE" Then
                                bFound = True
                                Exit For

                            End If
                        End If
                    Case "Guid"
                        If Not IsDBNull(dr(dc)) Then
                            If CType(dr(dc), Guid) <> gDefault Then
                                bFound = True
                                Exit For
                            End If
                        End If
                End Select


            Next

            ' Removal waits until the scan ends, because removing from d.Columns while enumerating
            ' it would break the For Each.
            If Not bFound AndAlso dc.ColumnName <> "Comments" Then
                mDeleteColumns.Add(dc.ColumnName)
            End If
        Next

        For Each sCol In mDeleteColumns
            If d.Columns.Contains(sCol) Then
                d.Columns.Remove(sCol)
            End If
        Next

        'angular clock column moved back to the left all the way
        If d.Columns.Contains("Diam_2") Then
            d.Columns("Diam_2").SetOrdinal(0)
        End If
        If d.Columns.Contains("Diam_1") Then
            d.Columns("Diam_1").SetOrdinal(0)
        End If
        ' Each SetOrdinal(0) pushes a column to the far left, so the last one moved ends up first,
        ' giving the order Pipe_Number, Structure_ID, Direction, Depth, Clock, Diam_1, Diam_2.
        d.Columns("Clock").SetOrdinal(0)

        If d.Columns.Contains("Depth") Then
            d.Columns("Depth").SetOrdinal(0)
        End If

        If d.Columns.Contains("Direction") Then
            d.Columns("Direction").SetOrdinal(0)
        End If

        If d.Columns.Contains("Structure_ID") Then
            d.Columns("Structure_ID").SetOrdinal(0)
        End If

        If d.Columns.Contains("Pipe_Number") Then
            d.Columns("Pipe_Number").SetOrdinal(0)

        End If

        If d.Columns.Contains("Comment") Then
            d.Columns("Comment").SetOrdinal(d.Columns.Count - 1)
        End If

        InternalTableConnections = dt

        Exit Function

bye:
        Select Case Err.Number
            Case 91
        End Select
        Resume Next
    End Function

    ''' <summary>
    ''' Prepares a lateral table in place. It renames source columns to display names and keeps only
    ''' distance, clock, size, material, comment, LSR, starting manhole, lateral GUID and length.
    ''' Distance goes first and the lateral GUID last.
    ''' </summary>
    Private Function InternalTableLaterals(ByVal dt As DataTable) As DataTable
        On Error GoTo bye
        Dim dc As DataColumn, sCol As String
        Dim mDeleteColumns As New List(Of String)

        If dt Is Nothing Then Return Nothing


        Dim d As DataTable

        d = dt

        ' A missing source column makes its rename fail, and the error handler moves on to the
        ' next statement.
        d.Columns("Distance").ColumnName = "DisplayDistance"
        d.Columns("Clock_Position").ColumnName = "Clock"
        d.Columns("Additional_Info").ColumnName = "Comment"
        d.Columns("Lateral_Segment_Reference").ColumnName = "LSR"
        d.Columns("Starting_Manhole").ColumnName = "Starting MH"

        If d.Columns.Contains("Total_Length") Then
            d.Columns("Total_Length").ColumnName = "Length"
        End If


        'unknown columns are deleted because they add no information to the listing
        For Each dc In dt.Columns
            ' Old and new names are both listed, so a column keeps its place in the table
            ' whichever name it has when this loop runs; every other column is queued for removal.
            Select Case dc.ColumnName
                Case "Distance"
                Case "DisplayDistance"
                Case "Clock"
                Case "Size"
                Case "Material"
                Case "Additional_Info"
                Case "Comment"
                Case "LSR"
                Case "Starting MH"
                Case "LateralInspectionGUID"
                Case "Length"
                Case "Total_Length"
                Case Else
                    mDeleteColumns.Add(dc.ColumnName)
            End Select
        Next

        For Each sCol In mDeleteColumns
            If d.Columns.Contains(sCol) Then
                d.Columns.Remove(sCol)
            End If
        Next

        ' The successive SetOrdinal(0) calls give DisplayDistance, Clock, LSR, Size, Material and
        ' Length from the left, followed by Starting MH, then Comment and the lateral GUID at the
        ' end.
        d.Columns("Length").SetOrdinal(0)
        d.Columns("Material").SetOrdinal(0)
        d.Columns("Size").SetOrdinal(0)
        d.Columns("LSR").SetOrdinal(0)
        d.Columns("Clock").SetOrdinal(0)
        d.Columns("DisplayDistance").SetOrdinal(0)

        d.Columns("Comment").SetOrdinal(d.Columns.Count - 1)

        If d.Columns.Contains("LateralInspectionGUID") Then
            d.Columns("LateralInspectionGUID").SetOrdinal(d.Columns.Count - 1)
        End If

        InternalTableLaterals = dt

        Exit Function

bye:
        Select Case Err.Number
            Case 91
        End Select
        Resume Next

    End Function

    ''' <summary>
    ''' Reshapes an observation or condition table in place for display. It chooses the code column
    ''' and adds derived columns: clock, length, distance, reverse distance, sort key, joint and
    ''' step ticks, symbol and combined quantifications and characterisations. It fills them row by
    ''' row while counting access points, then merges paired continuous rows. It then removes listed
    ''' and unused columns and renames source columns to the names GridFormat and CellFormatting
    ''' expect. Source columns read by later steps are deleted only at the end, after every row has
    ''' been processed.
    ''' </summary>
    Private Function InternalTable(ByVal dt As DataTable) As DataTable
        On Error GoTo bye
        'MUST BE AN INSPECTION OR CONDITION TABLE, here
        Dim dr As DataRow
        Dim dc As DataColumn
        Dim sCol As String
        Dim bFound As Boolean
        Dim sValue As String
        Dim bAllReverse As Boolean
        Dim bAllNormal As Boolean
        Dim bReverse As Boolean
        Dim c As Long
        Dim fDistance As Single
        Dim mDeleteColumns As New List(Of String)
        Dim gDefault As Guid 'just an empty Guid
        Dim d As DataTable

        If dt Is Nothing Then
            Return Nothing
        End If

        ' As in the other loaders, d and dt are the same object, so the caller's table is changed
        ' in place.
        d = dt

        ' Code column priority: Details.ConditionCode, then ConditionCode when BaseCode exists,
        ' with BaseCode kept as its own column, then MACP_Code, else ConditionCode. The chosen
        ' column is renamed Code at the end.
        If dt.Columns.Contains("Details.ConditionCode") Then
            mCodeColumnName = "Details.ConditionCode"
        Else
            If dt.Columns.Contains("BaseCode") Then
                mCodeColumnName = "BaseCode"
                mCodeColumnName = "ConditionCode"
            Else
                If dt.Columns.Contains("MACP_Code") Then

                    mCodeColumnName = "MACP_Code"
                Else
                    mCodeColumnName = "ConditionCode"
                End If
            End If
        End If

        'making a list of columns to delete is more efficient.
        '   collecting here manhole-specific columns that are being phased out
        mDeleteColumns.Add("RunID")
        mDeleteColumns.Add("InspectionID")
        mDeleteColumns.Add("InspectionGUID")
        mDeleteColumns.Add("LateralInspectionGUID")
        mDeleteColumns.Add("ConnectionID")
        mDeleteColumns.Add("ConnectionGUID")
        mDeleteColumns.Add("MHID")
        mDeleteColumns.Add("MHGUID")

        ' THE GOAL is to remove all columns that do not at least have SOME data in them.

        mDeleteColumns.Add("Position_From")
        ' Position and clock sources go because ClockPositions merges them into Clock, and Footage
        ' and Distance go because DisplayDistance now holds the distance; the row loop still reads
        ' them, since the deletion runs after it.
        mDeleteColumns.Add("Position_To")
        mDeleteColumns.Add("Clock_At_From")
        mDeleteColumns.Add("Clock_To")
        mDeleteColumns.Add("Footage")
        mDeleteColumns.Add("Distance")

        mDeleteColumns.Add("Used")
        mDeleteColumns.Add("Used1")
        mDeleteColumns.Add("ConditionCategories.Used")
        mDeleteColumns.Add("ConditionCodes.Used")
        mDeleteColumns.Add("Print")
        mDeleteColumns.Add("ConditionCodes.ConditionCode")

        mDeleteColumns.Add("ConditionCode1")
        mDeleteColumns.Add("ConditionCategories.ConditionCategory")
        mDeleteColumns.Add("ConditionCategory1")

        mDeleteColumns.Add("ModifierRequired")
        mDeleteColumns.Add("Connection")
        mDeleteColumns.Add("Manhole")
        mDeleteColumns.Add("InspectionType")
        mDeleteColumns.Add("Structural")
        mDeleteColumns.Add("Default")
        mDeleteColumns.Add("Modifiers.Used")
        mDeleteColumns.Add("DefaultSeverity")

        ' Continuous and Distance_To are dropped only for tables that have Distance_To, where
        ' ContinuousNormalize has already turned them into Length values and merged rows.
        If dt.Columns.Contains("Distance_To") Then
            mDeleteColumns.Add("Continuous")
            mDeleteColumns.Add("Distance_To")
        End If

        mDeleteColumns.Add("Joint_Number") 'we now summarise jointtext
        mDeleteColumns.Add("Joint")
        mDeleteColumns.Add("Step")
        mDeleteColumns.Add("LastModified")

        mDeleteColumns.Add("Quantification_1") 'Removing because these are replaced by Combined Quantifications
        mDeleteColumns.Add("Quantification_2")
        mDeleteColumns.Add("Characterisation_1") 'Removing because these are replaced by Combined Characterisations
        mDeleteColumns.Add("Characterisation_2")

        mDeleteColumns.Add("ConstrainedField") 'deprecate
        mDeleteColumns.Add("ConstrainedFieldValues")
        mDeleteColumns.Add("ConstrainedFieldIncrement")

        mDeleteColumns.Add("DisplayOrder")
        mDeleteColumns.Add("Family")


        'let's add some columns, then, shall we?
        d.Columns.Add("Clock", Type.GetType("System.String"))
        ' The derived columns are text, including Length and the sort key, so pruning tests them
        ' as strings and an all-empty derived column is removed like any other.
        d.Columns.Add("Length", Type.GetType("System.String"))

        d.Columns.Add("DisplayDistance", GetType(String))
        ' The reverse column's name is the header text itself, so it shows "(rev.)" without any
        ' retitling.
        d.Columns.Add(mReverseColumnHeader, Type.GetType("System.String"))
        d.Columns.Add("SortOrder", Type.GetType("System.String"))

        d.Columns.Add("JointText", Type.GetType("System.String"))
        d.Columns.Add("StepText", Type.GetType("System.String"))

        ' Holds an icon for rows whose Distance_To is not beyond their Distance;
        ' ContinuousNormalize fills it.
        d.Columns.Add("Symbol", GetType(Image))

        'Let's refine the ordering of the columns in the table for better user experience.
        If d.Columns.Contains("Percentage") Then
            ' Each SetOrdinal(0) moves a column to the far left, so those moved last end up first.
            ' The leading order becomes Symbol, DisplayDistance, the reverse column, Distance_To,
            ' Length, the code column, BaseCode, Continuous, Characterisations, Quantifications,
            ' the category columns, Clock, Dimension1, Dimension2, Value_Percent, Percentage.
            d.Columns("Percentage").SetOrdinal(0)
        End If

        If d.Columns.Contains("Value_Percent") Then
            d.Columns("Value_Percent").SetOrdinal(0)
        End If

        If d.Columns.Contains("Dimension2") Then
            d.Columns("Dimension2").SetOrdinal(0)
        End If

        If d.Columns.Contains("Dimension1") Then
            d.Columns("Dimension1").SetOrdinal(0)
        End If

        If d.Columns.Contains("Clock") Then
            d.Columns("Clock").SetOrdinal(0)
        End If

        If d.Columns.Contains("ConditionCodes.ConditionCategory") Then
            d.Columns("ConditionCodes.ConditionCategory").SetOrdinal(0)
        End If

        If d.Columns.Contains("ConditionCategory") Then
            d.Columns("ConditionCategory").SetOrdinal(0)
        End If

        ' The combined column is added only when both source parts exist. It is filled from them
        ' in the row loop, and the parts are then removed.
        If dt.Columns.Contains("Quantification_1") AndAlso dt.Columns.Contains("Quantification_2") Then

            d.Columns.Add("Quantifications")
            d.Columns("Quantifications").SetOrdinal(0)
        End If

        If dt.Columns.Contains("Characterisation_1") AndAlso dt.Columns.Contains("Characterisation_2") Then

            d.Columns.Add("Characterisations")
            d.Columns("Characterisations").SetOrdinal(0)
        End If

        If d.Columns.Contains("Continuous") Then
            d.Columns("Continuous").SetOrdinal(0)
        End If

        If dt.Columns.Contains("BaseCode") Then
            d.Columns("BaseCode").SetOrdinal(0)
        End If


        'now move columns to the beginning
        d.Columns(mCodeColumnName).SetOrdinal(0)

        d.Columns("Length").SetOrdinal(0)

        If d.Columns.Contains("Distance_To") Then
            d.Columns("Distance_To").SetOrdinal(0)

        End If

        If d.Columns.Contains(mReverseColumnHeader) Then
            d.Columns(mReverseColumnHeader).SetOrdinal(0)
        End If

        d.Columns("DisplayDistance").SetOrdinal(0)

        d.Columns("Symbol").SetOrdinal(0)

        'and comment to the end
        If d.Columns.Contains("Description") Then
            ' Moving each to Count-1 in turn leaves them at the right end in the order
            ' Description, Comment, DetailID, ObservationID, ObservationGUID, ConditionID.
            d.Columns("Description").SetOrdinal(d.Columns.Count - 1)
        End If

        If d.Columns.Contains("Comment") Then
            d.Columns("Comment").SetOrdinal(d.Columns.Count - 1)
        End If

        If d.Columns.Contains("DetailID") Then
            d.Columns("DetailID").SetOrdinal(d.Columns.Count - 1)
        End If

        If d.Columns.Contains("ObservationID") Then
            d.Columns("ObservationID").SetOrdinal(d.Columns.Count - 1)

        End If

        If d.Columns.Contains("ObservationGUID") Then
            d.Columns("ObservationGUID").SetOrdinal(d.Columns.Count - 1)

        End If
        If d.Columns.Contains("ConditionID") Then
            d.Columns("ConditionID").SetOrdinal(d.Columns.Count - 1)

        End If

        ' The statistics are computed from scratch on every load.
        mTotalAccessPoints = 0
        mSurveyAbandoned = False
        mFarthestAP = 0

        For Each dr In d.Rows

            ' Writes the combined from-to clock text into the new Clock column, e.g. positions 3
            ' and 9 become "3-9".
            ClockPositions(dr)

            'Combined Quantifications here
            If dt.Columns.Contains("Quantifications") Then
                ' The test is on dt, which is d, so it sees the column added above.
                dr.Item("Quantifications") = CombinedQuant(dr)
            End If

            'Combined Characterisations here
            If dt.Columns.Contains("Characterisations") Then
                dr.Item("Characterisations") = CombinedCharacterisations(dr)
            End If

            'need to strip stuff out of basecode, for groups
            If d.Columns.Contains("BaseCode") Then
                ' Keeps only the text after the last em dash of BaseCode, or Nothing when there is
                ' none.
                dr.Item("BaseCode") = WSAGroupCode(dr.Item("BaseCode").ToString)
            End If

            'MS-2003 reverse logic
            If d.Columns.Contains("Measured_From_Up") Then
                ' A False Measured_From_Up marks a reverse row. Without that column bReverse stays
                ' False, so every row is treated as forward.
                bReverse = Not CBool(dr("Measured_From_Up"))
            End If
            ' These accumulate across rows: bAllReverse becomes True once any row is reverse, and
            ' bAllNormal once any row is not.
            bAllReverse = bAllReverse Or bReverse
            bAllNormal = bAllNormal Or Not bReverse

            ' Footage takes precedence over Distance; when neither exists, fDistance keeps the
            ' previous row's value.
            If d.Columns.Contains("Footage") Then
                fDistance = CSng(dr("Footage"))
            ElseIf d.Columns.Contains("Distance") Then
                fDistance = CSng(dr("Distance"))
            End If

            '  MS-2003 says that you can only have one frame...
            If d.Columns.Contains("VideoFrameNumber") Then
                If IsDBNull(dr("VideoFrameNumber")) Then
                    If Not IsDBNull(dr("VideoFrame")) Then


                        c = DecryptedFrame(dr("VideoFrame").ToString)


                    Else
                        c = 0
                    End If
                Else
                    c = CLng(dr("VideoFrameNumber"))

                End If
            End If

            If d.Columns.Contains("ConditionCategory") Then
                ' Access point rows raise the count and may extend mFarthestAP, compared in stored
                ' units.
                If dr("ConditionCategory").ToString = "Access Points" Then
                    mTotalAccessPoints += 1
                    'if it's an access point, check the length
                    If fDistance > mFarthestAP Then
                        mFarthestAP = fDistance

                    End If
                End If
            End If

            ' An "MSA" code marks the survey abandoned.
            If dr(mCodeColumnName).ToString = "MSA" Then
                mSurveyAbandoned = True

            End If


            ' Reverse rows show the stored distance with an arrow. Their sort key uses the
            ' distance from the other end, with the frame inverted so that later frames sort first
            ' at equal distance. Example: segment length 100, distance 30 and frame 340 give
            ' "000070.0_999659".
            If bReverse Then
                dr("DisplayDistance") = "↑ " & fDistance
                If mSegmentLength > 0 And mSegmentLength >= fDistance Then
                    Dim fReverse As Single
                    fReverse = mSegmentLength - fDistance

                    dr("SortOrder") = fReverse.ToString("000000.0") & "_" & (999999 - c).ToString("000000")
                Else
                    ' With a segment length of zero or shorter than the distance, the key is
                    ' 999999.9 minus the distance, which places the row after the forward rows;
                    ' e.g. distance 30 gives "999969.9_" followed by the inverted frame.
                    Dim fReverse1 As Single = 999999.9F - fDistance
                    dr("SortOrder") = fReverse1.ToString("000000.0") & "_" & (999999 - c).ToString("000000")
                End If
            Else
                ' Forward rows: distance 12.5 at frame 340 gives key "000012.5_000340", and with a
                ' segment length of 100 the reverse column shows "087.5", the distance from the
                ' other end.
                dr("DisplayDistance") = fDistance
                dr("SortOrder") = fDistance.ToString("000000.0") & "_" & c.ToString("000000")

                If mSegmentLength > 0 And mSegmentLength >= fDistance Then
                    Dim fReverse As Single = mSegmentLength - fDistance
                    dr(mReverseColumnHeader) = fReverse.ToString("000.0")
                End If
            End If


            ' The grout volume is written back rounded to one decimal, e.g. 2.26 becomes 2.3.
            If d.Columns.Contains("Grout_Volume") Then
                If Not IsDBNull(dr("Grout_Volume")) Then
                    Dim fGrout As Single = CSng(dr("Grout_Volume"))
                    dr("Grout_Volume") = fGrout.ToString("0.0")
                End If
            End If

            'Summarize Joint_Number
            If d.Columns.Contains("Joint_Number") Then
                If Not IsDBNull(dr("Joint_Number")) Then
                    ' A Joint_Number of "J" becomes a tick in JointText and the number cell is
                    ' cleared.
                    If dr("Joint_Number").ToString = "J" Then
                        dr("JointText") = "✓"
                        dr("Joint_Number") = DBNull.Value
                    End If
                End If
            End If

            'Summarize Joint
            If d.Columns.Contains("Joint") Then
                ' Boolean Joint and Step flags become a tick or nothing in the summary columns,
                ' and a DBNull Joint counts as unticked.
                If d.Columns("Joint").DataType.Name = "Boolean" Then
                    If IsDBNull(dr("Joint")) Then
                        dr("JointText") = Nothing
                    Else
                        If CBool(dr("Joint")) Then
                            dr("JointText") = "✓"
                        Else
                            dr("JointText") = Nothing
                        End If
                    End If
                End If
            End If


            'Summarize Steps  
            If d.Columns.Contains("Step") Then
                If d.Columns("Step").DataType.Name = "Boolean" Then
                    If CBool(dr("Step")) Then
                        dr("StepText") = "✓"
                    Else
                        dr("StepText") = Nothing
                    End If
                End If
            End If

        Next

        ' Only when every row is reverse are the arrows stripped and mbAllReverse set, so the
        ' header carries a single arrow and GridFormat colours every distance.
        If bAllReverse And Not bAllNormal Then
            For Each dr In d.Rows
                dr("DisplayDistance") = dr("DisplayDistance").ToString.Replace("↑ ", "")
            Next

            mbAllReverse = True
        End If

        ' Runs before pruning so it can still read Distance, Distance_To and the position columns
        ' that are about to be deleted.
        ContinuousNormalize(d)

        ' This is the same used-column test as for connections, plus Image columns that count as
        ' used when any cell is non-null. Comment, Measured_From_Up and Remarks survive even when
        ' empty, but a table with no rows loses every column.
        For Each dc In d.Columns
            bFound = False
            For Each dr In d.Rows

                ' Are there any non-empty rows in this Column (field)?
                Select Case dc.DataType.Name
                    Case "Boolean"
                        If Not IsDBNull(dr(dc)) Then
                            If CBool(dr(dc)) Then
                                bFound = True
                                Exit For

                            End If
                        End If


                    Case "Double", "Single", "Int32", "Int16", "Int64"
                        ''begin a numeric check
                        If Not IsDBNull(dr(dc)) Then
                            If CSng(dr(dc)) > 0 Then
                                bFound = True
                                Exit For
                            Else
                                'exception to zero condition!
                                If dc.ColumnName.Contains("Percent") Then

                                    bFound = True
                                    Exit For
                                End If
                            End If

                        End If
                    Case "String"
                        sValue = dr(dc).ToString

                        If sValue.Length > 0 Then
                            If sValue.ToUpper <> "FALSE" Then
                                bFound = True
                                Exit For

                            End If
                        End If
                    Case "Guid"
                        If Not IsDBNull(dr(dc)) Then
                            If CType(dr(dc), Guid) <> gDefault Then
                                bFound = True
                                Exit For
                            End If

                        End If
                    Case "Image"
                        If Not IsDBNull(dr(dc)) Then
                            bFound = True
                        End If
                End Select
            Next

            If d.Rows.Count = 0 Then
                mDeleteColumns.Add(dc.ColumnName)
            ElseIf Not bFound AndAlso dc.ColumnName <> "Comment" AndAlso dc.ColumnName <> "Measured_From_Up" AndAlso dc.ColumnName <> "Remarks" Then
                mDeleteColumns.Add(dc.ColumnName)
            End If
        Next


        ' Deletion comes after the scan because removing from d.Columns inside the For Each would
        ' break it. Names already gone or listed twice are skipped by the Contains check.
        For Each sCol In mDeleteColumns
            If d.Columns.Contains(sCol) Then
                d.Columns.Remove(sCol)
            End If
        Next


        ' These renames give the fixed names that the formatter, the selection handler and
        ' RefreshStats look up: Frame, CryptoFrame, Code, Percent, WSA Code, U, Grout, Score,
        ' Category, Dimension1 and Dimension2.
        If d.Columns.Contains("VideoFrameNumber") Then
            d.Columns("VideoFrameNumber").ColumnName = "Frame"
        End If

        If d.Columns.Contains("VideoFrame") Then
            d.Columns("VideoFrame").ColumnName = "CryptoFrame"
        End If

        ' The chosen code column becomes Code only here, after ContinuousNormalize has finished
        ' using mCodeColumnName.
        d.Columns(mCodeColumnName).ColumnName = "Code"

        If d.Columns.Contains("Percentage") Then
            d.Columns("Percentage").ColumnName = "Percent"
        End If


        If d.Columns.Contains("Value_Percent") Then
            d.Columns("Value_Percent").ColumnName = "Percent"
        End If


        If d.Columns.Contains("BaseCode") Then
            d.Columns("BaseCode").ColumnName = "WSA Code"
        End If

        ' Measured_From_Up survives pruning, so it is renamed U, which GridFormat then hides.
        If d.Columns.Contains("Measured_From_Up") Then
            d.Columns("Measured_From_Up").ColumnName = "U"
        End If

        If d.Columns.Contains("Grout_Volume") Then
            d.Columns("Grout_Volume").ColumnName = "Grout"
        End If

        If d.Columns.Contains("Grade_Score") Then
            d.Columns("Grade_Score").ColumnName = "Score"

        End If

        Dim column As DataColumn
        For Each column In d.Columns


        Next

        If d.Columns.Contains("ConditionCodes.ConditionCategory") Then
            d.Columns("ConditionCodes.ConditionCategory").ColumnName = "Category"
        End If

        If d.Columns.Contains("ConditionCategory") Then
            d.Columns("ConditionCategory").ColumnName = "Category"
        End If


        If d.Columns.Contains("Value_1st_Dimension") Then
            d.Columns("Value_1st_Dimension").ColumnName = "Dimension1"
        End If

        If d.Columns.Contains("Value_2nd_Dimension") Then
            d.Columns("Value_2nd_Dimension").ColumnName = "Dimension2"
        End If

        InternalTable = dt
        Exit Function

bye:
        Select Case Err.Number
            Case 91
        End Select
        Resume Next

    End Function

    ''' <summary>
    ''' Fills the row's Clock column from Position_From and Position_To or, failing those,
    ''' Clock_At_From and Clock_To. Tables with neither pair leave Clock empty, and DBNull or empty
    ''' cells count as 0.
    ''' </summary>
    Private Sub ClockPositions(ByRef dr As DataRow)
        Dim by30 As Boolean
        Dim ifrom As String = Nothing
        Dim ito As String = Nothing
        Dim iFromValue As Integer
        Dim iToValue As Integer


        If dr.Table.Columns.Contains("Position_From") Then
            ifrom = "Position_From"
            ito = "Position_To"
        Else
            If dr.Table.Columns.Contains("Clock_At_From") Then
                ifrom = "Clock_At_From"
                ito = "Clock_To"
            Else
                by30 = True
            End If
        End If

        If by30 Then
            Exit Sub
        End If

        If Not IsDBNull(dr(ifrom)) Then
            If dr(ifrom).ToString.Length > 0 Then
                iFromValue = CInt(dr(ifrom))
            Else
                iFromValue = 0
            End If
        Else
            iFromValue = 0
        End If

        If Not IsDBNull(dr(ito)) Then
            If dr(ito).ToString.Length > 0 Then
                iToValue = CInt(dr(ito))
            Else
                iToValue = 0
            End If
        Else
            iToValue = 0
        End If

        dr("Clock") = CombinedClock(iFromValue, iToValue)

    End Sub

    ''' <summary>
    ''' One end of a continuous observation as read from a row. For a merged pair, Length holds the
    ''' gap between the two ends, and Percent and Clock may hold both ends' values.
    ''' </summary>
    Private Structure ContinuousDefect
        Public Clock As String
        Public Percent As String
        Public Distance As Single
        Public Length As String
        Public Code As String
        Public DetailID As Integer
    End Structure

    ''' <summary>
    ''' Rebuilt on every ContinuousNormalize call and keyed by the upper-cased S marker of each
    ''' matched pair.
    ''' </summary>
    Dim mContinuousDefects As New Dictionary(Of String, ContinuousDefect)

    ''' <summary>
    ''' For tables with Distance_To, it sets each row's Length to Distance_To minus Distance and
    ''' adds a warning icon when that is not positive. It then pairs rows whose Continuous marker
    ''' starts with S with rows whose marker has F in its place and the same code. The S row of each
    ''' pair takes the combined clock and the gap length, and the F row is removed. Example: S1 at
    ''' 30.0 and F1 at 42.5 leave one row with Length "12.5".
    ''' </summary>
    Private Function ContinuousNormalize(ByVal dt As DataTable) As DataTable
        Dim cdef1, cdef2 As ContinuousDefect, dfrom, dto As Dictionary(Of String, ContinuousDefect)

        Dim drow As DataRow

        Dim distance As Single

        If Not dt.Columns.Contains("Distance_To") Then
            Return dt
        End If

        Dim mDeleteRows As New List(Of DataRow)
        Dim lenCalc As Single = 0
        Dim sct As String
        Dim k As String
        Dim ekvp As KeyValuePair(Of String, ContinuousDefect)
        Dim mThirtyDefect As ContinuousDefect

        dfrom = New Dictionary(Of String, ContinuousDefect)
        dto = New Dictionary(Of String, ContinuousDefect)

        For Each drow In dt.Rows

            Try

                If Not IsDBNull(drow("Continuous")) Then

                    sct = drow("Continuous").ToString.ToUpper

                    ' Markers are compared upper-cased, so "f1" and "F1" are one key. A repeated
                    ' marker makes Dictionary.Add throw, and the outer Catch then skips the rest
                    ' of that row, including its Length.
                    If sct.StartsWith("F") Then
                        ' Assigning Nothing resets every field of the structure, so values from
                        ' the previous row cannot carry over when a column is missing.
                        cdef1 = Nothing

                        cdef1.Code = drow(mCodeColumnName).ToString

                        If dt.Columns.Contains("Percentage") Then
                            If Not IsDBNull(drow("Percentage")) Then
                                cdef1.Percent = drow("Percentage").ToString
                            End If
                        Else
                            If dt.Columns.Contains("Value_Percent") Then
                                If Not IsDBNull(drow("Value_Percent")) Then
                                    cdef1.Percent = drow("Value_Percent").ToString
                                End If
                            End If


                        End If

                        If dt.Columns.Contains("DetailID") Then
                            cdef1.DetailID = CInt(drow("DetailID"))
                        ElseIf dt.Columns.Contains("ObservationID") Then
                            cdef1.DetailID = CInt(drow("ObservationID"))
                        ElseIf dt.Columns.Contains("ConditionID") Then
                            cdef1.DetailID = CInt(drow("ConditionID"))
                        End If

                        If dt.Columns.Contains("Footage") Then
                            cdef1.Distance = CSng(drow("Footage"))
                        ElseIf dt.Columns.Contains("Distance") Then
                            cdef1.Distance = CSng(drow("Distance"))
                        End If

                        ' The clock comes from the row's own from and to positions, in the same
                        ' format ClockPositions uses.
                        cdef1.Clock = CombinedClock(drow)
                        dfrom.Add(sct, cdef1)
                    ElseIf sct.StartsWith("S") Then
                        cdef2 = Nothing
                        cdef2.Code = drow(mCodeColumnName).ToString

                        If dt.Columns.Contains("Percentage") Then
                            If Not IsDBNull(drow("Percentage")) Then
                                cdef2.Percent = drow("Percentage").ToString
                            End If
                        Else
                            If dt.Columns.Contains("Value_Percent") Then
                                If Not IsDBNull(drow("Value_Percent")) Then
                                    cdef2.Percent = drow("Value_Percent").ToString
                                End If
                            End If


                        End If

                        If dt.Columns.Contains("DetailID") Then
                            cdef2.DetailID = CInt(drow("DetailID"))
                        ElseIf dt.Columns.Contains("ObservationID") Then
                            cdef2.DetailID = CInt(drow("ObservationID"))
                        ElseIf dt.Columns.Contains("ConditionID") Then
                            cdef2.DetailID = CInt(drow("ConditionID"))
                        End If

                        If dt.Columns.Contains("Footage") Then
                            cdef2.Distance = CSng(drow("Footage"))
                        ElseIf dt.Columns.Contains("Distance") Then
                            cdef2.Distance = CSng(drow("Distance"))
                        End If

                        cdef2.Clock = CombinedClock(drow)

                        dto.Add(sct, cdef2)
                    End If
                End If

                Try
                    If Not IsDBNull(drow("Distance_To")) Then
                        ' Example: Distance 30 and Distance_To 42.5 give Length 12.5 and no icon,
                        ' while 42.5 to 30 gives -12.5 with the warning icon.
                        lenCalc = CSng(drow("Distance_To")) - CSng(drow("Distance"))

                        If lenCalc > 0 Then
                            drow("Length") = lenCalc
                            drow("Symbol") = Nothing
                        Else
                            drow("Length") = lenCalc
                            drow("Symbol") = imlIcons.Images("warning16.png")
                        End If
                    Else
                        drow("Symbol") = Nothing
                    End If
                Catch ex As Exception
                End Try

            Catch ex As Exception
            End Try

        Next

        'We have a dictionary populated for both matching F and S Defects
        'in "dfrom" and "dto". Only add codes to the dictionary that
        'exist in both!


        mContinuousDefects = New Dictionary(Of String, ContinuousDefect)

        For Each ekvp In dto


            mThirtyDefect = ekvp.Value
            ' The partner key swaps every S for F, so "S1" looks for "F1".
            k = Replace(ekvp.Key, "S", "F")
            If dfrom.ContainsKey(k) Then
                cdef1 = dfrom(k)
                If cdef1.Code = mThirtyDefect.Code Then
                    ' Different percents join as the S value, " - ", then the F value, with a
                    ' missing one shown as 0, e.g. "10 - 25"; differing clocks join with " : ".
                    If Not cdef1.Percent = mThirtyDefect.Percent Then
                        If mThirtyDefect.Percent Is Nothing Then mThirtyDefect.Percent = "0"
                        If cdef1.Percent Is Nothing Then cdef1.Percent = "0"
                        mThirtyDefect.Percent = mThirtyDefect.Percent & " - " & cdef1.Percent
                    End If

                    If Not cdef1.Clock = mThirtyDefect.Clock Then

                        mThirtyDefect.Clock = mThirtyDefect.Clock & " : " & cdef1.Clock

                    End If
                    distance = Math.Abs(cdef1.Distance - mThirtyDefect.Distance)
                    ' The gap is absolute, so the order of the two ends along the pipe does not
                    ' matter. The "#.0" format shows 0.5 as ".5" and 0 as ".0".
                    mThirtyDefect.Length = distance.ToString("#.0")

                    mContinuousDefects.Add(ekvp.Key, mThirtyDefect)
                End If
            End If
        Next
        '
        ' should have only those defects that are common to F and S defect codes.

        For Each drow In dt.Rows
            ' In this second pass, matched S rows take the merged clock and length. F rows whose S
            ' partner was matched are queued for removal, leaving one row per pair.
            If Not IsDBNull(drow("Continuous")) Then
                k = drow("Continuous").ToString.ToUpper

                If mContinuousDefects.ContainsKey(k) Then
                    mThirtyDefect = mContinuousDefects(k)

                    drow("Clock") = mThirtyDefect.Clock
                    drow("Length") = mThirtyDefect.Length


                End If

                If k.StartsWith("F") Then
                    k = k.Replace("F", "S")
                    If mContinuousDefects.ContainsKey(k) Then
                        mDeleteRows.Add(drow)
                    End If
                End If
            End If
        Next

        ' Rows are removed after the loop because removing from dt.Rows while enumerating it would
        ' break the For Each.
        For Each drow In mDeleteRows
            dt.Rows.Remove(drow)
        Next

        ContinuousNormalize = dt
    End Function

    ''' <summary>
    ''' Returns the text after the last em dash, e.g. "Group—AB" gives "AB"; an em dash at the very
    ''' start or none at all gives Nothing.
    ''' </summary>
    Private Function WSAGroupCode(ByVal groupName As String) As String
        Dim pos As Integer
        Dim result As String = Nothing

        pos = groupName.LastIndexOf("—") 'an em dash

        If pos > 0 Then
            result = groupName.Substring(pos + 1, groupName.Length - (pos + 1))
        End If

        Return result
    End Function

    ''' <summary>
    ''' Joins the two characterisations with a middle dot, or returns whichever one is present, e.g.
    ''' "A" and "B" give "A · B". It returns Nothing when both are missing or the columns do not
    ''' exist.
    ''' </summary>
    Private Function CombinedCharacterisations(ByVal dr As DataRow) As String
        Dim char1, char2 As String
        Dim result As String = Nothing

        char1 = Nothing : char2 = Nothing
        result = Nothing

        If dr.Table.Columns.Contains("Characterisation_1") AndAlso dr.Table.Columns.Contains("Characterisation_2") Then
            If Not IsDBNull(dr("Characterisation_1")) Then
                char1 = dr("Characterisation_1").ToString
            End If

            If Not IsDBNull(dr("Characterisation_2")) Then
                char2 = dr("Characterisation_2").ToString
            End If

            If String.IsNullOrEmpty(char2) Then
                result = char1
            Else

                If String.IsNullOrEmpty(char1) Then
                    result = char2
                Else
                    result = char1 & " · " & char2
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds one quantification text from the two values, each followed by its custom unit from
    ''' the constraints table unless the value already ends with it. Two values that both contain "
    ''' mm" become "150 mm × 100 mm". Otherwise they join with a comma, e.g. "5 in, 3 in", or the
    ''' one present is returned alone.
    ''' </summary>
    Private Function CombinedQuant(ByVal dr As DataRow) As String
        Dim quant1, quant2 As String, meas1, meas2 As String
        Dim result As String = Nothing

        quant1 = Nothing : quant2 = Nothing : meas1 = Nothing : meas2 = Nothing
        result = Nothing

        If dr.Table.Columns.Contains("Quantification_1") AndAlso dr.Table.Columns.Contains("Quantification_2") Then
            If Not IsDBNull(dr("Quantification_1")) Then
                quant1 = dr("Quantification_1").ToString
                ' The unit is looked up by the row's ConditionCode column, whichever column was
                ' chosen as mCodeColumnName.
                meas1 = CustomUnits(dr("ConditionCode").ToString, "Quantification_1")
                If meas1 IsNot Nothing AndAlso quant1.ToLower.EndsWith(meas1.ToLower.Trim) Then
                    meas1 = "" 'causing problems w/ Digisewer
                End If


            End If

            If Not IsDBNull(dr("Quantification_2")) Then
                quant2 = dr("Quantification_2").ToString
                meas2 = CustomUnits(dr("ConditionCode").ToString, "Quantification_2")
                If meas2 IsNot Nothing AndAlso quant2.ToLower.EndsWith(meas2.ToLower.Trim) Then
                    meas2 = ""
                End If

            End If



            ' The multiplication form applies only when both values are non-empty; the AndAlso
            ' short-circuit keeps Contains from running on a missing value.
            If Not String.IsNullOrEmpty(quant1) And Not String.IsNullOrEmpty(quant2) AndAlso quant1.Contains(" mm") AndAlso quant2.Contains(" mm") Then
                result = quant1 & " × " & quant2
            Else
                If String.IsNullOrEmpty(quant2) Then
                    result = quant1 & meas1
                Else
                    If String.IsNullOrEmpty(quant1) Then
                        result = quant2 & meas2
                    Else
                        result = quant1 & meas1 & ", " & quant2 & meas2

                    End If
                End If
            End If

        End If

        CombinedQuant = result
    End Function

    ''' <summary>
    ''' Reads whichever from/to pair the table has, treating DBNull or empty cells as 0, and formats
    ''' the pair with the integer overload.
    ''' </summary>
    Private Function CombinedClock(ByVal dr As DataRow) As String
        Dim fromValue As Integer, toValue As Integer

        If dr.Table.Columns.Contains("Position_From") AndAlso dr.Table.Columns.Contains("Position_To") Then

            If Not IsDBNull(dr("Position_From")) Then
                If dr("Position_From").ToString.Length > 0 Then
                    fromValue = CInt(dr("Position_From"))
                Else
                    fromValue = 0
                End If
            End If

            If Not IsDBNull(dr("Position_To")) Then
                If dr("Position_To").ToString.Length > 0 Then
                    toValue = CInt(dr("Position_To"))
                Else
                    toValue = 0
                End If
            End If

        ElseIf dr.Table.Columns.Contains("Clock_At_From") AndAlso dr.Table.Columns.Contains("Clock_To") Then
            If Not IsDBNull(dr("Clock_At_From")) Then
                If dr("Clock_At_From").ToString.Length > 0 Then
                    fromValue = CInt(dr("Clock_At_From"))
                Else
                    fromValue = 0
                End If
            End If

            If Not IsDBNull(dr("Clock_To")) Then
                If dr("Clock_To").ToString.Length > 0 Then
                    toValue = CInt(dr("Clock_To"))
                Else
                    toValue = 0
                End If
            End If

        End If

        CombinedClock = CombinedClock(fromValue, toValue)
    End Function

    ''' <summary>
    ''' Formats a from-to clock range: (3,0) gives "3", (3,9) "3-9", (5,5) "5", (12,12) "12-12",
    ''' (0,6) "6" and (0,0) an empty string. A negative from with a positive to also gives an empty
    ''' string.
    ''' </summary>
    Private Function CombinedClock(ByVal iFrom As Integer, ByVal iTo As Integer) As String
        CombinedClock = ""
        Dim sdash As String = "-"

        If iTo = 0 Then
            If iFrom > 0 Then
                CombinedClock = iFrom.ToString
            End If
        Else
            'both 12
            If iFrom > 0 And iTo > 0 Then
                If iFrom = iTo Then
                    If iFrom = 12 Then
                        CombinedClock = "12" & sdash & "12"
                    Else
                        CombinedClock = iFrom.ToString
                    End If

                Else
                    CombinedClock = iFrom.ToString & sdash & iTo.ToString
                End If
            Else
                If iFrom = 0 And iTo > 0 Then
                    CombinedClock = iTo.ToString
                End If
            End If
        End If
    End Function
#End Region
#End Region

#Region "Initialize"

    ''' <summary>
    ''' AutoGenerateColumns lets each DataSource assignment build the columns from the table.
    ''' MultiSelect off keeps SelectedRows to at most one row, which selection, deletion and
    ''' SelectedIndex rely on, and EditProgrammatically keeps users from editing cells.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim altStyle As New DataGridViewCellStyle
        altStyle.BackColor = Color.FromArgb(248, 248, 248)

        With dgvDetails
            .AutoGenerateColumns = True
            .AlternatingRowsDefaultCellStyle = altStyle
            .RowHeadersVisible = False
            .EnableHeadersVisualStyles = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .CellBorderStyle = DataGridViewCellBorderStyle.None
            .MultiSelect = False

            .CellBorderStyle = DataGridViewCellBorderStyle.None
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
            ' A fixed header height allows the formatters to set ColumnHeadersHeight themselves
            ' after AutoResizeColumnHeadersHeight.
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing

            .ScrollBars = ScrollBars.Both
            .EditMode = DataGridViewEditMode.EditProgrammatically
            .AllowUserToResizeColumns = True
            .AllowUserToResizeRows = False
        End With

    End Sub

#End Region

    Private Sub PTDetailGrid_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub


    ''' <summary>
    ''' Turns header-click sorting on or off for the current columns. The next DataSource assignment
    ''' rebuilds the columns as not sortable whatever the menu's check state.
    ''' </summary>
    Private Sub mnuEnableSorting_Click(sender As Object, e As EventArgs) Handles mnuEnableSorting.Click
        Dim dc As DataGridViewColumn

        For Each dc In dgvDetails.Columns
            If mnuEnableSorting.Checked Then
                dc.SortMode = DataGridViewColumnSortMode.Automatic
            Else
                dc.SortMode = DataGridViewColumnSortMode.NotSortable

            End If

        Next

    End Sub

    ''' <summary>
    ''' Converts raw stored values into display text as each cell paints, leaving the table itself
    ''' untouched. Distances and lengths use big units, sizes and diameters small units, and
    ''' dimensions and percents the code's ValueUnits. Grout uses volume units, depths use big
    ''' units, and scores are coloured by defect type. An exception is swallowed and the cell shows
    ''' its unconverted value.
    ''' </summary>
    Private Sub dgvDetails_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvDetails.CellFormatting
        Dim colName As String, dbunits As Units, displayUnits As Units
        Dim mask As String, dimensionmask As String, sval As String
        Dim fValue As Single, unitsValue As ValueUnits

        colName = dgvDetails.Columns(e.ColumnIndex).Name

        Try
            Select Case colName
                Case "DisplayDistance", "Length", mReverseColumnHeader

                    If Not IsDBNull(e.Value) Then

                        ' Tables with a WSA Code column show two decimals, others one.
                        If dgvDetails.Columns.Contains("WSA Code") Then
                            mask = "000.00"
                            dimensionmask = "0.00"
                        Else
                            mask = "000.0"
                            dimensionmask = "0.0"
                        End If

                        If colName = "Length" Then
                            ' Lengths that CInt rounds to 0, such as "0" or "0.4", show as TBD.
                            ' Others get units, e.g. 12.5 stored feet in a meters display reads
                            ' "3.8 m".
                            If CInt(e.Value) = 0 Then
                                e.Value = "TBD"
                            Else
                                If mDisplayUnitsBig = Units.meters Then
                                    e.Value =
                                        ConvertForDisplay_Format(CSng(e.Value), True,
                                                                 dimensionmask, True)
                                Else
                                    e.Value =
                                        ConvertForDisplay_Format(CSng(e.Value), True,
                                                                 dimensionmask, True)
                                End If
                            End If

                        Else
                            ' Plain numbers are forward distances: 12.5 stored feet in a feet
                            ' display becomes "012.5". Arrowed text is a reverse distance,
                            ' converted after the arrow and prefixed again, e.g. "↑ 12.5" gives "↑
                            ' 012.5".
                            If IsNumeric(e.Value) Then
                                If CInt(e.Value) > 13 Then
                                End If
                                e.Value = ConvertForDisplay_Format(CSng(e.Value), True, mask, False)
                            Else
                                sval = e.Value.ToString

                                If sval.StartsWith("↑") Then
                                    fValue = CSng(Val(e.Value.ToString.Replace("↑ ", "")))
                                    e.Value = "↑ " & ConvertForDisplay_Format(fValue, True, mask, False)
                                End If
                            End If

                        End If
                    End If
                ' Size is stored in inches for an imperial database and millimetres otherwise, and
                ' it is shown whole in the small display unit, e.g. 300 mm as "12 in".
                Case "Size"
                    If Not IsDBNull(e.Value) Then
                        If mDBUnits = UnitSystem.feet_and_inches Then
                            dbunits = Units.inches
                        Else
                            dbunits = Units.millimeters
                        End If
                        If mIsMetric Then
                            e.Value = ConvertForDisplay_Decimals(CDbl(e.Value), dbunits, mDisplayUnitsSmall, 0)
                        Else
                            e.Value = ConvertForDisplay_Decimals(CDbl(e.Value), dbunits, mDisplayUnitsSmall, 0)
                        End If
                    End If


                Case "Dimension1", "Dimension2", "Percent", "Value_Percent"

                    If mdictValueUnits IsNot Nothing Then
                        ' The lookup key is the row's Code cell text, so dictionary keys must
                        ' match the displayed code.
                        sval = dgvDetails.Rows(e.RowIndex).Cells("Code").Value.ToString

                        If mdictValueUnits.ContainsKey(sval) Then
                            unitsValue = mdictValueUnits(sval)

                            If colName = "Dimension1" Then
                                dbunits = InferUnitsSource(unitsValue, True, mDBUnits)
                                displayUnits = InferUnitsDisplay(unitsValue, True)

                                If Not IsDBNull(e.Value) Then
                                    If mIsMetric Then
                                        e.Value = ConvertForDisplay_Decimals(CDbl(e.Value), dbunits, displayUnits, unitsValue.ValueDecimalsMetric)
                                    Else
                                        e.Value = ConvertForDisplay_Decimals(CDbl(e.Value), dbunits, displayUnits, unitsValue.ValueDecimalsImperial)
                                    End If
                                End If
                            ElseIf colName = "Dimension2" Then
                                dbunits = InferUnitsSource(unitsValue, False, mDBUnits)
                                displayUnits = InferUnitsDisplay(unitsValue, False)
                                If Not IsDBNull(e.Value) Then
                                    If mIsMetric Then
                                        e.Value = ConvertForDisplay_Decimals(CDbl(e.Value), dbunits, displayUnits, unitsValue.ValueDecimalsMetric)
                                    Else
                                        e.Value = ConvertForDisplay_Decimals(CDbl(e.Value), dbunits, displayUnits, unitsValue.ValueDecimalsImperial)
                                    End If
                                End If
                            Else
                                If Not IsDBNull(e.Value) Then
                                    ' Values under 2 are taken as fractions: 0.25 shows "25% "
                                    ' plus the ValuePercent suffix, while 45 shows "45% " plus the
                                    ' suffix.
                                    If CSng(e.Value) < 2 Then
                                        e.Value = CStr(CSng(e.Value) * 100) & "% " & unitsValue.ValuePercent
                                    Else
                                        e.Value = CStr(CSng(e.Value)) & "% " & unitsValue.ValuePercent
                                    End If
                                End If

                            End If
                        End If
                    Else
                        ' Without a dictionary, unitsValue is still default, so the decimals are
                        ' zero. The source is inches in an imperial database, else millimetres.
                        If Not IsDBNull(e.Value) Then
                            If colName = "Dimension1" Or colName = "Dimension2" Then
                                sval = dgvDetails.Rows(e.RowIndex).Cells("Code").Value.ToString
                                If mDBUnits = UnitSystem.feet_and_inches Then
                                    dbunits = Units.inches
                                Else
                                    dbunits = Units.millimeters
                                End If
                                If mIsMetric Then
                                    e.Value = ConvertForDisplay_Decimals(CDbl(e.Value), dbunits, mDisplayUnitsSmall, unitsValue.ValueDecimalsMetric)
                                Else
                                    e.Value = ConvertForDisplay_Decimals(CDbl(e.Value), dbunits, mDisplayUnitsSmall, unitsValue.ValueDecimalsImperial)
                                End If

                            ElseIf colName = "Percent" Or colName = "Value_Percent" Then
                                ' The same fraction rule applies without a suffix: 0.5 gives "50%"
                                ' and 75 gives "75%".
                                If CSng(e.Value) < 2 Then
                                    e.Value = CStr(CSng(e.Value) * 100) & "%"
                                Else
                                    e.Value = CStr(CSng(e.Value)) & "%"
                                End If
                            End If
                        End If
                    End If
                Case "Score"
                    If Not IsDBNull(e.Value) Then
                        Dim sDef As String

                        ' Defect_Type is hidden but still in the row, so its text picks the score
                        ' colour; unlisted types keep the default colour.
                        sDef = dgvDetails.Rows(e.RowIndex).Cells("Defect_Type").Value.ToString

                        Select Case sDef
                            Case "Structural"
                                e.CellStyle.ForeColor = Color.DarkOrange
                            Case "Service"
                                e.CellStyle.ForeColor = Color.DarkSlateGray
                            Case "Masonry"
                                e.CellStyle.ForeColor = Color.Firebrick
                        End Select
                    End If
                Case "Grout"
                    If Not IsDBNull(e.Value) Then

                        ' Grout is stored in gallons for an imperial database and in litres
                        ' otherwise, and it is shown in litres only for a meters display, with one
                        ' decimal when a conversion applies.
                        If mDBUnits = UnitSystem.feet_and_inches Then
                            dbunits = Units.gallons
                        Else
                            dbunits = Units.litres
                        End If
                        If mDisplayUnitsBig = Units.meters Then
                            displayUnits = Units.litres
                        Else
                            displayUnits = Units.gallons
                        End If
                        e.Value = ConvertForDisplay_Decimals(CDbl(e.Value), dbunits, displayUnits, 1)
                    End If
                ' Connection diameters are read as inches or millimetres and shown in the small
                ' display unit, e.g. 8 in shown in millimetres is "203 mm".
                Case "Diam_1", "Diam_2"
                    If Not IsDBNull(e.Value) Then
                        If mDBUnits = UnitSystem.feet_and_inches Then
                            dbunits = Units.inches
                        Else
                            dbunits = Units.millimeters
                        End If

                        displayUnits = mDisplayUnitsSmall
                        e.Value = ConvertForDisplay_Decimals(CDbl(e.Value), dbunits, displayUnits, 0)
                    End If

                ' Depth is stored in feet or meters and shown in the big display unit with two
                ' decimals when converted, e.g. 2 m in a feet display gives "6.56 ft".
                Case "Depth"
                    If Not IsDBNull(e.Value) Then
                        If mDBUnits = UnitSystem.feet_and_inches Then
                            dbunits = Units.feet
                        Else
                            dbunits = Units.meters
                        End If

                        displayUnits = mDisplayUnitsBig
                        e.Value = ConvertForDisplay_Decimals(CDbl(e.Value), dbunits, displayUnits, 2)

                    End If

            End Select
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Raises RowReSelected when the click lands on the row that is currently the first selected
    ''' row. Clicks on headers or empty space, where RowIndex is negative, are ignored.
    ''' </summary>
    Private Sub dgvDetails_MouseClick(sender As Object, e As MouseEventArgs) Handles dgvDetails.MouseClick
        Dim hti As DataGridView.HitTestInfo = Nothing
        Try

            hti = dgvDetails.HitTest(e.X, e.Y)

            If hti Is Nothing Then Exit Sub
            If hti.RowIndex < 0 Then Exit Sub

            If dgvDetails.SelectedRows.Count > 0 Then
                If dgvDetails.SelectedRows(0).Index = hti.RowIndex Then
                    RaiseEvent RowReSelected(hti.RowIndex)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Picks the stored unit of value 1 or 2 from a code's ValueUnits for the database system. For
    ''' a millimetre-only database, length units become millimetres and value 2 pressures become
    ''' kPa, whichever unit the code lists; other units pass through as the metric unit.
    ''' </summary>
    Public Shared Function InferUnitsSource(ByVal vu As ValueUnits, ByVal bValue1 As Boolean, ByVal us As UnitSystem) As Units
        Select Case us
            Case UnitSystem.feet_and_inches
                If bValue1 Then
                    InferUnitsSource = vu.Value1Imperial
                Else
                    InferUnitsSource = vu.Value2Imperial
                End If
            Case UnitSystem.meters_and_millimeters
                If bValue1 Then
                    InferUnitsSource = vu.Value1Metric
                Else
                    InferUnitsSource = vu.Value2Metric
                End If
            Case UnitSystem.millimeters_only
                'Database is all meters and millimeters, except when the value is in kPa or psi, where the database is always in kPa

                If bValue1 Then
                    ' E.g. a code whose value 1 is listed in meters has its stored value read as
                    ' millimetres, so 2500 shows as 2.5 m in a meters display.
                    If vu.Value1Metric = Units.millimeters Or vu.Value1Metric = Units.meters Then
                        Return Units.millimeters
                    Else
                        InferUnitsSource = vu.Value1Metric
                    End If
                Else
                    If vu.Value2Metric = Units.millimeters Or vu.Value2Metric = Units.meters Then
                        Return Units.millimeters
                    Else
                        If vu.Value2Imperial = Units.psi Or vu.Value2Metric = Units.kPa Then
                            Return Units.kPa
                        Else
                            InferUnitsSource = vu.Value2Metric
                        End If

                    End If
                End If
        End Select


    End Function

    ''' <summary>
    ''' The metric pair is chosen only when the big display unit is meters; any other display, the
    ''' millimetre-only one included, uses the imperial pair.
    ''' </summary>
    Private Function InferUnitsDisplay(ByVal vu As ValueUnits, ByVal bValue1 As Boolean) As Units
        If mDisplayUnitsBig = Units.meters Then
            If bValue1 Then
                InferUnitsDisplay = vu.Value1Metric
            Else
                InferUnitsDisplay = vu.Value2Metric
            End If
        Else
            If bValue1 Then
                InferUnitsDisplay = vu.Value1Imperial
            Else
                InferUnitsDisplay = vu.Value2Imperial
            End If
        End If

    End Function

    ''' <summary>
    ''' Finds the first constraint row for the code whose ConstrainedField contains fieldname,
    ''' ignoring case, and returns its unit with a leading space. "percent" becomes "%" and "degree"
    ''' becomes " degrees". It returns Nothing without a constraints table or a match, and an empty
    ''' string when the matching unit is blank.
    ''' </summary>
    Private Function CustomUnits(ByVal code As String, ByVal fieldname As String) As String
        'Look up custom units!
        CustomUnits = Nothing
        If mdtConstraints Is Nothing Then
            Exit Function
        Else
            For Each drC As DataRow In mdtConstraints.Rows
                If drC("ConditionCode").ToString = code Then

                    If drC("ConstrainedField").ToString.ToLower.Contains(fieldname.ToLower) Then
                        CustomUnits = drC("MeasurementUnits").ToString
                        If CustomUnits = "percent" Then
                            CustomUnits = "%"
                        Else
                            If CustomUnits = "degree" Then
                                CustomUnits = " degrees"
                            Else
                                If Not String.IsNullOrEmpty(CustomUnits) Then
                                    CustomUnits = " " & CustomUnits
                                End If
                            End If
                        End If
                        Exit For
                    End If
                End If
            Next
        End If

    End Function

#Region "Miscellanea"

    Private Function FindRelatedID(ByVal currentID As Long) As Long

        Return 0
    End Function


#End Region
    ''' <summary>
    ''' Selects the first row whose ObservationGUID matches, which through SelectionChanged updates
    ''' the current fields and raises RowSelected. With no match the selection stays cleared and
    ''' SelectionCleared is raised.
    ''' </summary>
    Public Sub SelectRowByGUID(ByVal guid As Guid)
        Dim bFound As Boolean, row As DataGridViewRow

        dgvDetails.ClearSelection()

        For Each row In dgvDetails.Rows
            If CType(row.Cells("ObservationGUID").Value, Guid) = guid Then
                row.Selected = True
                bFound = True

                Exit For
            End If
        Next

        If Not bFound Then
            RaiseEvent SelectionCleared()
        End If

    End Sub

    ''' <summary>
    ''' True only while DataSource rebuilds the grid; SelectionChanged does nothing in the meantime.
    ''' </summary>
    Dim mbIgnoreSelection As Boolean

    Private Sub dgvDetails_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDetails.CellContentClick

    End Sub

    ''' <summary>
    ''' Copies the newly selected row's identifiers, distance and frames into the current-row fields
    ''' and then raises RowSelected. It acts only on exactly one selected row outside a reload, so
    ''' clearing the selection changes nothing.
    ''' </summary>
    Private Sub dgvDetails_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvDetails.SelectionChanged
        Dim index As Integer, sDistance As String


        If dgvDetails.SelectedRows.Count = 1 And Not mbIgnoreSelection Then
            index = dgvDetails.SelectedRows(0).Index

            ' ID priority is DetailID, then ObservationID, rowid and ConditionID. A connections
            ' table with none of these stores ConnectionID in mCurrentSelectedItemID instead and
            ' leaves mCurrentDetailID unchanged.
            If dgvDetails.Columns.Contains("DetailID") Then
                mCurrentDetailID = CLng(dgvDetails.Item(dgvDetails.Columns("DetailID").Index, index).Value)
            Else
                If dgvDetails.Columns.Contains("ObservationID") Then
                    mCurrentDetailID = CLng(dgvDetails.Item(dgvDetails.Columns("ObservationID").Index, index).Value)
                Else
                    If dgvDetails.Columns.Contains("rowid") Then
                        mCurrentDetailID = CLng(dgvDetails.Item(dgvDetails.Columns("rowid").Index, index).Value)
                    Else
                        If dgvDetails.Columns.Contains("ConditionID") Then
                            mCurrentDetailID = CLng(dgvDetails.Item(dgvDetails.Columns("ConditionID").Index, index).Value)
                        Else
                            If dgvDetails.Columns.Contains("ConnectionID") Then
                                mCurrentSelectedItemID = CLng(dgvDetails.Item(dgvDetails.Columns("ConnectionID").Index, index).Value)
                            End If
                        End If
                    End If

                End If

            End If

            If dgvDetails.Columns.Contains("ObservationGUID") Then
                mCurrentDetailGUID = CType(dgvDetails.Item(dgvDetails.Columns("ObservationGUID").Index, index).Value, Guid)
            End If

            If dgvDetails.Columns.Contains("LateralInspectionGUID") Then
                mCurrentLateralGUID = CType(dgvDetails.Item(dgvDetails.Columns("LateralInspectionGUID").Index, index).Value, Guid)
            End If

            mRelatedDetailID = FindRelatedID(mCurrentDetailID)

            If dgvDetails.Columns.Contains("DisplayDistance") Then
                ' The cell's underlying value is read, not its formatted text, so the distance
                ' stays in stored units. "↑ 12.5" becomes "12.5↑", and in an all-reverse table a
                ' plain "12.5" also becomes "12.5↑".
                sDistance = dgvDetails.Item(dgvDetails.Columns("DisplayDistance").Index, index).Value.ToString()

                If sDistance.StartsWith("↑") Then
                    sDistance = sDistance.Substring(1, sDistance.Length - 1).Trim

                    If IsNumeric(sDistance) Then
                        mCurrentDistance = sDistance & "↑"
                    End If

                Else
                    If mbAllReverse Then
                        mCurrentDistance = sDistance & "↑"
                    Else
                        mCurrentDistance = sDistance
                    End If

                End If

                ' Frame and CryptoFrame are read only for tables with a DisplayDistance column;
                ' otherwise they keep the last values set.
                If dgvDetails.Columns.Contains("Frame") Then
                    If IsDBNull(dgvDetails.Item(dgvDetails.Columns("Frame").Index, index).Value) Then
                        mCurrentVideoFrame = 0
                    Else
                        mCurrentVideoFrame = CLng(dgvDetails.Item(dgvDetails.Columns("Frame").Index, index).Value)
                    End If
                Else
                    mCurrentVideoFrame = 0 'lateral
                End If

                If dgvDetails.Columns.Contains("CryptoFrame") Then

                    If IsDBNull(dgvDetails.Item(dgvDetails.Columns("CryptoFrame").Index, index).Value) Then
                        mCurrentCryptoFrame = Nothing
                    Else
                        mCurrentCryptoFrame = dgvDetails.Item(dgvDetails.Columns("CryptoFrame").Index, index).Value.ToString
                    End If


                End If
            End If

            ' Raised last, after every current-row field for this row has been set.
            RaiseEvent RowSelected(index)

        End If

    End Sub

    ''' <summary>
    ''' Returns the formatted text of the first row with the given ObservationGUID, so units and
    ''' conversions from CellFormatting are included. It gives "" when the column does not exist and
    ''' Nothing when no row matches, and an exception on a row is logged while the search goes on.
    ''' </summary>
    Public Function GetValue(ByVal ObservationGUID As Guid, ByVal ColumnName As String) As String
        Dim row As DataGridViewRow

        GetValue = Nothing

        For Each row In dgvDetails.Rows
            Try
                If CType(row.Cells("ObservationGUID").Value, Guid) = ObservationGUID Then
                    If dgvDetails.Columns.Contains(ColumnName) Then
                        GetValue = row.Cells(ColumnName).FormattedValue.ToString
                    Else
                        GetValue = ""
                    End If
                    Exit For
                End If
            Catch ex As Exception
                NETLog.LogFlow(ex.Message, NETLog.enuCommonEvent.ceNA, 0)
            End Try

        Next

    End Function

    ''' <summary>
    ''' Hides a column only if it exists. The next DataSource assignment rebuilds the columns, which
    ''' shows it again unless a formatter hides it.
    ''' </summary>
    Public Sub HideColumn(ByVal columnName As String)
        If dgvDetails.Columns.Contains(columnName) Then
            dgvDetails.Columns(columnName).Visible = False
        End If
    End Sub

#Region "Deletions"
    ''' <summary>
    ''' Recounts access points, the farthest access point and the abandoned flag from the bound
    ''' table after a deletion, using the renamed Code and Category columns. Rows in Deleted state
    ''' are skipped, and a table without both columns leaves the counts at zero. The distance is the
    ''' stored number with any arrow removed.
    ''' </summary>
    Private Sub RefreshStats()
        Dim ds As DataTable, dr As DataRow
        Dim val As Single, code As String, cat As String

        mTotalAccessPoints = 0
        mSurveyAbandoned = False
        mFarthestAP = 0


        ds = CType(dgvDetails.DataSource, DataTable)

        If ds.Columns.Contains("Code") And ds.Columns.Contains("Category") Then
            For Each dr In ds.Rows
                If dr.RowState <> DataRowState.Deleted Then
                    code = dr("Code").ToString
                    cat = dr("Category").ToString

                    If cat = "Access Points" Then
                        mTotalAccessPoints += 1
                        val = CSng(dr("DisplayDistance").ToString.Replace("↑", "").Trim)
                        If val > mFarthestAP Then mFarthestAP = val
                    End If

                    If code = "MSA" Then
                        mSurveyAbandoned = True
                    End If
                End If
            Next
        End If


    End Sub
    ''' <summary>
    ''' Removes the single selected row and tells the host what went: DetailDeleted with the
    ''' observation GUID, ConditionDeleted with the ID, or LateralDeleted with the lateral GUID.
    ''' Only detail deletions recount the statistics.
    ''' </summary>
    Private Sub mnuPopupDelete_Click(sender As Object, e As EventArgs) Handles mnuPopupDelete.Click
        'if there is only one row selected - one thing to remember - also remove the sub-related
        'observations...
        Dim gDeleted As Guid

        If dgvDetails.SelectedRows.Count = 1 Then

            If mRowItems = RowItems.riDetails Then

                ' The GUID and ID are captured before removal, because removing the row changes
                ' the selection and SelectionChanged then overwrites the current IDs.
                gDeleted = mCurrentDetailGUID
                Dim lDeleted As Long = mCurrentDetailID
                dgvDetails.Rows.RemoveAt(dgvDetails.SelectedRows(0).Index)


                ' A table with ObservationGUID reports the GUID; any other reports the numeric ID
                ' captured above.
                If dgvDetails.Columns.Contains("ObservationGUID") Then

                    RaiseEvent DetailDeleted(gDeleted)
                Else
                    RaiseEvent ConditionDeleted(lDeleted)
                End If

                'REFRESH STATS!
                RefreshStats()


            ElseIf mRowItems = RowItems.riLaterals Then

                ' Captured before RemoveAt for the same reason as in the detail branch, since the
                ' selection change that follows can overwrite the current lateral GUID.
                gDeleted = mCurrentLateralGUID
                dgvDetails.Rows.RemoveAt(dgvDetails.SelectedRows(0).Index)
                RaiseEvent LateralDeleted(gDeleted)
            End If
        End If
    End Sub

#End Region
  
    Private Sub dgvDetails_CellMouseEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvDetails.CellMouseEnter
    End Sub

    Private Sub dgvDetails_CellMouseLeave(sender As Object, e As DataGridViewCellEventArgs) Handles dgvDetails.CellMouseLeave
    End Sub

    ''' <summary>
    ''' Delete is offered only when exactly one row is selected, matching the check in the delete
    ''' handler.
    ''' </summary>
    Private Sub mnuPopup_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles mnuPopup.Opening
        mnuPopupDelete.Enabled = dgvDetails.SelectedRows.Count = 1
    End Sub

End Class

End Namespace
