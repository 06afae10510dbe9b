' Saves one manhole inspection header row to a Jet database through ADO, and restyles field labels
' whenever their font changes so that required fields stand out. Save checks the fields and opens
' a read/write connection. It then opens either the whole Manholes table for a new row or only the
' row keyed by mlngMHID. It writes two special columns, lets SearchControls push every other
' control value through SaveData, and reads the key back. The FontChanged handlers share one
' pattern: a static reentry flag, then either a call to a more general handler or bold red marking
' of labels found in mdictNamingConventionFields by their Tag.
Imports System
Imports System.Windows.Forms
Imports System.Data.Odbc
Imports System.Drawing
Imports ADODB
Imports System.Net.Mail
Imports System.Runtime.InteropServices

Partial Public Class MACPHeader
	Inherits System.Windows.Forms.UserControl

	Public Function Save(Optional ByRef intNewID As Integer = 0) As Boolean

		Dim cnADO As Connection
		Dim rsData As Recordset

		'************************************************************
		'Purpose:	This Function Saves a work order to the database
		'
		'Inputs:	None
		'
		'Outputs:	None
		'
		'Returns:	True or False
		'************************************************************

		Try

			' A True result from ValidateFields(True) stops the save, so nothing is opened or
			' written.
			If Me.ValidateFields(True) Then Return False
			'Don't save a workorder unless you can do it to the disk
			If Me.mstrDBPath.Length <= 0 Then Return False
			' The connection is asked for read/write access with the Jet 4.0 provider.
			cnADO = PTADO.OpenConnection(Me.mstrDBPath, ConnectModeEnum.adModeReadWrite, PTADO.Providers.Jet40)
			If cnADO Is Nothing Then Return False
			' Mode is a bit mask, so the read/write bits are tested with And rather than equality;
			' a connection granted less than read/write is refused before any recordset is opened.
			If ((cnADO.Mode And ConnectModeEnum.adModeReadWrite) <> ConnectModeEnum.adModeReadWrite) Then Return False
			If cnADO.State <> ObjectStateEnum.adStateOpen Then
				Return False
			Else
				rsData = New Recordset

				With rsData

					' A key of zero or less marks a header not yet stored. The whole table is
					' opened with a keyset cursor and pessimistic locks so AddNew can append a row
					' to it.
					If Me.mlngMHID <= 0 Then
						'Open the header table
						Try
							' Open failures here and below are swallowed on purpose; the State
							' test that follows turns them into a False result.
							.Open("SELECT * FROM Manholes", cnADO, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
						Catch ex As Exception

						End Try

					Else
						'Open the selected work order
						Try
							' The numeric key is joined straight into the SQL text. For example,
							' mlngMHID = 42 selects only the row WHERE MHID = 42, which is then
							' edited in place.
							.Open("SELECT * FROM Manholes WHERE MHID = " & Me.mlngMHID, cnADO, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
						Catch ex As Exception

						End Try
					End If

					If .State <> ObjectStateEnum.adStateOpen Then
						Return False
					Else
						' AddNew runs only for a new header; an existing row is edited as opened.
						If Me.mlngMHID <= 0 Then .AddNew()
						Try
							.Fields("Video_File").Value = Me.mstrMPEGPath
						Catch ex As Exception
							' Video_File field may not exist in old databases
						End Try
						Try
							' The column stores the inverse of the metric flag, so metric units
							' are saved as IsImperial = False.
							.Fields("IsImperial").Value = (Not Me.mbolMetricUnits)
						Catch ex As Exception

						End Try


						' SearchControls calls SaveData with the open recordset as its argument,
						' so each control's value lands in the current row before Update commits
						' it.
						Me.SearchControls(AddressOf SaveData, Nothing, New Object() {rsData}, False, Nothing, Operation.And)

						.Update()
						' After Update the row's MHID is read back. For a new row this is the key
						' the database holds for it, and the ByRef intNewID passes it to the
						' caller.
						Me.mlngMHID = .Fields("MHID").Value
						intNewID = CInt(Me.mlngMHID)
						.Close()
						' Success means the key read back is positive.
						Return (Me.mlngMHID > 0)

					End If

				End With

			End If

		Catch ex As Exception
			' Exceptions are reported through the OnError event as database errors rather than
			' thrown to the caller.
			RaiseEvent OnError(ex.ToString, ErrorType.Database)
			Return False
		Finally
			' On any early exit, a pending AddNew or edit is cancelled before closing, so a failed
			' save commits no partial row. After a successful save the recordset is already closed
			' and this step is skipped.
			If rsData IsNot Nothing Then
				If rsData.State = ObjectStateEnum.adStateOpen Then
					If rsData.EditMode <> EditModeEnum.adEditNone Then rsData.CancelUpdate()
					rsData.Close()
				End If
			End If
			rsData = Nothing
			' The connection is closed on every path, including success.
			If cnADO IsNot Nothing Then
				If cnADO.State = ObjectStateEnum.adStateOpen Then cnADO.Close()
			End If
			cnADO = Nothing
		End Try

	End Function

	Private Sub MACPHeader_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		'We have to get the handle at this point to keep the controls shared in memory
		'If you don't do this, the shared controls blow up on linux systems because
		'the lazy load attempts to create the controls after the constructor has been
		'run and then it creates a second instance of the control in memory.

		Try
			' Reading Handle forces handle creation. On that call the sub exits, skipping the GPS,
			' field and button setup below.
			If Not Me.IsHandleCreated Then
				Dim hwnd As IntPtr = Me.Handle
				Exit Sub
			End If
		Catch ex As Exception

		End Try

		Try
			' If the GPS device cannot be created, the error is ignored and ctlPTGPS keeps its
			' previous value.
			Me.ctlPTGPS = New GPSDevice()
		Catch ex As Exception

		End Try
		' A fresh Fields collection replaces any earlier one before the custom fields are cleared.
		Me.mdictFields = New Fields
		Me.ClearCustomFields()

		'Set the images for the buttons
		Try
			' Image 0 of imlGPS goes on the get-GPS button and image 1 on the configure button.
			Me.tspbGetGPS.Image = Me.imlGPS.Images(0)
			Me.tspbConfigureGPS.Image = Me.imlGPS.Images(1)

			'Remove the custom tab page until it is needed (i.e. naming convention)
			Me.tabHeader.TabPages.Remove(Me.tbpCustom)

			' A resize is forced so the layout is recalculated after the custom tab is taken out.
			Me.OnResize(New EventArgs())

		Catch ex As Exception

		End Try

	End Sub

	''' <summary>
	''' Marks the chimney label bold for level 1 inspections, and bold red if the naming convention
	''' lists it. Setting Font inside this handler raises FontChanged again; the static flag, one
	''' per control instance, makes that nested call return at once.
	''' </summary>
	Private Sub RequiredLevel1Label_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	 lblChimneyII.FontChanged

		Static CircularReference1 As Boolean = False

		If CircularReference1 Then Exit Sub

		Try
			CircularReference1 = True

			If Me.Level = InspectionLevel.Level1 Then
				DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
			End If

			If Me.mdictNamingConventionFields Is Nothing Then

			Else
				Try
					' The naming convention lookup uses the label's Tag. An entry that is not
					' Nothing means the field is required. An exception during the lookup, for
					' example from a label whose Tag is Nothing, resets the colour to black.
					If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

					Else
						' Level 1 labels were already made bold above, so the bold font is only
						' rebuilt for other levels.
						If Me.Level <> InspectionLevel.Level1 Then DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
						DirectCast(sender, Control).ForeColor = Color.Red
					End If
				Catch ex As Exception
					DirectCast(sender, Control).ForeColor = Color.Black
				End Try
			End If

		Catch ex As Exception

		Finally
			' The flag is cleared in Finally so later genuine font changes are still handled after
			' an error.
			CircularReference1 = False

		End Try

	End Sub

	''' <summary>
	''' When the frame-missing box is both enabled and checked, the level 2 emphasis is skipped and
	''' only naming convention marking applies. Otherwise the general level 2 handler does the work.
	''' The font it sets raises FontChanged back into this handler, where CircularReference2 stops
	''' it.
	''' </summary>
	Private Sub RequiredLevel2LabelPerFrameCondition_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	 lblFrameBearingSurfaceDepth.FontChanged,
	 lblFrameBearingSurfaceWidth.FontChanged,
	 lblFrameClearOpeningDiameter.FontChanged

		Static CircularReference2 As Boolean = False

		If CircularReference2 Then Exit Sub

		Try
			CircularReference2 = True
			If Not (Me.chkFrameConditionMissing.Enabled And Me.chkFrameConditionMissing.Checked) Then
				Me.RequiredLevel2Label_FontChanged(sender, e)

			Else
				If Me.mdictNamingConventionFields Is Nothing Then

				Else
					Try
						If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

						Else
							DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
							DirectCast(sender, Control).ForeColor = Color.Red
						End If
					Catch ex As Exception
						DirectCast(sender, Control).ForeColor = Color.Black
					End Try
				End If
			End If

		Catch ex As Exception

		Finally
			CircularReference2 = False

		End Try

	End Sub

	Private Sub RequiredLevel2LabelPerBenchPresent_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	 lblBenchMaterial.FontChanged

		Static CircularReference3 As Boolean = False

		If CircularReference3 Then Exit Sub

		Try
			CircularReference3 = True
			' The comparison ignores case, so "None" and "NONE" both count as no bench. Only then
			' does the label lose its level 2 emphasis.
			If Me.cboBenchPresent.Text.ToUpper <> "NONE" Then
				Me.RequiredLevel2Label_FontChanged(sender, e)

			Else
				If Me.mdictNamingConventionFields Is Nothing Then

				Else
					Try
						If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

						Else
							DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
							DirectCast(sender, Control).ForeColor = Color.Red
						End If
					Catch ex As Exception
						DirectCast(sender, Control).ForeColor = Color.Black
					End Try
				End If
			End If

		Catch ex As Exception

		Finally
			CircularReference3 = False

		End Try

	End Sub

	''' <summary>
	''' General level 2 rule, wired to ten labels and also called by the conditional handlers: bold
	''' at level 2, and bold red when the naming convention lists the label's Tag.
	''' </summary>
	Private Sub RequiredLevel2Label_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	 lblRimToInvert.FontChanged,
	 lblGradeToInvert.FontChanged,
	 lblRimToGrade.FontChanged,
	 lblPrecleaning.FontChanged,
	 lblConeDepth.FontChanged,
	 lblChannelExposure.FontChanged,
	 lblChannelType.FontChanged,
	 lblChannelMaterial.FontChanged,
	 lblWallDepth.FontChanged,
	 lblChimneyDepth.FontChanged

		Static CircularReference4 As Boolean = False

		If CircularReference4 Then Exit Sub

		Try
			CircularReference4 = True

			If Me.Level = InspectionLevel.Level2 Then DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)

			If Me.mdictNamingConventionFields Is Nothing Then

			Else
				Try
					If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

					Else
						If Me.Level <> InspectionLevel.Level2 Then DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
						DirectCast(sender, Control).ForeColor = Color.Red
					End If
				Catch ex As Exception
					DirectCast(sender, Control).ForeColor = Color.Black
				End Try
			End If

		Catch ex As Exception

		Finally
			CircularReference4 = False

		End Try

	End Sub

	Private Sub lblCoverBearingSurfaceDiameterWidth_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	 lblCoverBearingSurfaceDiameterWidth.FontChanged

		Static CircularReference5 As Boolean = False

		If CircularReference5 Then Exit Sub

		Try
			CircularReference5 = True
			' Only a cover shape that is not circular and not blank, with a diameter entered,
			' defers to the cover-condition level 2 rule. For example, "Square" with "24" defers,
			' while "Circular" or an empty shape gets only naming convention marking.
			If Not (Me.cboCoverShape.Text.ToUpper = "CIRCULAR") And Not (Me.cboCoverShape.Text.ToUpper = "") And Me.txtCoverBearingSurfaceDiameter.Text.Length > 0 Then
				Me.RequiredLabelPerCoverConditionLevel2_FontChanged(sender, e)

			Else
				If Me.mdictNamingConventionFields Is Nothing Then

				Else
					Try
						If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

						Else
							DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
							DirectCast(sender, Control).ForeColor = Color.Red
						End If
					Catch ex As Exception
						DirectCast(sender, Control).ForeColor = Color.Black
					End Try
				End If
			End If

		Catch ex As Exception

		Finally
			CircularReference5 = False

		End Try

	End Sub

	Private Sub lblRingAdjustmentHeight_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	lblRingAdjustmentHeight.FontChanged

		Static CircularReference6 As Boolean = False

		If CircularReference6 Then Exit Sub

		Try
			CircularReference6 = True

			' Without a naming convention, the height box is enabled unless the ring type is NONE.
			' A listed label enables it regardless, an entry of Nothing leaves it as it is, and a
			' failed lookup falls back to the ring-type rule.
			If Me.mdictNamingConventionFields Is Nothing Then
				Me.txtRingAdjustmentHeight.Enabled = (Me.cboRingType.Text.ToUpper <> "NONE")
			Else
				Try
					If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

					Else
						DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
						DirectCast(sender, Control).ForeColor = Color.Red
						Me.txtRingAdjustmentHeight.Enabled = True
					End If
				Catch ex As Exception
					DirectCast(sender, Control).ForeColor = Color.Black
					Me.txtRingAdjustmentHeight.Enabled = (Me.cboRingType.Text.ToUpper <> "NONE")
				End Try
			End If

		Catch ex As Exception

		Finally
			CircularReference6 = False

		End Try

	End Sub

	Private Sub RequiredLabelPerCoverConditionLevel2_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	 lblCoverBearingSurfaceDiameter.FontChanged

		Static CircularReference7 As Boolean = False

		If CircularReference7 Then Exit Sub

		Try
			CircularReference7 = True
			' A cover marked missing, through an enabled and checked box, drops the level 2
			' emphasis for the diameter label.
			If Not (Me.chkCC_Missing.Enabled And Me.chkCC_Missing.Checked) Then
				Me.RequiredLevel2Label_FontChanged(sender, e)

			Else
				If Me.mdictNamingConventionFields Is Nothing Then

				Else
					Try
						If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

						Else
							DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
							DirectCast(sender, Control).ForeColor = Color.Red
						End If
					Catch ex As Exception
						DirectCast(sender, Control).ForeColor = Color.Black
					End Try
				End If
			End If

		Catch ex As Exception

		Finally
			CircularReference7 = False

		End Try

	End Sub

	Private Sub lblCoverSize2_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	lblCoverSize2.FontChanged

		Static CircularReference8 As Boolean = False

		If CircularReference8 Then Exit Sub

		Try
			CircularReference8 = True
			' Same shape test as the diameter label, but keyed on the cover size text and
			' deferring to the general cover-condition handler.
			If Not (Me.cboCoverShape.Text.ToUpper = "CIRCULAR") And Not (Me.cboCoverShape.Text.ToUpper = "") And Me.txtCoverSize.Text.Length > 0 Then
				Me.RequiredLabelPerCoverCondition_FontChanged(sender, e)

			Else
				If Me.mdictNamingConventionFields Is Nothing Then

				Else
					Try
						If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

						Else
							DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
							DirectCast(sender, Control).ForeColor = Color.Red
						End If
					Catch ex As Exception
						DirectCast(sender, Control).ForeColor = Color.Black
					End Try
				End If
			End If

		Catch ex As Exception

		Finally
			CircularReference8 = False

		End Try

	End Sub

	Private Sub RequiredLabelPerCoverCondition_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	 lblCoverShape.FontChanged,
	 lblCoverSize1.FontChanged,
	 lblCoverMaterial.FontChanged,
	 lblCoverFit.FontChanged

		Static CircularReference9 As Boolean = False

		If CircularReference9 Then Exit Sub

		Try
			CircularReference9 = True
			' Unless the cover is marked missing, these cover labels follow
			' RequiredLabel_FontChanged.
			If Not (Me.chkCC_Missing.Enabled And Me.chkCC_Missing.Checked) Then
				Me.RequiredLabel_FontChanged(sender, e)

			Else
				If Me.mdictNamingConventionFields Is Nothing Then

				Else
					Try
						If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

						Else
							DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
							DirectCast(sender, Control).ForeColor = Color.Red
						End If
					Catch ex As Exception
						DirectCast(sender, Control).ForeColor = Color.Black
					End Try
				End If
			End If

		Catch ex As Exception

		Finally
			CircularReference9 = False

		End Try

	End Sub

	Private Sub RequiredLabelPerRingType_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	 lblRingMaterial.FontChanged

		Static CircularReference10 As Boolean = False

		If CircularReference10 Then Exit Sub

		Try
			CircularReference10 = True
			' Any ring type other than NONE, in any case, lets the ring material label follow
			' RequiredLabel_FontChanged.
			If Me.cboRingType.Text.ToUpper <> "NONE" Then
				Me.RequiredLabel_FontChanged(sender, e)

			Else
				If Me.mdictNamingConventionFields Is Nothing Then

				Else
					Try
						If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

						Else
							DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
							DirectCast(sender, Control).ForeColor = Color.Red
						End If
					Catch ex As Exception
						DirectCast(sender, Control).ForeColor = Color.Black
					End Try
				End If
			End If

		Catch ex As Exception

		Finally
			CircularReference10 = False

		End Try

	End Sub

	Private Sub RequiredLabelPerFrameCondition(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	 lblFrameMaterial.FontChanged,
	 lblFrameOffsetDistance.FontChanged

		Static CircularReference11 As Boolean = False

		If CircularReference11 Then Exit Sub

		Try
			CircularReference11 = True
			' Unless the frame is marked missing, frame material and offset follow
			' RequiredLabel_FontChanged.
			If Not (Me.chkFrameConditionMissing.Enabled And Me.chkFrameConditionMissing.Checked) Then
				Me.RequiredLabel_FontChanged(sender, e)

			Else
				If Me.mdictNamingConventionFields Is Nothing Then

				Else
					Try
						If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

						Else
							DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
							DirectCast(sender, Control).ForeColor = Color.Red
						End If
					Catch ex As Exception
						DirectCast(sender, Control).ForeColor = Color.Black
					End Try
				End If
			End If

		Catch ex As Exception

		Finally
			CircularReference11 = False

		End Try

	End Sub

	Private Sub RequiredLabelperFrameandSealCondition_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
	 lblFrameSealInflow.FontChanged

		Static CircularReference12 As Boolean = False

		If CircularReference12 Then Exit Sub

		Try
			CircularReference12 = True
			' Two levels of checks apply here: if the seal is not marked missing, the
			' frame-condition handler runs next and checks the frame-missing box before reaching
			' RequiredLabel_FontChanged. Each handler's own flag blocks its own reentry.
			If Not (Me.chkFrameSealConditionMissing.Enabled And Me.chkFrameSealConditionMissing.Checked) Then
				Me.RequiredLabelPerFrameCondition(sender, e)

			Else
				If Me.mdictNamingConventionFields Is Nothing Then

				Else
					Try
						If Me.mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) Is Nothing Then

						Else
							DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
							DirectCast(sender, Control).ForeColor = Color.Red
						End If
					Catch ex As Exception
						DirectCast(sender, Control).ForeColor = Color.Black
					End Try
				End If
			End If

		Catch ex As Exception

		Finally
			CircularReference12 = False

		End Try

	End Sub

End Class
