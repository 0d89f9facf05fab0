' Holds the shared state of a SolidWorks add-in class: the application and document references,
' attribute definitions, cached hole data, board extents and face names, and the events it raises.
' The only methods here wrap the SolidWorks user progress bar, which must be driven in the order
' Start, Update, End. Start fetches the bar once and keeps it in a field, so Update or End called
' before any Start finds that field empty.
Option Explicit On
Option Strict Off

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.SWRoutingLib
Imports SolidWorksTools
Imports cwLanguage.clsLanguage
Imports System.Windows.Forms
Imports cwUDTDEF
Imports DevComponents.DotNetBar2


Partial Public Class clsSWFunc


#Region "Local Variables"
    ''' <summary>
    ''' Shared, so one reference is common to every instance of the class rather than belonging to
    ''' any single one.
    ''' </summary>
    Private Shared mInstance As clsSWFunc

    Private swProcess As Process

    ''' <summary>
    ''' WithEvents lets this class handle these objects' events through Handles clauses, and
    ''' reassigning a field switches which object's events arrive.
    ''' </summary>
    Private WithEvents objSWApp As SldWorks
    Private WithEvents objSWModel As ModelDoc2
    Private WithEvents objSWTestModel As ModelDoc2
    Private WithEvents objSWBoardModel As ModelDoc2
    Private WithEvents objSWAssy As AssemblyDoc
    Private WithEvents AssyEventHandler As AssemblyEventHandler
    Private WithEvents PartDocEventHandler As PartEventHandler

    Private openAssyDocs As Hashtable
    Private openPartDocs As Hashtable

    Private WithEvents objSWProperties As frmSWProperties
    Private swAttDef As SolidWorks.Interop.sldworks.AttributeDef
    Private swAttDef2010 As SolidWorks.Interop.sldworks.AttributeDef


    Private AttIdentifierValue As SolidWorks.Interop.sldworks.Parameter
    Private AttRefDesValue As SolidWorks.Interop.sldworks.Parameter
    Private AttPartNoValue As SolidWorks.Interop.sldworks.Parameter
    Private AttPackValue As SolidWorks.Interop.sldworks.Parameter

    Private AttID As Integer
    Private AttributeType As Byte
    Private swSketchAttDef As SolidWorks.Interop.sldworks.AttributeDef
    Private sketchAttIdentifierValue As SolidWorks.Interop.sldworks.Parameter

    Private objUDTDEF As clsUDTDEF

    Private AssyAlignment As Byte
    Private SketchPlaneName As String
    Private swVersion As Integer

    Private cachedPlatedHoles As cwUDTDEF.clsBaseComponent
    Private cachedUnplatedHoles As cwUDTDEF.clsBaseComponent

    Private swTaskPane As TaskpaneView



    'Board variables
    Private objBoardComponent As Component2
    Private BoardZMax As Double
    Private BoardZMin As Double
    Private BoardZCtr As Double

    Private isAssy As Boolean

    Private objSWProgressBar As UserProgressBar

    Private objTopFace As Feature
    Private objBottomFace As Feature

    Private strTopFaceName As String
    Private strBottomFaceName As String

    Public topTracesBMP As String
    Public bottomTracesBMP As String

#End Region

#Region "Events"

    Public Event FillModifiedHolesList As FillModifiedHolesListEventHandler
    Public Event FillMainFormHolesList As FillMainFormHolesListEventHandler
    Public Event HighlighFeature As HighlighFeatureEventHandler
    Public Event WizardCompleted As WizardCompletedEventHandler
    Public Event SendFeedback As SendFeedbackEventHandler
    Public Event SendProgress As SendProgressEventHandler

    Public Event SWKeypress As SWKeypressEventHandler

    Public Event FillModifiedKeepoutList As FillModifiedKeepoutListEventHandler
    Public Event GetBoardSideofCurrKeepout As GetBoardSideofCurrKeepoutEventHandler
    Public Event GenerateNamesForHoleFeatures As GenerateNamesForHoleFeaturesEventHandler
    Public Event GetCustomNamesAndState As GetCustomNamesAndStateEventHandler
#End Region

    ''' <summary>
    ''' count is the bar's upper bound from zero, so with count 40 an update of 20 shows it half
    ''' filled.
    ''' </summary>
    Public Sub StartSWProgressBar(count As Integer)
        ' objSWApp must already be set, since the bar is requested from it only on the first call
        ' and reused afterwards.
        If IsNothing(objSWProgressBar) Then
            Call objSWApp.GetUserProgressBar(objSWProgressBar)
        End If
        objSWProgressBar.Start(0, count, "")
    End Sub
    Public Sub UpdateSWProgressBar(count As Integer)
        objSWProgressBar.UpdateProgress(count)
    End Sub
    Public Sub EndSWProgressBar()
        ' The field stays set after End, so the next Start restarts this same bar.
        objSWProgressBar.End()
    End Sub

End Class
