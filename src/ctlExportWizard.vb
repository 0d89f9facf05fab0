' Declares the fields, constructor and disposal for a wizard-style Windows Forms user control that
' works against a SolidWorks application and model through the interop types. Designer controls
' sit beside the wizard state: page tracking, cancel and navigation flags, selection filters, and
' collections of holes, keepouts and name maps. Every collection is created when the instance is,
' so none starts as Nothing. The constructor must run first because it builds the controls, and
' Dispose tears down the designer component container before the base control.
Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports System.Resources
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports SolidWorksTools
Imports DevComponents.AdvTree
Imports System.Reflection
Imports cwUDTDEF

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ctlExportWizard
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private UseNewIcons As Boolean = True

    Friend WithEvents lblBoardList3 As System.Windows.Forms.Label
    Friend WithEvents lblBoardList4 As System.Windows.Forms.Label
    Friend WithEvents lblBoardList5 As System.Windows.Forms.Label
    Friend WithEvents lblBoardList2 As System.Windows.Forms.Label
    Friend WithEvents lblBoardList1 As System.Windows.Forms.Label
    Friend WithEvents rdCreateCWX As System.Windows.Forms.RadioButton
    Friend WithEvents pic6 As System.Windows.Forms.PictureBox
    Friend WithEvents pic5 As System.Windows.Forms.PictureBox
    Friend WithEvents pic4 As System.Windows.Forms.PictureBox
    Friend WithEvents pic3 As System.Windows.Forms.PictureBox
    Friend WithEvents pic2 As System.Windows.Forms.PictureBox
    Friend WithEvents pic1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblSWFeatureTable As System.Windows.Forms.Label
    Friend WithEvents lblIndividualHolesTable As System.Windows.Forms.Label
    Friend WithEvents lblKeepout As System.Windows.Forms.Label
    Friend WithEvents lblBoardSide As System.Windows.Forms.Label
    Friend WithEvents panelListview As System.Windows.Forms.Panel
    Friend WithEvents rdFeature As System.Windows.Forms.RadioButton
    Friend WithEvents picCancel As System.Windows.Forms.PictureBox
    Friend WithEvents lblCancel As System.Windows.Forms.LinkLabel
    Friend WithEvents numComponentHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents mnuClearSelections As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemoveFeature As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddFeature As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblHoleOwner As System.Windows.Forms.Label
    Friend WithEvents cboHoleOwner As System.Windows.Forms.ComboBox
    Friend WithEvents lblHoleType As System.Windows.Forms.Label
    Friend WithEvents cboHoleType As System.Windows.Forms.ComboBox
    Friend WithEvents lblHoleAssociatedPart As System.Windows.Forms.Label
    Friend WithEvents cboHoleAssociatedPart As System.Windows.Forms.ComboBox
    Friend WithEvents CBox_ExportToCW As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents SW_Name As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CW_Name As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents New_Name As System.Windows.Forms.DataGridViewTextBoxColumn

    '=========================================================================================================
    '== MAIN CLASS DATA

    Public currentPage As Byte = 0
    ''' <summary>
    ''' Public, so the hosting code can read the wizard's page index and whether the user cancelled;
    ''' the cancel flag starts False.
    ''' </summary>
    Public userCancelled As Boolean = False
    Private firstPageShown As Byte = 0

    ''' <summary>
    ''' Because this is declared WithEvents, any Handles clauses on it start receiving application
    ''' events only after it is assigned, and they stop when it is set back to Nothing.
    ''' </summary>
    Private WithEvents objSWApp As SldWorks = Nothing
    ''' <summary>
    ''' Assigning a different model document moves the WithEvents handlers to that document, so
    ''' events from the previous document are no longer handled.
    ''' </summary>
    Private WithEvents objSWModel As ModelDoc2

    Private objBoardComponent As Component2
    Private alignmentPromptOnly As Boolean

    Private currentModelType As clsBaseComponent.ComponentType
    Private currentModelAlignment As Byte
    ''' <summary>
    ''' This array is not allocated here and stays Nothing until something assigns it.
    ''' </summary>
    Private SWFeatures() As Object

    Private atFeaturesEnabled As Boolean = True
    Private curSelFilters As Object = Nothing
    ''' <summary>
    ''' Defaults to the face selection type.
    ''' </summary>
    Private faceSelFilter As swSelectType_e = swSelectType_e.swSelFACES

    ''' <summary>
    ''' These navigation enable flags start False until set.
    ''' </summary>
    Private nextEnabled As Boolean
    Private backEnabled As Boolean
    Private startoverEnabled As Boolean

    ''' <summary>
    ''' Looks up the "swCADFunc.resAddIn" resources in the executing assembly; a lookup on a
    ''' resource set that does not exist raises MissingManifestResourceException.
    ''' </summary>
    Private rm As New ResourceManager("swCADFunc.resAddIn", System.Reflection.Assembly.GetExecutingAssembly())

    ''' <summary>
    ''' A class-level Dim is Private, and each list is created with the instance, so none of these
    ''' is Nothing after construction.
    ''' </summary>
    Dim ObjHolesList As New cwUDTDEF.clsHolesList
    Dim ObjModifiedHolesList As New cwUDTDEF.clsHolesList
    Dim ObjModifiedHoleParameterList As New cwUDTDEF.clsHolesList
    Dim ObjModifiedKeepoutsList As New cwUDTDEF.clsModifiedKeepouts
    ''' <summary>
    ''' With these string-keyed maps, Add throws on a duplicate key, while assigning through the
    ''' indexer overwrites the existing value.
    ''' </summary>
    Dim ObjNPTHDictionary As New System.Collections.Generic.Dictionary(Of String, String)
    Dim ObjPTHDictionary As New System.Collections.Generic.Dictionary(Of String, String)
    Dim UnblockUI As Boolean = True
    Dim RefDesList As New System.Collections.Generic.List(Of String)
    Public ReverseOrientation As Boolean = False

    Dim objKeepoutMap As New System.Collections.Generic.Dictionary(Of String, Integer)

    ''' <summary>
    ''' Because this is Shared, all instances of the control share one editor TextBox reference.
    ''' </summary>
    Private Shared mEditorTextBox As System.Windows.Forms.TextBox = Nothing

    ''' <summary>
    ''' Calls InitializeComponent to create the designer controls, so code that touches those
    ''' controls has to run after it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose still runs if disposing the component container
        ' throws.
        Try
            ' When disposing is False, the call comes from finalization, so managed components are
            ' left alone; the Nothing check covers a control that has no component container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
