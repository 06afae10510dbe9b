' Declares the fields, events and COM identity of a Windows Forms user control that is visible to
' COM. Its visible surface is a tab control with seven pages holding labelled text boxes, combo
' boxes, check boxes and group boxes. The three GUID constants feed the ComClass attribute, which
' gives COM clients a class, an interface for the public members, and an event source interface
' through which the declared events reach them. Each control is held in a WithEvents field, so
' methods with Handles clauses naming that field are wired to whatever control the field currently
' holds. The private fields at the end carry per-instance state and have no initializers.
Imports System.ComponentModel
Imports pt_AccessDB
Imports pt_AccessRS
Imports TORVOTEC.FieldTools
Imports OpenFileDialog = System.Windows.Forms.OpenFileDialog
Imports MiviTix.SharedControlProperties
Imports PTMACPComboCtl
<System.Runtime.InteropServices.ComVisible(True)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<ComClass(MACPHeader.ClassId, MACPHeader.InterfaceId, MACPHeader.EventsId)> _
Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

#Region "Windows Form Designer generated code "
	''' <summary>
	''' ComClass reads these as the coclass, class interface and event interface identities. They
	''' must be constants because attribute arguments have to be compile-time values. Once clients
	''' are registered against them, changing any one makes the control a different COM type to
	''' those clients.
	''' </summary>
	Public Const ClassId As System.String = "e5d8005c-8bd2-4390-b388-754f2a4865e8"
	Public Const InterfaceId As System.String = "8eebf8c5-ea25-4cc2-a79c-5d28c3a1e30c"
	''' <summary>
	''' The events declared below are exposed to COM clients through the interface with this id.
	''' </summary>
	Public Const EventsId As System.String = "dcbac63c-ba2c-4df3-aae2-a650efc951b3"

	'Required by UserControl
	Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Assigning a control to a WithEvents field hooks every method whose Handles clause names the
    ''' field. Reassigning it unhooks the old control and hooks the new one, so swapping a control
    ''' at run time keeps its handlers. Friend access opens these fields to any code in the same
    ''' assembly.
    ''' </summary>
    Friend WithEvents tabHeader As System.Windows.Forms.TabControl
    ''' <summary>
    ''' A page appears in tabHeader only after it is added to the TabPages collection. Declaring the
    ''' field alone creates no page.
    ''' </summary>
    Friend WithEvents tbpGeneralAsset As System.Windows.Forms.TabPage
    Friend WithEvents tbpGeneralInspection As System.Windows.Forms.TabPage
    Friend WithEvents tbpCover As System.Windows.Forms.TabPage
    Friend WithEvents tbpInsert As System.Windows.Forms.TabPage
    Friend WithEvents tbpFrameRing As System.Windows.Forms.TabPage
    Friend WithEvents tbpChimneyCone As System.Windows.Forms.TabPage
    Friend WithEvents tbpWallBenchChannel As System.Windows.Forms.TabPage

    Friend WithEvents txtDrainageArea As System.Windows.Forms.TextBox
    Friend WithEvents lblDrainageArea As PTLabel
    Friend WithEvents txtSystemOwner As System.Windows.Forms.TextBox
    Friend WithEvents lblSystemOwner As PTLabel
    Friend WithEvents txtStreet As System.Windows.Forms.TextBox
    Friend WithEvents lblStreet As PTLabel
    Friend WithEvents txtRimToInvert As System.Windows.Forms.TextBox
    Friend WithEvents lblRimToInvert As PTLabel
    Friend WithEvents txtManholeNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblManholeNumber As PTLabel
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents lblCity As PTLabel
    Friend WithEvents txtGradeToInvert As System.Windows.Forms.TextBox
    Friend WithEvents lblGradeToInvert As PTLabel
    Friend WithEvents txtRimToGrade As System.Windows.Forms.TextBox
    Friend WithEvents lblRimToGrade As PTLabel
    ''' <summary>
    ''' Every cbo field in this class is a PTMACPCombo rather than a standard ComboBox, and every
    ''' lbl field is a PTLabel.
    ''' </summary>
    Friend WithEvents cboMHUse As PTMACPCombo
    Friend WithEvents lblMHUse As PTLabel
    Friend WithEvents txtYearBuilt As System.Windows.Forms.TextBox
    Friend WithEvents lblYearBuilt As PTLabel
    Friend WithEvents txtYearRehabilitated As System.Windows.Forms.TextBox
    Friend WithEvents lblYearRehabilitated As PTLabel
    Friend WithEvents lblCategory As PTLabel
    Friend WithEvents txtCategory As System.Windows.Forms.TextBox
    Friend WithEvents cboLocationCode As PTMACPCombo
    Friend WithEvents lblLocationCode As PTLabel
    Friend WithEvents cboRunoffPotential As PTMACPCombo
    Friend WithEvents lblRunoffPotential As PTLabel
    Friend WithEvents cboAccessPointType As PTMACPCombo
    Friend WithEvents lblAccessPointType As PTLabel
    Friend WithEvents fraGPSInfo As System.Windows.Forms.GroupBox
    Friend WithEvents cboGPSAccuracy As PTMACPCombo
    Friend WithEvents lblGPSAccuracy As PTLabel
    Friend WithEvents txtGPSCoordinateSystem As System.Windows.Forms.TextBox
    Friend WithEvents lblGPSCoordinateSystem As PTLabel
    ''' <summary>
    ''' Only the three GPS coordinate fields use TextBoxExtraInfo. All other text inputs are plain
    ''' TextBox, so anything specific to TextBoxExtraInfo applies to txtGPSX, txtGPSY and txtGPSZ
    ''' alone.
    ''' </summary>
    Friend WithEvents txtGPSZ As TextBoxExtraInfo
    Friend WithEvents lblGPSZ As PTLabel
    Friend WithEvents txtGPSY As TextBoxExtraInfo
    Friend WithEvents lblGPSY As PTLabel
    Friend WithEvents txtGPSX As TextBoxExtraInfo
    Friend WithEvents lblGPSX As PTLabel
    Friend WithEvents txtCertificateNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblCertificateNumber As PTLabel
    Friend WithEvents txtSurveyorName As System.Windows.Forms.TextBox
    Friend WithEvents lblSurveyorName As PTLabel
    Friend WithEvents lblDate As PTLabel
    Friend WithEvents txtTime As System.Windows.Forms.TextBox
    Friend WithEvents lblTime As PTLabel
    Friend WithEvents txtLocationDetails As System.Windows.Forms.TextBox
    Friend WithEvents lblLocationDetails As PTLabel
    Friend WithEvents cboPrecleaning As PTMACPCombo
    Friend WithEvents lblPrecleaning As PTLabel
    Friend WithEvents cboPurpose As PTMACPCombo
    Friend WithEvents lblPurpose As PTLabel
    Friend WithEvents txtMediaNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblMediaNumber As PTLabel
    Friend WithEvents lblDateCleaned As PTLabel
    Friend WithEvents cboWeather As PTMACPCombo
    Friend WithEvents lblWeather As PTLabel
    Friend WithEvents cboInspectionStatus As PTMACPCombo
    Friend WithEvents lblInspectionStatus As PTLabel
    Friend WithEvents fraCoverTypes As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' CheckBox controls are not mutually exclusive, unlike RadioButton. Several boxes sharing a
    ''' prefix, such as CT_, ST_ or CC_, can therefore be checked at the same time.
    ''' </summary>
    Friend WithEvents chkCT_Locking As System.Windows.Forms.CheckBox
    Friend WithEvents chkCT_InnerCover As System.Windows.Forms.CheckBox
    Friend WithEvents chkCT_Bolted As System.Windows.Forms.CheckBox
    Friend WithEvents chkCT_Gasketed As System.Windows.Forms.CheckBox
    Friend WithEvents chkCT_Vented As System.Windows.Forms.CheckBox
    Friend WithEvents chkCT_Solid As System.Windows.Forms.CheckBox
    Friend WithEvents fraSurfaceType As System.Windows.Forms.GroupBox
    Friend WithEvents chkST_ZZ As System.Windows.Forms.CheckBox
    Friend WithEvents chkST_GR As System.Windows.Forms.CheckBox
    Friend WithEvents chkST_GD As System.Windows.Forms.CheckBox
    Friend WithEvents chkST_CC As System.Windows.Forms.CheckBox
    Friend WithEvents chkST_CO As System.Windows.Forms.CheckBox
    Friend WithEvents chkST_AS As System.Windows.Forms.CheckBox
    Friend WithEvents fraCoverCondition As System.Windows.Forms.GroupBox
    Friend WithEvents chkCC_Missing As System.Windows.Forms.CheckBox
    Friend WithEvents chkCC_Corroded As System.Windows.Forms.CheckBox
    Friend WithEvents chkCC_BoltsMissing As System.Windows.Forms.CheckBox
    Friend WithEvents chkCC_Broken As System.Windows.Forms.CheckBox
    Friend WithEvents chkCC_Cracked As System.Windows.Forms.CheckBox
    Friend WithEvents chkCC_Sound As System.Windows.Forms.CheckBox
    Friend WithEvents fraCoverGeometry As System.Windows.Forms.GroupBox
    Friend WithEvents cboCoverShape As PTMACPCombo
    Friend WithEvents lblCoverShape As PTLabel
    Friend WithEvents txtCoverSize As System.Windows.Forms.TextBox
    Friend WithEvents lblCoverSize1 As PTLabel
    Friend WithEvents lblCoverSize As PTLabel
    Friend WithEvents txtCoverSizeWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblCoverSize2 As PTLabel
    Friend WithEvents fraHoles As System.Windows.Forms.GroupBox
    Friend WithEvents txtHoleNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblHoleDiameter As PTLabel
    Friend WithEvents lblHoleNumber As PTLabel
    Friend WithEvents lblCoverMaterial As PTLabel
    Friend WithEvents cboCoverMaterial As PTMACPCombo
    Friend WithEvents fraCoverBearingSurface As System.Windows.Forms.GroupBox
    Friend WithEvents txtCoverBearingSurfaceDiameter As System.Windows.Forms.TextBox
    Friend WithEvents lblCoverBearingSurfaceDiameter As PTLabel
    Friend WithEvents txtCoverBearingSurfaceDiameterWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblCoverBearingSurfaceDiameterWidth As PTLabel
    Friend WithEvents cboHoleDiameter As PTMACPCombo
    Friend WithEvents lblCoverFit As PTLabel
    Friend WithEvents cboCoverFit As PTMACPCombo
    Friend WithEvents fraFrameBearingSurface As System.Windows.Forms.GroupBox
    Friend WithEvents txtFrameBearingSurfaceDepth As System.Windows.Forms.TextBox
    Friend WithEvents lblFrameBearingSurfaceDepth As PTLabel
    Friend WithEvents txtFrameBearingSurfaceWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblFrameBearingSurfaceWidth As PTLabel
    Friend WithEvents lblFrameMaterial As PTLabel
    Friend WithEvents txtAdditionalInfo As System.Windows.Forms.TextBox
    Friend WithEvents lblAdditionalInfo As PTLabel
    Friend WithEvents cboInspectionLevel As PTMACPCombo
    Friend WithEvents lblInspectionLevel As PTLabel
    Friend WithEvents txtAddtionalComponentInfo As System.Windows.Forms.TextBox
    Friend WithEvents lblAdditionalComponentInfo As PTLabel
    Friend WithEvents cboEvidenceSurcharge As PTMACPCombo
    ''' <summary>
    ''' These share the CC_, CT_ and other prefixes of the group boxes above but are declared apart
    ''' from them. A check box's group is set by its Parent, not by where or how its field is
    ''' declared.
    ''' </summary>
    Friend WithEvents chkCC_RestraintMissing As System.Windows.Forms.CheckBox
    Friend WithEvents chkCC_RestraintDefective As System.Windows.Forms.CheckBox
    Friend WithEvents chkCT_HatchDouble As System.Windows.Forms.CheckBox
    Friend WithEvents chkCT_HatchSingle As System.Windows.Forms.CheckBox
    Friend WithEvents chkCT_Lamphole As System.Windows.Forms.CheckBox
    Friend WithEvents chkInsertConditionCorroded As System.Windows.Forms.CheckBox
    Friend WithEvents lblRingMaterial As PTLabel
    Friend WithEvents cboAdjustmentRingMaterial As PTMACPCombo
    Friend WithEvents chkFrameSealConditionMissing As System.Windows.Forms.CheckBox
    Friend WithEvents cboChannelInstalled As PTMACPCombo
#End Region 

    ''' <summary>
    ''' Shadows hides UserControl's inherited Click for callers typed as MACPHeader, so a RaiseEvent
    ''' Click in this class raises only this event. Handlers attached through a base Control
    ''' reference listen to the inherited event instead.
    ''' </summary>
    Public Shadows Event Click As ClickEventHandler
    Public Event DblClick As DblClickEventHandler
    Public Event MouseDownVB As MouseDownVBEventHandler
    Public Event MouseUpVB As MouseUpVBEventHandler
    Public Event HeaderChangedEvent As HeaderChangedEventEventHandler
    Public Event FieldFocusChanged As FieldFocusChangedEventHandler
    ''' <summary>
    ''' Like the other events here, this one is raised only through RaiseEvent inside the class.
    ''' Because of ComClass, COM clients receive it through the EventsId interface.
    ''' </summary>
    Public Event OnError As OnErrorEventHandler

    ''' <summary>
    ''' None of these fields has an initializer. Strings and object fields start as Nothing,
    ''' Booleans as False, and the Long as 0 until some code assigns them.
    ''' </summary>
    Private mstrDBPath As String
    Private mlngMHID As Long
    ''' <summary>
    ''' This field starts at InspectionLevel's default value, not at any value chosen in this class.
    ''' </summary>
    Private milInspectionLevel As InspectionLevel
    Private mbolChangeOnID As Boolean
    Private mbolReadOnly As Boolean
    ''' <summary>
    ''' This list is Nothing until a List is assigned, so calling Add or iterating before then
    ''' throws NullReferenceException.
    ''' </summary>
    Private maobjCustomFields As List(Of System.Windows.Forms.Control)
    Private mstrMPEGPath As String
    Private mbolModified As Boolean
    Private mbolLoadFirst As Boolean
    ''' <summary>
    ''' This field is typed as Fields and holds Nothing until assigned.
    ''' </summary>
    Private mdictFields As Fields
    Private mbolMetricUnits As Boolean
    Private mbolSkipNext As Boolean
    ''' <summary>
    ''' This dictionary is Nothing until created. Once created, reading a missing key through Item
    ''' throws KeyNotFoundException, while TryGetValue returns False instead. Keys compare with the
    ''' default ordinal, case-sensitive string comparer unless another comparer is passed when it is
    ''' created.
    ''' </summary>
    Private mdictNamingConventionFields As Dictionary(Of String, String)
    Private mbolFillingData As Boolean
End Class
