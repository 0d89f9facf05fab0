' Starts or attaches to a running SOLIDWORKS session, then wires up per-document event handlers
' and stores hole-to-sketch id mappings as a string attribute on the board's hole sketches. The
' parameterless constructor connects by itself: it may launch the executable found in the options
' or the COM registry, then polls for the automation object. The other constructor takes an
' application object it is given. Both then run Initialise to install the keyboard hook, attach
' application events and read registry flags. Application events keep objSWModel on the active
' document and register one assembly or part handler per open document in openAssyDocs or
' openPartDocs. Other helpers check an options XML file against an admin copy and read or write
' per-user registry values.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports swCADFunc.WinHooks
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Win32
Imports System.Xml

Partial Public Class clsSWFunc
    Public objDatabase As cwDatabase.clsLibrary = cwDatabase.clsLibrary.Instance()
    Protected swExecutible As String = ""
    ''' <summary>
    ''' The hook is created with the instance but does nothing until Initialise installs it;
    ''' DestroyNotify uninstalls it before dropping the reference.
    ''' </summary>
    Protected WithEvents objHook As New LocalWindowsHook(HookType.WH_KEYBOARD)

    Public AttIdentifier As String = "CWX_Ident"
    Private AttRefDesName As String = "CWX_Refdes"
    Private AttPartNoName As String = "CWX_PartNo"
    Private AttPackName As String = "CWX_PartName"

    'sketch attribute for holes
    Private ReadOnly swSketchAttIdentifier As String = "CWX_SketchInfo"
    ''' <summary>
    ''' Attribute definition name and the name of its single string parameter. The parameter holds
    ''' entries of the form id=sketchId joined by "|".
    ''' </summary>
    Private ReadOnly swSketchIdIdentifier As String = "CWX_SketchIds"
    Public bInstantValidate As Boolean
    Public bShowProperties As Boolean
    Public bAutoInstantValidate As Boolean
    Public bCurrent As Boolean
    Public Tools As SolidWorksTools.Tools2
    Public objFrmProps As System.Windows.Forms.Form
    Public CurrentToolbarClickedApp As Integer

    Private objModDocExt As SolidWorks.Interop.sldworks.ModelDocExtension

    Public TotalCount As Long

    Public lCancelledScan As Boolean = False

    Public LastZoom As Integer = 0
    Public LastZoomSelectOnly As Boolean = True

    Private AttributeRegistered As Boolean = False
    Public RefDesList As New List(Of RefDesData)
    Public IndexerList As New List(Of RefDesIndexer)
    Public swRev As Integer
    Public WithEvents objExpWizard As New ctlExportWizard
    Public TaskPaneAdded As Boolean = False
    Public CombinedBoardExtrusionsToSingle As Boolean = False
    Public currentBoardAlignment As cwUDTDEF.clsBoard.Alignment = 0
    Public conductiveBaseHeight As Double = 0.01

    Public objCWProperties As cwPropertiesCtl.ctlMain
    Public objOptionsPath As String
    Public oPropWindow As System.Windows.Forms.Form
    Public useTracesDecal As Boolean = False
    Public storeDecalsInModel As Boolean = False
    Public bringCompInstanceHeight As Boolean = False
    Public objModifiedHolesList As New cwUDTDEF.clsHolesList
    Public ObjModifiedHoleParameterList As New cwUDTDEF.clsHolesList
    Public objModifiedKeepoutsList As New cwUDTDEF.clsModifiedKeepouts
    Public createLogFiles As String = ""
    Public uploadedfilePath As String = ""
    Public assmName As String
    Public methodAFailing As Boolean = False
    Public methodBFailing As Boolean = False
    Public testPartTrialDone As Boolean = False
    Public tempPath As String = System.IO.Path.GetTempPath
    ''' <summary>
    ''' GetTempPath returns a path that ends in a separator, so plain concatenation yields a file
    ''' directly inside the temp folder.
    ''' </summary>
    Public logFileName As String = tempPath + "CW_logFile.txt"

    ''' <summary>
    ''' Connects to or launches the application first, so Initialise runs with objSWApp already set
    ''' if the connection succeeded. The Boolean result of ConnectToCAD is not checked here.
    ''' </summary>
    Protected Sub New()
        ConnectToCAD()
        Initialise()
    End Sub

    Protected Sub New(ByVal swApp As SldWorks)
        objSWApp = swApp
        Initialise()
        If objSWApp IsNot Nothing Then
            swVersion = MajorRevision(objSWApp.RevisionNumber())
        Else
            ' Without an application object there is no revision to read, so a fixed major version
            ' is assumed.
            swVersion = 20 ' set default version number
        End If
    End Sub

    Protected Sub Initialise()
        ' The hook is installed before event handlers are attached, and the two log and path
        ' settings are read once here and cached in fields.
        objHook.Install()
        AttachEventHandlers()
        createLogFiles = GetRegistryKey("CW_Connected_CreateLog")
        ' If this per-user key is absent, uploadedfilePath keeps its empty default.
        Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\\Tellenix Systemes\\SOLIDWORKSPDM\\Servers\\3DEXPERIENCE")
        If regKey IsNot Nothing Then
            uploadedfilePath = regKey.GetValue("ShellRoot")
        End If
    End Sub

    Public Function GetLogFilesFlag() As String
        Return createLogFiles
    End Function

    Public Sub WriteLogFileData(ByVal value As String)
        ' Logging needs both the options flag and the registry value "1". Each call opens the
        ' file, appends one line and closes it again, so entries are flushed straight away.
        If cwOPTDEF.clsOptions.Instance.IsSwXDotWorks And createLogFiles = "1" Then
            Dim fileWriter As System.IO.StreamWriter
            fileWriter = System.IO.File.AppendText(logFileName)
            'This is the entry to the log file
            fileWriter.WriteLine(value)
            'This closes the file
            fileWriter.Close()
        End If
    End Sub

    ''' <summary>
    ''' Replaces any existing singleton with one bound to the supplied application, so later
    ''' Instance calls return this object.
    ''' </summary>
    Public Shared Function CreateInstance(ByVal swApp As SldWorks) As clsSWFunc
        mInstance = New clsSWFunc(swApp)
        Return mInstance
    End Function

    ''' <summary>
    ''' Lazily creates the singleton through the self-connecting constructor, which may start the
    ''' application and block for up to about a minute.
    ''' </summary>
    Public Shared Function Instance() As clsSWFunc
        If mInstance Is Nothing Then
            mInstance = New clsSWFunc
        End If
        Return mInstance
    End Function

    ''' <summary>
    ''' Passing Nothing falls back to the application's active document. With no application object
    ''' the current model is left as it is.
    ''' </summary>
    Public Sub SetActiveDoc(ByRef ModelDocIn As ModelDoc2)
        If objSWApp IsNot Nothing Then

            If ModelDocIn Is Nothing Then
                objSWModel = objSWApp.ActiveDoc
            Else
                objSWModel = ModelDocIn
            End If

        End If
    End Sub

    Private Function ConnectToCAD() As Boolean
        ' Every failing statement below is skipped rather than thrown, so COM or process errors
        ' never leave this method; failures only show as objSWApp still being Nothing.
        On Error Resume Next

        If Not IsSolidWorksRunning() Then
            ' When ReadOEMFile reports True, the method returns False at once, without launching
            ' anything or polling.
            If cwOPTDEF.clsOptions.ReadOEMFile("", cwOPTDEF.clsOptions.Instance) Then Return False

            objSWApp = Nothing
            RaiseEvent SendFeedback(cwLanguage.clsLanguage.langStr(600), 0)
            ' The resolved executable path is cached, so the registry lookup happens only on the
            ' first launch attempt.
            If swExecutible = "" Then
                swExecutible = GetCADExePath()
            End If
            'Start a new instance of SW
            If swExecutible <> "" Then
                swProcess = Process.Start(swExecutible)
                ' Gives the new process time to start before polling for its automation object.
                Thread.Sleep(5000)
            End If

        End If

        ' Polls once a second, for at most a minute. Under On Error Resume Next, a failed GetObject
        ' leaves objSWApp Nothing, so the loop simply tries again.
        Dim nTries As Integer = 0
        While objSWApp Is Nothing And nTries < 60
            objSWApp = DirectCast(GetObject(Nothing, cwOPTDEF.clsOptions.OEMProgId), SldWorks)
            nTries += 1
            Thread.Sleep(1000)
        End While

        If objSWApp Is Nothing Then
            Return False
        End If

        ' The version is read and the attribute definitions are registered only once a live
        ' application object exists, because both calls go through it.
        swVersion = MajorRevision(objSWApp.RevisionNumber())

        DefineAttributeDef()
        DefineSketchAttributeDef()
        objSWModel = objSWApp.ActiveDoc

        Return True
    End Function

    ''' <summary>
    ''' Walks the feature's sub-features in order and returns the first one whose specific feature
    ''' is a sketch, or Nothing if none is found.
    ''' </summary>
    Private Function GetSketchFromFeature(ByVal feat As Feature) As Sketch
        If feat IsNot Nothing Then
            Dim tempFeat As Feature
            Dim subObj As Object

            tempFeat = feat.GetFirstSubFeature

            Do Until tempFeat Is Nothing
                subObj = tempFeat.GetSpecificFeature2
                If TypeOf subObj Is Sketch Then
                    Return DirectCast(subObj, Sketch)
                End If
                tempFeat = tempFeat.GetNextSubFeature
            Loop
        End If

        Return Nothing
    End Function
    Private Function GetAttributeFromSketch(ByVal sketch As Sketch) As SolidWorks.Interop.sldworks.Attribute

        Dim att As SolidWorks.Interop.sldworks.Attribute = Nothing
        Dim sketchEnt As Entity = Nothing

        ' Ensures swSketchAttDef exists before the search; without it FindAttribute would have no
        ' definition to match.
        DefineSketchAttributeDef()

        If sketch IsNot Nothing Then

            Try
                ' Treats the sketch as an entity so it can be searched for attributes. Any COM
                ' failure is swallowed and reported as no attribute.
                sketchEnt = sketch
                If sketchEnt IsNot Nothing Then
                    att = sketchEnt.FindAttribute(swSketchAttDef, Nothing) 'only one instance of the sketch attribute

                End If
            Catch ex As Exception
            End Try

            If att IsNot Nothing Then
                Return att
            End If
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Returns the stored id string, or "" when the attribute or its parameter is missing;
    ''' GetSketchIds treats "" as nothing to map.
    ''' </summary>
    Private Function GetSketchIdsFromAttribute(ByVal att As SolidWorks.Interop.sldworks.Attribute) As String
        Dim param As SolidWorks.Interop.sldworks.Parameter = Nothing

        If att IsNot Nothing Then

            param = att.GetParameter(swSketchIdIdentifier)
            If param IsNot Nothing Then
                Return param.GetStringValue
            End If

        End If

        Return ""
    End Function


    Private Sub DefineSketchAttributeDef()
        'Only proceed if information not already collected
        Try
            ' The definition is built and registered only once per instance. If objSWApp is
            ' Nothing, the exception is swallowed and the definition stays Nothing, so the next
            ' call tries again.
            If swSketchAttDef Is Nothing Then
                swSketchAttDef = objSWApp.DefineAttribute(swSketchAttIdentifier)
                swSketchAttDef.AddParameter(swSketchIdIdentifier, swParamType_e.swParamTypeString, 0, 0)
                swSketchAttDef.Register()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Function GetHoleById(ByVal holes As cwUDTDEF.clsHole(), ByVal id As String) As cwUDTDEF.clsHole
        If holes IsNot Nothing Then

            For Each hole As cwUDTDEF.clsHole In holes
                ' Holes with an empty ID are never matched, even when the lookup id is also empty.
                ' The first hole with an equal ID wins.
                If hole.ID = id And hole.ID <> "" Then
                    Return hole
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies stored sketch ids onto matching holes. For example, "H1=S3|H2=S7" gives hole H1
    ''' SWSketchId "S3" and hole H2 "S7". Ids that match no hole are ignored, and holes not listed
    ''' keep their current value.
    ''' </summary>
    Public Sub GetSketchIds(ByVal plated As Boolean, ByVal holes As cwUDTDEF.clsHole())
        Dim att As SolidWorks.Interop.sldworks.Attribute
        Dim idsString As String
        Dim ids As String()
        Dim hole As cwUDTDEF.clsHole
        Dim sketchWithAtt As Sketch = Nothing

        att = GetSketchAttribute(plated, sketchWithAtt)


        idsString = ""

        If att IsNot Nothing Then

            idsString = GetSketchIdsFromAttribute(att)

            If idsString <> "" Then

                ids = idsString.Split("|"c)

                For Each idString As String In ids
                    hole = GetHoleById(holes, idString.Split("="c)(0))
                    If hole IsNot Nothing Then
                        hole.SWSketchId = idString.Split("="c)(1)
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Looks for the hole features on the board component's model when one is found, otherwise on
    ''' the current model. The name prefix is followed by "*" so numbered variants also match. It
    ''' returns the first attribute found; the ByRef sketch is left holding the last sketch
    ''' inspected. AddSketchAttribute relies on that sketch when no attribute exists yet.
    ''' </summary>
    Private Function GetSketchAttribute(ByVal platedHole As Boolean, ByRef sketchWithAtt As Sketch) As SolidWorks.Interop.sldworks.Attribute
        With cwOPTDEF.clsOptions.Instance
            Dim att As SolidWorks.Interop.sldworks.Attribute
            Dim holesFeatureName As String
            Dim tempatt As SolidWorks.Interop.sldworks.Attribute
            Dim boardComp As Component2
            Dim boardCompName As String
            Dim boardFeats As Feature()

            holesFeatureName = .GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.CWHoles)
            tempatt = Nothing
            boardComp = Nothing

            ' Plated and unplated holes live under different feature names, so each kind has its
            ' own sketch and attribute.
            If Not platedHole Then
                holesFeatureName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.CWUnplatedHoles)
            End If

            boardCompName = GetBoardComponentName(boardComp)
            If boardComp IsNot Nothing Then
                boardFeats = GetFeaturesByName(boardComp.GetModelDoc2(), holesFeatureName & "*")
            Else
                boardFeats = GetFeaturesByName(objSWModel, holesFeatureName & "*")
            End If

            If boardFeats IsNot Nothing Then
                For Each boardFeat As Feature In boardFeats
                    sketchWithAtt = GetSketchFromFeature(boardFeat)
                    tempatt = GetAttributeFromSketch(sketchWithAtt)

                    If tempatt IsNot Nothing Then
                        Return tempatt
                    End If
                Next
            End If

            Return Nothing
        End With
    End Function

    Private Function SetSketchIdAttribute(ByVal att As SolidWorks.Interop.sldworks.Attribute, ByVal value As String) As Boolean
        Dim param As SolidWorks.Interop.sldworks.Parameter = Nothing


        If att IsNot Nothing Then

            param = att.GetParameter(swSketchIdIdentifier)
            If param IsNot Nothing Then
                ' Writes the value for all configurations and passes back the API's success flag.
                ' A missing attribute or parameter gives False.
                Return param.SetStringValue2(value, swInConfigurationOpts_e.swAllConfiguration, "")
            End If

        End If

        Return False
    End Function
    ''' <summary>
    ''' Returns False when both strings are empty. With only one string set, it returns that write's
    ''' result; with both set, True requires both writes to succeed. If no attribute exists yet, one
    ''' is created on the sketch found during the search.
    ''' </summary>
    Public Function AddSketchAttributeIdStrings(ByVal platedIdString As String, ByVal unplatedIdString As String) As Boolean
        Dim sketchWithAtt As Sketch = Nothing
        Dim sketchNoAtt As Sketch = Nothing
        Dim att As SolidWorks.Interop.sldworks.Attribute = Nothing


        If platedIdString <> "" Then
            att = GetSketchAttribute(True, sketchWithAtt)
            If att Is Nothing Then
                att = AddSketchAttribute(sketchWithAtt, True)
            End If

            AddSketchAttributeIdStrings = SetSketchIdAttribute(att, platedIdString)
        End If

        If unplatedIdString <> "" Then
            att = GetSketchAttribute(False, sketchNoAtt)
            If att Is Nothing Then
                att = AddSketchAttribute(sketchNoAtt, False)
            End If

            ' The plated result is only part of the combined value when a plated string was
            ' actually written.
            AddSketchAttributeIdStrings = SetSketchIdAttribute(att, unplatedIdString) AndAlso (platedIdString = "" OrElse AddSketchAttributeIdStrings)
        End If
    End Function

    ''' <summary>
    ''' Reuses an attribute already on the sketch; otherwise it creates a new instance named after
    ''' the definition plus _PTH or _NPTH. The call to GetAttributeFromSketch also guarantees
    ''' swSketchAttDef is registered before CreateInstance5 uses it.
    ''' </summary>
    Private Function AddSketchAttribute(ByVal sketch As Sketch, ByVal plated As Boolean) As SolidWorks.Interop.sldworks.Attribute
        Dim attVal As Integer
        Dim sketchAtt As SolidWorks.Interop.sldworks.Attribute

        attVal = 0

        'if can not get att then create a new one

        sketchAtt = GetAttributeFromSketch(sketch)

        Dim nameSuffix As String = "_PTH"
        If Not plated Then
            nameSuffix = "_NPTH"
        End If

        If sketchAtt Is Nothing Then
            sketchAtt = swSketchAttDef.CreateInstance5(objSWModel, sketch, swSketchAttIdentifier & nameSuffix, attVal, swInConfigurationOpts_e.swAllConfiguration)
        End If


        Return sketchAtt
    End Function
    Private Function IsSolidWorksRunning() As Boolean
        Try

            Dim processes() As Process = System.Diagnostics.Process.GetProcesses(System.Environment.MachineName)

            For processIndex As Integer = 0 To UBound(processes)
                ' Matches process names against the executable's file name without its extension,
                ' ignoring case. For example, a path ending in app.exe matches a process named
                ' APP. The path is resolved again on every iteration, and any failure counts as
                ' not running.
                If processes(processIndex).ProcessName.ToUpper = IO.Path.GetFileNameWithoutExtension(GetCADExePath()).ToUpper Then
                    Return True
                End If
            Next

            Return False

        Catch ex As Exception
            Return False

        End Try
    End Function
    ''' <summary>
    ''' The options path takes priority. Otherwise the COM class id comes from the OEM setting or
    ''' the registered application ProgID, and its LocalServer32 command line becomes the path. Any
    ''' registry failure, including a missing key, returns "".
    ''' </summary>
    Public Function GetCADExePath() As String
        Dim rootKey As RegistryKey = Registry.ClassesRoot
        Dim Exepath As String = ""
        Dim appClsId As String = ""

        Try
            If cwOPTDEF.clsOptions.Instance.CADExecPath = "" Then
                Dim subKey As RegistryKey

                If cwOPTDEF.clsOptions.OEMClsId = "" Then
                    subKey = rootKey.OpenSubKey("SldWorks.Application\CLSID", False)
                    appClsId = subKey.GetValue("").ToString
                    subKey.Close()
                Else
                    appClsId = cwOPTDEF.clsOptions.OEMClsId
                End If

                If appClsId <> "" Then
                    Dim serverKey As RegistryKey

                    serverKey = rootKey.OpenSubKey("CLSID\" & appClsId & "\LocalServer32", False)

                    Exepath = Replace(serverKey.GetValue("").ToString(), """", "")
                    ' Quotes are stripped before normalising. " (x86)" is removed, so "C:\Program
                    ' Files (x86)\X\a.exe" becomes "C:\Program Files\X\a.exe".
                    Exepath = Replace(IO.Path.GetFullPath(Exepath), " (x86)", "")

                    serverKey.Close()
                    Return Exepath
                Else
                    Return ""
                End If

            Else
                Return cwOPTDEF.clsOptions.Instance.CADExecPath
            End If
        Catch ex As Exception
            Return ""
        End Try

    End Function

    Private Function IsCADInstalled() As Boolean
        If GetCADExePath() = "" Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Compares the names of the root's child elements in both files. For example, admin A,B,C
    ''' against browsed A,C leaves B missing. Missing elements are copied in only for a file named
    ''' ecadopt.xml when the major revision is above 25 and the folder is writable.
    ''' </summary>
    Public Function IsBrowsedFileValid(ByRef BrowsedFile As String, ByRef AdminFileName As String, Optional ByRef showErrorMsg As Boolean = True) As Boolean
        Dim browsedFileDoc As New XmlDocument()
        Dim adminfileDoc As New XmlDocument()
        Dim adminNames As New List(Of String)
        Dim browsedNames As New List(Of String)
        Dim missingNames As New List(Of String)
        Dim node As XmlNode
        Dim browsedFileName As String
        Dim directoryName As String

        Try
            adminfileDoc.Load(AdminFileName)
            For Each node In adminfileDoc.DocumentElement.SelectNodes("*")
                adminNames.Add(node.Name)
            Next

            browsedFileDoc.Load(BrowsedFile)
            For Each node In browsedFileDoc.DocumentElement.SelectNodes("*")
                browsedNames.Add(node.Name)
            Next

            ' Except also removes duplicates, so a name repeated in the admin file counts once.
            missingNames = adminNames.Except(browsedNames).ToList

            directoryName = System.IO.Path.GetDirectoryName(BrowsedFile)

            browsedFileName = IO.Path.GetFileName(BrowsedFile)

            If missingNames.Count > 0 And (MajorRevision(objSWApp.RevisionNumber()) > 25 And browsedFileName.ToLower = "ecadopt.xml") Then
                If cwOPTDEF.clsOptions.Instance.HasWritePermissionOnDir(directoryName) Then
                    For Each member As String In missingNames
                        ' The appended elements go under a top-level clsOptions element, and each
                        ' one takes its inner XML from the admin root's child of the same name.
                        ' The file is saved after each addition.
                        Dim rootNode = browsedFileDoc.SelectSingleNode("clsOptions")
                        Dim node2 = adminfileDoc.SelectSingleNode(member)
                        Dim newElem = browsedFileDoc.CreateNode(XmlNodeType.Element, member, "")
                        Dim elem = adminfileDoc.DocumentElement(member)
                        newElem.InnerXml = elem.InnerXml
                        rootNode.AppendChild(newElem)
                        browsedFileDoc.Save(BrowsedFile)
                    Next
                    ' Reloads and recounts after merging, then pushes the merged file into the
                    ' local options and saves them. Any name that still did not make it across
                    ' keeps missingNames non-empty for the check below.
                    browsedFileDoc.Load(BrowsedFile)
                    browsedNames.Clear()
                    For Each node In browsedFileDoc.DocumentElement.SelectNodes("*")
                        browsedNames.Add(node.Name)
                    Next
                    cwOPTDEF.clsLocalOptions.Instance.CopyAdminOptionsToLocalInstanceObject(BrowsedFile)
                    cwOPTDEF.clsLocalOptions.Instance.Save()
                    missingNames = adminNames.Except(browsedNames).ToList
                Else
                    MessageBox.Show(cwLanguage.clsLanguage.langStr(2313), cwLanguage.clsLanguage.langStr(2308), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            End If
            ' When showErrorMsg is False, neither missing names nor a load or parse failure stop
            ' the method from returning True.
            If showErrorMsg Then
                If missingNames.Count <> 0 Then
                    MessageBox.Show(cwLanguage.clsLanguage.langStr(2309), cwLanguage.clsLanguage.langStr(2308), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            End If
        Catch ex As Exception
            If showErrorMsg Then
                MessageBox.Show(cwLanguage.clsLanguage.langStr(2309), cwLanguage.clsLanguage.langStr(2308), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End Try
        Return True
    End Function
    Public Sub SetRegistryKey(ByVal KeyIn As String, ByVal ValueIn As String)
        Dim rootKey As RegistryKey = Registry.CurrentUser

        Dim settingsKeyPath As String

        ' Values are stored under a fixed per-user subkey. CreateSubKey opens the key or creates
        ' it, and any failure is silently ignored.
        settingsKeyPath = "SOFTWARE\SolidWorks\SolidWorks 2022\CircuitWorks\"

        Dim settingsKey As RegistryKey

        Try
            settingsKey = rootKey.CreateSubKey(settingsKeyPath)
            settingsKey.SetValue(KeyIn, ValueIn)
        Catch
        End Try
    End Sub


    Public Function GetRegistryKey(ByVal KeyIn As String) As String
        Dim rootKey As RegistryKey = Registry.CurrentUser
        Dim settingsKeyPath As String
        Dim openedKey As RegistryKey

        settingsKeyPath = "SOFTWARE\SolidWorks\SolidWorks 2022\CircuitWorks\"

        Try
            ' Opens the key with write access. A missing key gives "", while a missing value gives
            ' Nothing, which VB string comparisons treat as "". There is no Catch, so other
            ' registry exceptions reach the caller.
            openedKey = rootKey.OpenSubKey(settingsKeyPath, True)
            If openedKey IsNot Nothing Then
                GetRegistryKey = openedKey.GetValue(KeyIn)
                openedKey.Close()
                rootKey.Close()
            Else
                GetRegistryKey = ""
            End If
        Finally
            openedKey = Nothing
            rootKey = Nothing
        End Try

    End Function

    Public Function AttachModelDocEventHandler(ByVal modDoc As SolidWorks.Interop.sldworks.ModelDoc2) As Boolean
        Try

            If modDoc Is Nothing Then
                Return False
            End If

            ' One handler is kept per open document, keyed by the document object. Init must run
            ' before AttachEventHandlers, and the pair is added to the map only after that.
            ' AssyEventHandler and PartDocEventHandler always point to the most recently created
            ' handler.
            If modDoc.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                If Not openAssyDocs.Contains(modDoc) Then
                    AssyEventHandler = New AssemblyEventHandler
                    AssyEventHandler.Init(objSWApp, Me, modDoc)
                    AssyEventHandler.AttachEventHandlers()
                    openAssyDocs.Add(modDoc, AssyEventHandler)
                End If

            Else
                If modDoc.GetType = swDocumentTypes_e.swDocPART Then
                    If Not openPartDocs.Contains(modDoc) Then
                        PartDocEventHandler = New PartEventHandler
                        PartDocEventHandler.Init(objSWApp, Me, modDoc)
                        PartDocEventHandler.AttachEventHandlers()
                        openPartDocs.Add(modDoc, PartDocEventHandler)
                    End If
                End If
            End If
            ' Document types other than assembly and part are accepted without a handler. An
            ' exception falls through to the Function's default return of False.
            Return True

        Catch ex As Exception

        End Try
    End Function

    Public Sub DetachAssyEventHandler(ByVal modDoc As SolidWorks.Interop.sldworks.ModelDoc2)
        ' Indexes the map with the document, so the document must have been attached earlier. The
        ' shared handler field is cleared afterwards, even if it pointed to a different document's
        ' handler.
        AssyEventHandler = openAssyDocs(modDoc)

        openAssyDocs.Remove(modDoc)

        modDoc = Nothing
        AssyEventHandler = Nothing


    End Sub
    Public Sub DetachPartEventHandler(ByVal modDoc As SolidWorks.Interop.sldworks.ModelDoc2)
        PartDocEventHandler = openPartDocs(modDoc)

        openPartDocs.Remove(modDoc)

        modDoc = Nothing
        PartDocEventHandler = Nothing

    End Sub
    ''' <summary>
    ''' Tracks the active document after a load and attaches a handler if it is not in its map yet.
    ''' The Function has no Return, so it reports 0 to the application.
    ''' </summary>
    Private Function objSWApp_DocumentLoadNotify2(ByVal docTitle As String, ByVal docPath As String) As Integer
        objSWModel = objSWApp.ActiveDoc
        If objSWModel IsNot Nothing Then
            If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                If Not (openAssyDocs.Contains(objSWModel)) Then
                    AttachModelDocEventHandler(objSWModel)
                End If
            Else
                If objSWModel.GetType = swDocumentTypes_e.swDocPART Then
                    If Not (openPartDocs.Contains(objSWModel)) Then
                        AttachModelDocEventHandler(objSWModel)
                    End If
                End If
            End If
        End If
    End Function

    Private Function objSWApp_FileOpenPostNotify(ByVal FileName As String) As Integer
        AttachEventsToAllDocuments()
    End Function

    ''' <summary>
    ''' Walks the application's linked list of open documents and attaches handlers to any assembly
    ''' or part not yet tracked, so documents opened together are all covered.
    ''' </summary>
    Private Sub AttachEventsToAllDocuments()
        Dim modDoc As SolidWorks.Interop.sldworks.ModelDoc2
        modDoc = objSWApp.GetFirstDocument()

        While Not modDoc Is Nothing
            If modDoc.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                If Not (openAssyDocs.Contains(modDoc)) Then
                    AttachModelDocEventHandler(modDoc)
                End If
            Else
                If modDoc.GetType = swDocumentTypes_e.swDocPART Then
                    If Not (openPartDocs.Contains(modDoc)) Then
                        AttachModelDocEventHandler(modDoc)
                    End If
                End If

            End If
            modDoc = modDoc.GetNext()
        End While


    End Sub
    ''' <summary>
    ''' Closes the properties form before switching, so it does not keep showing the previous
    ''' document. The wizard warns only while its task pane is present. A Nothing active document
    ''' leaves objSWModel unchanged.
    ''' </summary>
    Private Function objSWApp_ActiveDocChangeNotify() As Integer

        ClosePropertiesForm()

        If Not objExpWizard Is Nothing Then
            If TaskPaneAdded = True Then
                objExpWizard.ShowWarningIfInterupted()
            End If
        End If

        If Not (objSWApp.ActiveDoc Is Nothing) Then
            objSWModel = objSWApp.ActiveDoc
        End If
    End Function

    Private Function objSWApp_DestroyNotify() As Integer
        ' The hook must be uninstalled while the object still exists, before the field is cleared.
        ' The model and application references are dropped so nothing reaches the closed session.
        objHook.Uninstall()

        objSWAssy = Nothing
        objSWModel = Nothing
        objSWApp = Nothing

        objHook = Nothing

    End Function

    Private Sub objSWProperties_SelectComponent(ByVal ObjectType As String, ByVal ComponentNo As Integer, ByVal InstanceNo As Integer) Handles objSWProperties.SelectComponent
        ' The form's component and instance numbers are shifted by one for ZoomSelected, so 0 from
        ' the form becomes 1. This depends on AssyEventHandler being set.
        AssyEventHandler.ZoomSelected("CO", ComponentNo + 1, InstanceNo + 1, False)
    End Sub

    Private Sub objSWProperties_UpdatedForm(ByVal NodeIn As String, ByVal CptNoIn As Integer, ByVal InstNoIn As Integer) Handles objSWProperties.UpdatedForm
        AssyEventHandler.UpdateSWProperties(NodeIn, CptNoIn, InstNoIn, True)
    End Sub
    ''' <summary>
    ''' Does nothing without an assembly handler. When revision data is present, it uses the
    ''' overload that takes that data. Any exception is swallowed.
    ''' </summary>
    Public Sub ShowProperties()
        Try
            If AssyEventHandler IsNot Nothing Then
                If AssyEventHandler.objRevisions Is Nothing Then
                    AssyEventHandler.ShowSelItemProperties(True)
                Else
                    ShowProperties(AssyEventHandler.objRevisions, True)
                End If
            End If


        Catch ex As Exception

        End Try



    End Sub
End Class
