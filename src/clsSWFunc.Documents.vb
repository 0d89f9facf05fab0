' Wraps SolidWorks document work for the class: creating parts and assemblies from optional
' templates, opening and closing documents, adding height-based configurations with custom
' properties, building a coordinate system from a 3D sketch, and a one-time trial upload to
' 3DEXPERIENCE with cache cleanup. Most methods act on the shared objSWModel field and fill it
' from the active document when it is empty, so CreateCADPart, CreateCADAssembly and OpenCADPart
' set the document that the configuration, property and coordinate-system methods then change.
' Most methods catch exceptions and report failure as False instead of throwing. The trial upload
' uses its own objSWTestModel and the testPartTrialDone and methodAFailing flags, so it runs once
' per session state.
Imports System.IO
Imports System.Runtime.InteropServices
Imports swCADFunc.clsSWFunc
Imports System.Collections.Generic
Imports SolidWorks.Interop.swconst
Imports cwDatabase.clsDatabase
Imports cwLanguage.clsLanguage
Imports cwPlatform.clsPlatform
Imports EDMDUDT.clsUDTHelper

Partial Public Class clsSWFunc

    '====================================================
    '=== Special Functions used in interfacing files ====
    '====================================================

#Region "Private Variable Initializations"

#Region "Property Declarations"

#End Region

#End Region


    ''' <summary>
    ''' Main function which has to be called to add the Component to the CAD Library
    ''' </summary>
    Public Function AddComponentConfigurations(ByRef ComponentIn As cwUDTDEF.clsComponent) As Boolean
        ' Holds the height text of every configuration created in this call, so instances that
        ' share a height produce one configuration; matching is on the ToString text of the
        ' height.
        Dim colConfigValues As New List(Of String)
        Try
            ' Configurations are added to whatever document objSWModel holds, falling back to the
            ' active document when no model was created or opened first.
            If objSWModel Is Nothing Then
                objSWModel = objSWApp.ActiveDoc
            End If

            For i As Integer = 0 To ComponentIn.Instances.Count - 1
                ' Instances with zero height get no configuration and no property.
                If ComponentIn.Instances(i).InstanceHeight = 0.0 Then
                    Continue For
                End If

                Dim ValueExists As Boolean = False
                For j As Integer = 0 To colConfigValues.Count - 1
                    ' For heights 25, 40 and 25, the third instance finds "25" already listed and
                    ' is skipped.
                    If colConfigValues.Item(j) = ComponentIn.Instances(i).InstanceHeight.ToString() Then
                        ValueExists = True
                        Exit For
                    End If
                Next

                If ValueExists = False Then
                    ' Add the Configurations
                    Dim ConfigNames As String() = New String(1) {}
                    Dim ConfigValues As String() = New String(1) {}
                    ' The configuration is named by the height text, for example "12.5", and is
                    ' not activated, so the active configuration stays as it was; if the call
                    ' returns Nothing, SetParameters below throws and the method returns False.
                    Dim Config As SolidWorks.Interop.sldworks.Configuration = objSWModel.AddConfiguration3(ComponentIn.Instances(i).InstanceHeight.ToString(), "Height", "Comp_Height", swConfigurationOptions2_e.swConfigOption_DontActivate)
                    ' The component's name and value lists are appended before the dimension is
                    ' set, so a later failure can leave entries for a configuration whose
                    ' dimension was never changed.
                    ComponentIn.ConfigNames.Add(ComponentIn.Instances(i).InstanceHeight.ToString())
                    ComponentIn.ConfigValues.Add(ComponentIn.Instances(i).InstanceHeight.ToString())
                    colConfigValues.Add(ComponentIn.Instances(i).InstanceHeight.ToString())
                    ' Changing the parameter values to appropriate values instead of the original default values
                    ConfigNames(0) = "D1@Component_Outline"
                    ' Sets dimension D1 of Component_Outline in this configuration only, with the
                    ' unit in the text, for example 12.5 becoming "12.5 mm".
                    ConfigValues(0) = ComponentIn.Instances(i).InstanceHeight.ToString() & " mm"
                    Config.SetParameters(ConfigNames, ConfigValues)
                    ' For Network Configurations add Custom Properties
                    If cwOPTDEF.clsOptions.Instance.DisplayUnits = cwOPTDEF.clsOptions.enumDisplayUnits.enDisplayUnitsMetric Then
                        ' The numeric property goes on the configuration named by the height,
                        ' using the property name from the options.
                        AddNumericCustomProperty(ComponentIn.Instances(i).InstanceHeight.ToString(), cwOPTDEF.clsOptions.Instance.PropCompHeight, ComponentIn.Instances(i).InstanceHeight)
                    Else
                        ' Non-metric display stores inches, e.g. 50.8 becomes 2.
                        AddNumericCustomProperty(ComponentIn.Instances(i).InstanceHeight.ToString(), cwOPTDEF.clsOptions.Instance.PropCompHeight, ComponentIn.Instances(i).InstanceHeight / 25.4)
                    End If
                End If
            Next
        Catch exp As Exception
            ' Configurations and list entries added before the failure stay in place.
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Adds a text-type custom property to the given configuration and returns the API's own
    ''' success value.
    ''' </summary>
    Public Function AddCustomProperty(ByVal ConfigName As String, ByVal PropertyName As String, ByVal PropertyValue As String) As Boolean
        Try
            If objSWModel Is Nothing Then
                objSWModel = objSWApp.ActiveDoc
            End If
            Return objSWModel.AddCustomInfo3(ConfigName, PropertyName, swCustomInfoType_e.swCustomInfoText, PropertyValue)
        Catch exp As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Adds the property when it is missing and overwrites it when present, so callers need not
    ''' know whether it exists.
    ''' </summary>
    Public Function SetCustomProperty(ByVal ConfigName As String, ByVal PropertyName As String, ByVal PropertyValue As String) As Boolean
        Try
            If objSWModel Is Nothing Then
                objSWModel = objSWApp.ActiveDoc
            End If

            ' Existence is checked against the names returned for the empty configuration name,
            ' not against ConfigName.
            Dim _allProperties As String() = If(objSWModel.GetCustomInfoNames2(""), New String() {})
            Dim result As Boolean
            ' A document without custom properties gives an empty list, so the property is added.
            If _allProperties IsNot Nothing Then
                If _allProperties.Contains(PropertyName) = False Then
                    result = AddCustomProperty(ConfigName, PropertyName, PropertyValue)
                Else
                    ' Overwrites the existing value; the result is set to True without checking
                    ' the return of this call.
                    objSWModel.set_CustomInfo2(ConfigName, PropertyName, PropertyValue)
                    result = True
                End If
            End If
            ' Runs whether the property was added or overwritten.
            SetSaveFlag(objSWModel)
            Return result
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as AddCustomProperty but stores the property as a double; the value is passed as text
    ''' through CStr.
    ''' </summary>
    Public Function AddNumericCustomProperty(ByVal ConfigName As String, ByVal PropertyName As String, ByVal PropertyValue As Double) As Boolean
        Try
            If objSWModel Is Nothing Then
                objSWModel = objSWApp.ActiveDoc
            End If
            Return objSWModel.AddCustomInfo3(ConfigName, PropertyName, swCustomInfoType_e.swCustomInfoDouble, CStr(PropertyValue))
        Catch exp As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Picks the subfolder of uploadedfilePath with the newest last-write time and deletes the
    ''' files directly inside it; the folder itself and its subfolders are kept.
    ''' </summary>
    Public Sub DeleteLatestCacheDir()
        If (uploadedfilePath <> "") Then
            Dim allDirPaths As String() = Directory.GetDirectories(uploadedfilePath)
            Dim latestDirPath As String = ""
            Dim allFiles As String()
            For Each dirPath As String In allDirPaths
                ' The first folder seeds the search; on equal write times the earlier folder in
                ' the list is kept.
                If latestDirPath.Length = 0 Then latestDirPath = dirPath
                If Directory.GetLastWriteTime(dirPath) > Directory.GetLastWriteTime(latestDirPath) Then
                    latestDirPath = dirPath
                End If
            Next
            ' No subfolders means nothing to delete.
            If latestDirPath.Length = 0 Then Exit Sub
            allFiles = Directory.GetFiles(latestDirPath, "*.*")
            For i As Integer = 0 To allFiles.Count - 1
                ' Attributes are reset first so read-only files can be deleted.
                File.SetAttributes(allFiles(i), FileAttribute.Normal)
                File.Delete(allFiles(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs a hidden trial save of an empty part to 3DEXPERIENCE and records in methodAFailing
    ''' whether that path works, so other code can choose another route.
    ''' </summary>
    Public Sub UploadTestPartToPlatform()

        Dim swModelDocExt As SolidWorks.Interop.sldworks.ModelDocExtension
        Dim errFromUpload As Integer
        Dim warnFromUpload As Integer
        ' Success and failure both set testPartTrialDone, so the trial runs at most once after
        ' completing.
        If (testPartTrialDone = False) Then

            Try
                WriteLogFileData("Inside Try block of UploadTestPartToPlatform()")
                If cwOPTDEF.clsOptions.Instance.PartTemplatePath = "" Then
                    objSWTestModel = objSWApp.NewPart()
                Else
                    objSWTestModel = objSWApp.NewDocument(cwOPTDEF.clsOptions.Instance.PartTemplatePath, 0, 0, 0)
                End If
                ' Falls back to the default part when the template path fails to produce a
                ' document.
                If objSWTestModel Is Nothing Then
                    objSWTestModel = objSWApp.NewPart()
                End If
                ' Keeps the trial part out of the user's view.
                objSWTestModel.Visible = False
                swModelDocExt = objSWTestModel.Extension

                Dim saveOptions As SolidWorks.Interop.sldworks.SaveTo3DExperienceOptions = objSWApp.GetSaveTo3DExperienceOptions()
                Dim modelPath As String = objSWTestModel.GetPathName
                ' Without an extension nothing is uploaded, the part stays open and
                ' testPartTrialDone stays False, so a later call tries again.
                If swModelDocExt IsNot Nothing Then

                    saveOptions.FileName = "Test.sldprt"
                    WriteLogFileData("Calling SaveTo3DExperience() from Try block of UploadTestPartToPlatform()")
                    ' The error and warning outputs are not inspected; success is judged only by
                    ' the PLM ID read afterwards.
                    swModelDocExt.SaveTo3DExperience(saveOptions, errFromUpload, warnFromUpload)
                    WriteLogFileData("SaveTo3DExperience() call successful from Try block of UploadTestPartToPlatform()")
                    Dim strPLMID As String = swModelDocExt.GetPLMID()
                    ' The trial part is closed before the result is judged, so it does not remain
                    ' open after either outcome.
                    objSWApp.CloseDoc(objSWTestModel.GetTitle)
                    testPartTrialDone = True
                    ' An empty PLM ID counts as failure; the throw sends control to the Catch
                    ' block, which sets the flags again, clears the newest cache folder and logs
                    ' the failure.
                    If (strPLMID = "") Then
                        methodAFailing = True
                        Throw New Exception
                    Else
                        ' On success the cache files left by the trial save are removed.
                        DeleteLatestCacheDir()
                        WriteLogFileData("Successfully got plm ID from Try block of UploadTestPartToPlatform()")
                    End If
                End If

            Catch exp As Exception
                methodAFailing = True
                testPartTrialDone = True
                DeleteLatestCacheDir()
                WriteLogFileData("Inside Catch block of UploadTestPartToPlatform(), this function failed.")
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Create a CAD model according to the options
    ''' </summary>
    Public Function CreateCADPart() As Boolean

        ' Creates a new part in objSWModel from the part template when one is configured,
        ' otherwise from the default part.
        Try
            If cwOPTDEF.clsOptions.Instance.PartTemplatePath = "" Then
                objSWModel = objSWApp.NewPart()
            Else
                objSWModel = objSWApp.NewDocument(cwOPTDEF.clsOptions.Instance.PartTemplatePath, 0, 0, 0)
            End If

            ' A template that fails to load falls back to the default part instead of failing.
            If objSWModel Is Nothing Then
                objSWModel = objSWApp.NewPart()
            End If
            ' Sketch entities are then added directly to the database, bypassing snapping and
            ' inferencing during automated sketching.
            objSWModel.SetAddToDB(True)
            objSWModel.Visible = cwOPTDEF.clsOptions.Instance.ShowCreation

            objSWModel.SetUserPreferenceToggle(5, False)
            ' The sketch plane name is derived from the Orientation option only the first time; an
            ' already set name is kept.
            If SketchPlaneName = "" Then
                SetSketchPlaneName(cwOPTDEF.clsOptions.Instance.Orientation)
            End If
            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves only the active document, then closes all open documents and returns the saved path
    ''' through name so the caller can reopen it with OpenAssemblyDocument.
    ''' </summary>
    Public Function CloseAllDocuments(ByRef name As String) As Boolean
        Dim swModel As SolidWorks.Interop.sldworks.ModelDoc2
        swModel = objSWApp.ActiveDoc
        ' With no active document nothing is saved or closed and name is left unchanged.
        If IsNothing(swModel) Then
            Return False
        End If
        name = swModel.GetPathName
        swModel.Save2(True)
        objSWApp.CloseAllDocuments(True)
        Return True
    End Function

    Public Function OpenAssemblyDocument(ByRef name As String) As Boolean

        ' An empty path, as from a document that was never saved, is rejected before any open
        ' attempt.
        If name.Length = 0 Then
            Return False
        End If
        ' False when the assembly cannot be opened.
        Return objSWApp.OpenDoc(name, swDocumentTypes_e.swDocASSEMBLY) IsNot Nothing
    End Function

    ''' <summary>
    ''' Opens a part or assembly silently in the given configuration and makes it the current
    ''' objSWModel.
    ''' </summary>
    Public Function OpenCADPart(ByVal FullPathIn As String, ByVal ConfigIn As String) As Boolean
        Dim nErr As Long
        Dim nWarn As Long
        Const AssyDocType As Integer = swDocumentTypes_e.swDocASSEMBLY
        Const PartDocType As Integer = swDocumentTypes_e.swDocPART
        Const DocOpenOptions As SolidWorks.Interop.swconst.swOpenDocOptions_e = SolidWorks.Interop.swconst.swOpenDocOptions_e.swOpenDocOptions_Silent

        Try
            Dim lResult As Boolean = True
            If (lResult) Then
                ' The type is chosen by extension, case-insensitively: "Frame.SldAsm" opens as an
                ' assembly, any other path, including drawings, is opened as a part.
                If (FullPathIn.ToUpper().EndsWith(".SLDASM")) Then
                    objSWModel = objSWApp.OpenDoc6(FullPathIn, AssyDocType, DocOpenOptions, ConfigIn, nErr, nWarn)
                Else
                    objSWModel = objSWApp.OpenDoc6(FullPathIn, PartDocType, DocOpenOptions, ConfigIn, nErr, nWarn)
                End If
                ' Success is judged by the error code alone; on failure objSWModel may be Nothing,
                ' and the other methods then fall back to the active document.
                If (nErr = 0) Then
                    objSWApp.ActivateDoc(FullPathIn)
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates a new assembly in objSWModel from the assembly template when one is configured,
    ''' otherwise from the default, and titles it with AssyNameIn.
    ''' </summary>
    Public Function CreateCADAssembly(ByVal AssyNameIn As String) As Boolean

        Try
            Dim lResult As Boolean = True
            If lResult Then
                If cwOPTDEF.clsOptions.Instance.AssemblyTemplatePath = "" Then
                    objSWModel = objSWApp.NewAssembly()
                Else
                    objSWModel = objSWApp.NewDocument(cwOPTDEF.clsOptions.Instance.AssemblyTemplatePath, 0, 0, 0)
                End If

                ' A template that fails to load falls back to the default assembly.
                If objSWModel Is Nothing Then
                    objSWModel = objSWApp.NewAssembly()
                End If
                objSWModel.SetAddToDB(True)
                objSWModel.SetUserPreferenceToggle(5, False)
                ' Sets the title of the new, still unsaved document.
                objSWModel.SetTitle2(AssyNameIn)

                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a 3D sketch holding an origin point and three 1 mm lines, then turns them into a
    ''' coordinate system feature named Name; Orientation 1 to 6 selects which model directions the
    ''' axes follow.
    ''' </summary>
    Public Function CreateCoOrdinateSystem(ByVal Orientation As Byte, ByVal Name As String) As Boolean
        Try
            Dim xAxis() As DispatchWrapper = New DispatchWrapper(0) {}
            Dim sMgr As SolidWorks.Interop.sldworks.SketchManager
            Dim FeatMgr As SolidWorks.Interop.sldworks.FeatureManager
            Dim originTypeArray() As DispatchWrapper = New DispatchWrapper(0) {}
            Dim xDir As Double()
            Dim yDir As Double()
            Dim zDir As Double()
            Dim xLine As SolidWorks.Interop.sldworks.SketchSegment
            Dim yLine As SolidWorks.Interop.sldworks.SketchSegment
            Dim zLine As SolidWorks.Interop.sldworks.SketchSegment
            Dim origin As SolidWorks.Interop.sldworks.SketchPoint

            If objSWModel Is Nothing Then
                objSWModel = objSWApp.ActiveDoc
            End If

            If objSWModel Is Nothing Then
                Return False
            End If
            Dim swModelDocExt As SolidWorks.Interop.sldworks.ModelDocExtension
            swModelDocExt = objSWModel.Extension
            Dim swSelMgr As SolidWorks.Interop.sldworks.SelectionMgr

            swSelMgr = objSWModel.SelectionManager

            FeatMgr = objSWModel.FeatureManager
            sMgr = objSWModel.SketchManager

            Dim valOrigin As Object() = New Object(0) {}
            Dim origins As Object() = New Object(0) {}
            Dim yAxis() As DispatchWrapper = New DispatchWrapper(0) {}
            Dim zAxis() As DispatchWrapper = New DispatchWrapper(0) {}
            xDir = New Double(2) {}
            yDir = New Double(2) {}
            zDir = New Double(2) {}
            ' Lengths are in metres, so 0.001 is 1 mm; for case 2 the X axis runs along +X, Y
            ' along -Z and Z along +Y, and any other value leaves all three direction arrays at
            ' zero.
            Select Case Orientation
                Case 1
                    xDir(0) = 0.001
                    xDir(1) = 0         'y
                    xDir(2) = 0         'z

                    yDir(0) = 0         'x
                    yDir(1) = 0.001
                    yDir(2) = 0         'z

                    zDir(0) = 0         'x
                    zDir(1) = 0         'y
                    zDir(2) = 0.001

                Case 2
                    xDir(0) = 0.001
                    xDir(1) = 0         'y
                    xDir(2) = 0         'z

                    yDir(0) = 0         'x
                    yDir(1) = 0         'y
                    yDir(2) = -0.001

                    zDir(0) = 0         'x
                    zDir(1) = 0.001
                    zDir(2) = 0         'z

                Case 3
                    xDir(0) = 0         'x
                    xDir(1) = 0         'y
                    xDir(2) = -0.001

                    yDir(0) = 0         'x
                    yDir(1) = 0.001
                    yDir(2) = 0         'z

                    zDir(0) = 0.001
                    zDir(1) = 0         'y
                    zDir(2) = 0         'z

                Case 4
                    xDir(0) = -0.001
                    xDir(1) = 0         'y
                    xDir(2) = 0         'z

                    yDir(0) = 0         'x
                    yDir(1) = -0.001
                    yDir(2) = 0         'z

                    zDir(0) = 0         'x
                    zDir(1) = 0         'y
                    zDir(2) = -0.001
                Case 5
                    xDir(0) = -0.001
                    xDir(1) = 0         'y
                    xDir(2) = 0         'z

                    yDir(0) = 0        'x
                    yDir(1) = 0        'y
                    yDir(2) = 0.001

                    zDir(0) = 0         'x
                    zDir(1) = -0.001
                    zDir(2) = 0         'z

                Case 6
                    xDir(0) = 0         'x
                    xDir(1) = 0         'y
                    xDir(2) = 0.001

                    yDir(0) = 0         'x
                    yDir(1) = -0.001
                    yDir(2) = 0         'z

                    zDir(0) = -0.001
                    zDir(1) = 0         'y
                    zDir(2) = 0         'z
            End Select
            ' The first call opens a 3D sketch and the second call below closes it, since
            ' Insert3DSketch toggles sketch mode.
            objSWModel.SketchManager.Insert3DSketch(True)
            origin = sMgr.CreatePoint(0, 0, 0)
            xLine = sMgr.CreateLine(0, 0, 0, xDir(0), xDir(1), xDir(2))
            yLine = sMgr.CreateLine(0, 0, 0, yDir(0), yDir(1), yDir(2))
            zLine = sMgr.CreateLine(0, 0, 0, zDir(0), zDir(1), zDir(2))
            sMgr.Insert3DSketch(True)
            'Select the entire 3Dsketch by selecting it. This needs to be done for creating datum
            swModelDocExt.SelectByID2("3DSketch1", "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
            ' Hides the selected sketch so the helper lines are not shown in the model.
            objSWModel.BlankSketch()
            origins(0) = origin
            ' The segments are wrapped in DispatchWrapper so COM receives them as dispatch objects
            ' inside the arrays.
            xAxis(0) = New DispatchWrapper(xLine)
            yAxis(0) = New DispatchWrapper(yLine)
            zAxis(0) = New DispatchWrapper(zLine)
            ' A failure to create or rename the coordinate system is swallowed here, so the method
            ' still returns True.
            Try
                Dim coord As SolidWorks.Interop.sldworks.Feature
                coord = FeatMgr.CreateCoordinateSystem(origins(0), xAxis, yAxis, zAxis)
                coord.Name = Name
            Catch exp As Exception

            End Try
            ' Leaves no selection behind for the next operation.
            objSWModel.ClearSelection2(True)
            Return True
        Catch exp As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Stores the bitmap paths for the top and bottom decals and clears the cached face objects and
    ''' names, so no faces found for earlier images carry over.
    ''' </summary>
    Public Sub SetDecalImages(ByVal topBMP As String, ByVal bottomBMP As String)
        topTracesBMP = topBMP
        bottomTracesBMP = bottomBMP
        objTopFace = Nothing
        objBottomFace = Nothing
        strTopFaceName = ""
        strBottomFaceName = ""

    End Sub

End Class
