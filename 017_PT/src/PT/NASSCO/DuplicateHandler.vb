' A dialog that asks the user how to treat a potential duplicate inspection. The caller sets
' InspectionType, which picks the heading text, and InspectionID, which is shown on a label. Each
' button stores a choice in DuplicateBehavior and hides the form rather than closing it, so the
' caller can still read that choice afterwards.
Namespace PT.NASSCO
Public Class DuplicateHandler

    Public Enum InspectionTypes
        itUndefined = 0
        itManhole = 1
        itMainline = 2
        itLateral = 4
    End Enum

    Public Enum DuplicateBehaviorConstants
        dupeSkip = 0
        dupeOverwrite = 1
        dupeImport = 2
        dupeAsk = 3
    End Enum

    Private mInspectionType As InspectionTypes

#Region " User Methods "

    ''' <summary>
    ''' Load runs when the form is first shown, so any DuplicateBehavior set before then is replaced
    ''' by skip, which stays the answer if the form is dismissed without a button.
    ''' </summary>
    Private Sub DuplicateHandler_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        DuplicateBehavior = DuplicateBehaviorConstants.dupeSkip
    End Sub

    Private Sub cmdOverwrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOverwrite.Click
        DuplicateBehavior = DuplicateBehaviorConstants.dupeOverwrite
        ' Hiding keeps the form and its DuplicateBehavior value available to the caller.
        Me.Hide()
    End Sub

    Private Sub cmdDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDuplicate.Click
        DuplicateBehavior = DuplicateBehaviorConstants.dupeImport
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Cancel counts as skip, matching the Load default.
        DuplicateBehavior = DuplicateBehaviorConstants.dupeSkip
        Me.Hide()
    End Sub

    ''' <summary>
    ''' None of the buttons sets dupeAsk.
    ''' </summary>
    Public Property DuplicateBehavior() As DuplicateBehaviorConstants

    ' What kind of inspection did were we processing?
    ' Change the message to reflect the kind of messages we expect.
    Public Property InspectionType() As InspectionTypes
        Get
            Return mInspectionType
        End Get
        Set(ByVal Value As InspectionTypes)
            Dim Message As String
            mInspectionType = Value
            ' Only exact values match; a combined value such as 3 (manhole plus mainline) falls to
            ' Case Else and gets the generic message.
            Select Case mInspectionType
                Case InspectionTypes.itManhole
                    Message = "A potential duplicate has been detected in the manhole inspection collection:"
                Case InspectionTypes.itMainline
                    Message = "A potential duplicate has been detected in the mainline inspection collection:"
                Case InspectionTypes.itLateral
                    Message = "A potential duplicate has been detected in the lateral inspection collection:"
                Case Else
                    Message = "A potential duplicate has been detected in the inspection collection:"
            End Select
            Me.lblDuplicates.Text = Message
        End Set
    End Property

    Public Property InspectionID() As String
        Get
            ' No field backs this property; the label text is the stored value.
            Return Me.lblInspectionID.Text
        End Get
        Set(value As String)
            Me.lblInspectionID.Text = value
        End Set
    End Property
#End Region

End Class
End Namespace
