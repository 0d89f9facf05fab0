' Wraps SolidWorks API calls for the add-in: reading the active document, showing messages through
' SolidWorks, and reading and writing custom properties and configurations of part files.
' CurrentlyOpenDocument, CurrentlyOpenDocument2, IsAssemblyViewOnly and GetCurrentDocName refresh
' the shared field objSWModel from the active document, and GetCustomProperty then reads that
' field, so one of them must run first. The configuration and user-property methods open a part
' that is not already open silently with part windows hidden, then close it and reset part
' visibility when done or on error. CheckAndAddComponentConfigurations finds instance heights with
' no matching configuration and adds them. It then passes the same open part to
' AddUserDefinedCustomPropertiesToComponents before saving. Heights are compared in millimetres
' after converting from the part's linear units.
Imports Microsoft.VisualBasic.Logging
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.CompilerServices
Imports swCADFunc.clsSharedFunc
Imports cwOPTDEF
Imports cwUDTDEF


Partial Public Class clsSWFunc

    ''' <summary>
    ''' Turns a body into a feature of a part, renames it, selects it by that name and applies
    ''' colour, the matProps entries at indexes 3 to 6 and 8, and dtVal to it. Returns True only if
    ''' the feature was created. model must be a part document, because the cast to IPartDoc fails
    ''' otherwise.
    ''' </summary>
    Private Function CreateFeatureFromBody(ByVal model As ModelDoc2, ByVal body As Body2, ByVal featureName As String, ByVal matProps As Object, ByVal featureColour As Long, ByVal dtVal As Double, ByVal asSurface As Boolean) As Boolean
        Dim feat As Feature
        Dim featType As String
        ' The selection type must match the kind of feature created, or SelectByID2 finds nothing
        ' and the properties call has no selection to act on.
        If asSurface Then featType = "REFSURFACE" Else featType = "BODYFEATURE"

        If model Is Nothing Or body Is Nothing Then
            Return False
        End If

        feat = CType(model, IPartDoc).CreateFeatureFromBody3(body, asSurface, swCreateFeatureBodyOpts_e.swCreateFeatureBodySimplify)
        If Not feat Is Nothing Then
            ' The feature is renamed before selecting because the selection below looks it up by
            ' this name.
            feat.Name = featureName
            model.Extension.SelectByID2(feat.Name, featType, 0, 0, 0, False, 0, Nothing, 0)
            model.SelectedFeatureProperties(featureColour, matProps(3), matProps(4), matProps(5), matProps(6), dtVal, matProps(8), False, False, featureName)
            ' Clears the selection so later selection-based calls do not act on this feature.
            model.ClearSelection2(True)
        End If
        Return Not feat Is Nothing
    End Function

    ''' <summary>
    ''' Refreshes objSWModel from the active document. Returns False when nothing is open or the
    ''' call throws. Later calls such as GetCustomProperty rely on the field set here.
    ''' </summary>
    Public Function CurrentlyOpenDocument() As Boolean
        Try
            objSWModel = objSWApp.ActiveDoc
            If objSWModel Is Nothing Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False

        End Try
    End Function


    ''' <summary>
    ''' Like CurrentlyOpenDocument, but returns the document type from GetType, or 0 when no
    ''' document is active or the call fails.
    ''' </summary>
    Public Function CurrentlyOpenDocument2() As Byte
        Try
            objSWModel = objSWApp.ActiveDoc
            If objSWModel Is Nothing Then
                Return 0
            Else
                Return objSWModel.GetType()
            End If
        Catch ex As Exception
            Return 0

        End Try
    End Function


    ''' <summary>
    ''' True only when the active document is an assembly that was opened view-only. A part, a
    ''' drawing, no document or any exception gives False.
    ''' </summary>
    Public Function IsAssemblyViewOnly() As Boolean
        Try
            Dim isViewOnly As Boolean
            isViewOnly = False
            objSWModel = objSWApp.ActiveDoc
            If Not objSWModel Is Nothing Then
                Select Case True
                    Case objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY
                        If objSWModel.IsOpenedViewOnly Then
                            isViewOnly = True
                        End If
                End Select
            End If
            Return isViewOnly
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Shows a message through SolidWorks rather than a Windows Forms box, translating the WinForms
    ''' icon and button enums in and the SolidWorks result back out.
    ''' </summary>
    Public Function ShowMessage(ByVal msg As String, ByVal icon As System.Windows.Forms.MessageBoxIcon, ByVal btns As System.Windows.Forms.MessageBoxButtons) As System.Windows.Forms.DialogResult
        Dim swMsgBoxIcon As swMessageBoxIcon_e
        Select Case icon
            Case System.Windows.Forms.MessageBoxIcon.Hand
                swMsgBoxIcon = swMessageBoxIcon_e.swMbStop
            Case System.Windows.Forms.MessageBoxIcon.Question
                swMsgBoxIcon = swMessageBoxIcon_e.swMbQuestion
            Case System.Windows.Forms.MessageBoxIcon.Exclamation
                swMsgBoxIcon = swMessageBoxIcon_e.swMbWarning
            ' Any icon not listed, such as Asterisk or None, is shown as information.
            Case Else
                swMsgBoxIcon = swMessageBoxIcon_e.swMbInformation
        End Select
        Dim swMsgBoxButtons As swMessageBoxBtn_e
        ' Button sets not listed here leave swMsgBoxButtons at the enum's default value.
        Select Case btns
            Case System.Windows.Forms.MessageBoxButtons.YesNo : swMsgBoxButtons = swMessageBoxBtn_e.swMbYesNo
            Case System.Windows.Forms.MessageBoxButtons.YesNoCancel : swMsgBoxButtons = swMessageBoxBtn_e.swMbYesNoCancel
            Case System.Windows.Forms.MessageBoxButtons.OK : swMsgBoxButtons = swMessageBoxBtn_e.swMbOk
            Case System.Windows.Forms.MessageBoxButtons.OKCancel : swMsgBoxButtons = swMessageBoxBtn_e.swMbOkCancel
            Case System.Windows.Forms.MessageBoxButtons.RetryCancel : swMsgBoxButtons = swMessageBoxBtn_e.swMbRetryCancel
            Case System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore : swMsgBoxButtons = swMessageBoxBtn_e.swMbAbortRetryIgnore
        End Select
        Dim swMBRslt As swMessageBoxResult_e
        Dim dlgResult As System.Windows.Forms.DialogResult
        swMBRslt = objSWApp.SendMsgToUser2(msg, swMsgBoxIcon, swMsgBoxButtons)
        ' A result not matched below leaves dlgResult at its default, DialogResult.None.
        Select Case swMBRslt
            Case swMessageBoxResult_e.swMbHitOk : dlgResult = System.Windows.Forms.DialogResult.OK
            Case swMessageBoxResult_e.swMbHitAbort : dlgResult = System.Windows.Forms.DialogResult.Abort
            Case swMessageBoxResult_e.swMbHitCancel : dlgResult = System.Windows.Forms.DialogResult.Cancel
            Case swMessageBoxResult_e.swMbHitIgnore : dlgResult = System.Windows.Forms.DialogResult.Ignore
            Case swMessageBoxResult_e.swMbHitNo : dlgResult = System.Windows.Forms.DialogResult.No
            Case swMessageBoxResult_e.swMbHitRetry : dlgResult = System.Windows.Forms.DialogResult.Retry
            Case swMessageBoxResult_e.swMbHitYes : dlgResult = System.Windows.Forms.DialogResult.Yes
        End Select
        Return dlgResult
    End Function


    ''' <summary>
    ''' Returns the active document's title passed through StripSuffix with "." and "", or an empty
    ''' string when no document is active or the call fails. It also updates objSWModel.
    ''' </summary>
    Public Function GetCurrentDocName() As String
        ' This read is outside the Try, so an exception from ActiveDoc itself reaches the caller.
        objSWModel = objSWApp.ActiveDoc
        Try
            If objSWModel Is Nothing Then
                Return ""
            Else
                Return StripSuffix(objSWModel.GetTitle, ".", "")
            End If
        Catch
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Reads a custom property of the document held in objSWModel, so a method that sets that field
    ''' must run first. Success is False only when the call throws, for example when objSWModel is
    ''' Nothing. A property that is merely absent still reports True with whatever value the API
    ''' returns.
    ''' </summary>
    Public Function GetCustomProperty(ByVal ConfigName As String, ByVal PropertyName As String, ByRef Success As Boolean) As String
        Try
            Dim Result As String
            Result = objSWModel.GetCustomInfoValue(ConfigName, PropertyName)
            Success = True
            Return Result
        Catch ex As Exception
            Success = False
            Return ""
        End Try
    End Function


    'API based on sample code from:
    'SolidWorks 2013 API Help File Examples / Macros VBA\General methods\Documents.swp
    Private Function GetOpenDocByFilename(ByVal fileName As String) As ModelDoc2
        ' Walks every open document and returns the first one whose full path matches fileName,
        ' ignoring case. Returns Nothing when none match or the application object is missing.
        ' Documents with an empty path, such as ones never saved, never match.
        Dim swDoc As ModelDoc2
        Dim swDocs As SolidWorks.Interop.sldworks.EnumDocuments2
        Dim namePathDoc As String
        Dim errors As Integer = 0

        swDoc = Nothing
        namePathDoc = ""

        If objSWApp Is Nothing = False Then
            swDocs = objSWApp.EnumDocuments2

            If swDocs Is Nothing = False Then
                ' Reset puts the enumerator at the start, so each call scans from the first
                ' document.
                swDocs.Reset()
                swDocs.Next(1, swDoc, errors)
                Do While Not swDoc Is Nothing
                    namePathDoc = swDoc.GetPathName()
                    If namePathDoc <> "" Then
                        If namePathDoc.ToUpper() = fileName.ToUpper() Then
                            Return swDoc
                        End If
                    End If
                    swDocs.Next(1, swDoc, errors)
                Loop
            End If
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Case-insensitive membership test. An empty search string, a Nothing array and empty entries
    ''' never match. For example, "Mass" matches "MASS".
    ''' </summary>
    Private Function ExistsInStringArray(ByVal sArray As String(), ByVal sToCheck As String) As Boolean
        If sToCheck = "" Then Return False
        If sArray Is Nothing = False Then
            For Each s As String In sArray
                If Not s = "" Then
                    If s.ToUpper = sToCheck.ToUpper Then Return True
                End If
            Next
        End If
        Return False

    End Function

    ''' <summary>
    ''' Writes name/value pairs as custom properties of the configuration cfgName in a document that
    ''' must already be open, found by its full path. Existing names are overwritten and new ones
    ''' are added as text. Returns the number of names processed, 0 if the file is not open, or -1
    ''' if a save was requested on a read-only document.
    ''' </summary>
    Public Function SetCustomPropertiesOfComponent(ByVal fileName As String, ByVal cfgName As String, ByVal propertyNames As String(), ByVal propertyValues As String(), ByVal saveFile As Boolean) As Integer

        Dim swModel As ModelDoc2 = GetOpenDocByFilename(fileName)
        Dim propValue As String
        Dim iPropCounter As Integer = 0
        Dim intResult As Integer = 0
        If Not swModel Is Nothing Then
            For Each propName As String In propertyNames
                ' propertyValues is read by the same index as propertyNames, so it must be at
                ' least as long. An empty name still advances the counter and is included in the
                ' result: three names with one empty gives 3.
                propValue = propertyValues(iPropCounter)
                If Not propName = "" Then
                    ' The current name list is re-read for each property, so a name added earlier
                    ' in this loop is updated rather than added again.
                    If ExistsInStringArray(swModel.GetCustomInfoNames2(cfgName), propName) Then
                        swModel.set_CustomInfo2(cfgName, propName, propValue)
                    Else
                        swModel.AddCustomInfo3(cfgName, propName, swCustomInfoType_e.swCustomInfoText, propValue)
                    End If
                End If
                iPropCounter += 1
            Next
            intResult = iPropCounter

            If saveFile Then
                ' Save2(True) saves without prompting. A read-only file is not saved, and the
                ' result becomes -1 even though the properties were changed in memory.
                If Not swModel.IsOpenedReadOnly Then swModel.Save2(True) Else intResult = -1
            End If
        End If
        Return intResult

    End Function


    ''' <summary>
    ''' Makes sure the component's part has a configuration for every distinct nonzero instance
    ''' height, adding any that are missing. It then writes the user-defined custom properties and
    ''' saves the part. A Buildstatus of 1 skips the height check but still writes the properties.
    ''' Returns False on any exception.
    ''' </summary>
    Public Function CheckAndAddComponentConfigurations(ByRef ComponentIn As cwUDTDEF.clsComponent) As Boolean
        'This function will check the component model in CAD to make sure there are valid configurations for the different instances
        'of it on the machine.
        Dim swPartModel As ModelDoc2
        Dim nErrors, nWarnings As Long
        'Need to check document is not visible first
        objSWApp.GetDocumentVisible(swDocumentTypes_e.swDocPART)
        Dim IsOpen As Boolean = False
        Dim ConfigNames As String()
        Dim swDocOpened As ModelDoc2 = Nothing


        Dim HeightList As New List(Of Double)
        Try


            If ComponentIn.Buildstatus = 1 Then
                'Do nothing
            Else

                For x As Integer = 0 To ComponentIn.nInstances - 1
                    Dim foundConfiguration As Boolean = False
                    ' Zero heights are skipped. A height counts as covered when it is within 0.01
                    ' of a stored value: with 12.5 stored, 12.505 matches and 12.52 does not.
                    If Not ComponentIn.Instances(x).InstanceHeight = 0 Then
                        'Next cycle through the previously collected valid mechanical modules (as floats) and see
                        'if they exist in the tdplate
                        For i As Integer = 0 To ComponentIn.ConfigValues.Count - 1
                            If Math.Abs(ComponentIn.ConfigValues(i) - ComponentIn.Instances(x).InstanceHeight) < 0.01 Then
                                foundConfiguration = True
                                Exit For
                            End If
                        Next
                        ' HeightList is not checked for repeats, so two instances sharing a
                        ' missing height add it twice. The configuration scan below handles the
                        ' second copy.
                        If foundConfiguration = False Then
                            HeightList.Add(ComponentIn.Instances(x).InstanceHeight)
                        End If
                    End If
                Next
                'Check the document is open. If it is, then keep it open.
                swDocOpened = objSWApp.GetOpenDocumentByName(ComponentIn.CADPath)

                ' Add new configuration to component.
                For y As Integer = 0 To HeightList.Count - 1

                    ' The part is opened only when there is at least one height to add. It is
                    ' opened hidden, and IsOpen records that this method owns it and must close
                    ' it.
                    If IsNothing(swDocOpened) Then
                        objSWApp.DocumentVisible(False, swDocumentTypes_e.swDocPART)
                        swDocOpened = objSWApp.OpenDoc6(ComponentIn.CADPath, Type:=swDocumentTypes_e.swDocPART, Options:=swOpenDocOptions_e.swOpenDocOptions_Silent, Configuration:="", Errors:=nErrors, Warnings:=nWarnings)
                        IsOpen = True
                    End If
                    ' Names are re-read on each pass, so a configuration added for an earlier
                    ' height can match a repeat of that height.
                    ConfigNames = swDocOpened.GetConfigurationNames
                    Dim boolFoundConfig As Boolean = False

                    For i As Integer = 0 To ConfigNames.Count - 1
                        If boolFoundConfig Then Exit For
                        Dim swConfig As Configuration = swDocOpened.GetConfigurationByName(ConfigNames(i))

                        ' Each configuration is shown before its parameters are read, so the
                        ' values reflect that configuration.
                        swDocOpened.ShowConfiguration(swConfig.Name)
                        Dim unitsIn As Short() = swDocOpened.GetUnits
                        Dim paramNames(1) As String

                        Dim paramValues(1) As String
                        swConfig.GetParameters(paramNames, paramValues)

                        Dim covParameter As String = "D1@Component_Outline"
                        covParameter = covParameter.ToLower
                        Dim covValue As Double = 0

                        ' Takes the first parameter that is D1@Component_Outline or whose name
                        ' contains height or thickness, compared in lower case. Configurations
                        ' with none keep covValue at 0 and are ignored.
                        For m As Integer = 0 To paramNames.Count - 1
                            paramNames(m) = paramNames(m).ToLower
                            If paramNames(m) = covParameter Then
                                covValue = Convert.ToDouble(paramValues(m))
                                Exit For
                            ElseIf paramNames(m).Contains("height") Or paramNames(m).Contains("thickness") Then
                                covValue = Convert.ToDouble(paramValues(m))
                                Exit For
                            End If
                        Next

                        'Find out if the config has the correct value
                        If Not covValue = 0 Then
                            ' Converts from the part's linear unit to millimetres: 1.25 cm gives
                            ' 12.5, 0.0125 m gives 12.5, 0.5 in gives 12.7. Other units are used
                            ' unconverted.
                            If unitsIn(0) = swUnitsLinear_e.swMM Then
                                covValue = covValue
                            ElseIf unitsIn(0) = swUnitsLinear_e.swCM Then
                                covValue = covValue / 0.1    'cm to mm
                            ElseIf unitsIn(0) = swUnitsLinear_e.swMETER Then
                                covValue = covValue / 0.001  'meters to mm
                            ElseIf unitsIn(0) = swUnitsLinear_e.swINCH Then
                                covValue = covValue * 25.4    'in to mm
                            End If

                            If Math.Abs(covValue - HeightList(y)) < 0.01 Then

                                boolFoundConfig = True
                            End If
                        End If

                    Next
                    ' No configuration matched, so a new one is added, named after the height
                    ' text, for example "12.5", without activating it. Its outline dimension is
                    ' set to, for example, "12.5 mm".
                    If Not boolFoundConfig Then
                        Dim paramNames = New String(1) {}
                        Dim paramValues = New String(1) {}
                        Dim cfg As Configuration = swDocOpened.AddConfiguration3(HeightList(y).ToString, "Height", "Comp_Height", swConfigurationOptions2_e.swConfigOption_DontActivate)
                        paramNames(0) = "D1@Component_Outline"
                        paramValues(0) = HeightList(y).ToString & " mm"
                        cfg.SetParameters(paramNames, paramValues)
                        'Check and add custom property
                        If clsOptions.Instance.DisplayUnits = clsOptions.enumDisplayUnits.enDisplayUnitsMetric Then
                            swDocOpened.AddCustomInfo3(HeightList(y).ToString, clsOptions.Instance.PropCompHeight, swCustomInfoType_e.swCustomInfoDouble, HeightList(y))
                        Else
                            ' When DisplayUnits is not 0, the height is stored in inches. For
                            ' example, 25.4 gives 1.
                            swDocOpened.AddCustomInfo3(HeightList(y).ToString, clsOptions.Instance.PropCompHeight, swCustomInfoType_e.swCustomInfoDouble, HeightList(y) / 25.4)
                        End If
                        ' Need to add new value to collection
                        ComponentIn.ConfigNames.Add(HeightList(y).ToString)
                        ComponentIn.ConfigValues.Add(HeightList(y).ToString)
                        ConfigNames = swDocOpened.GetConfigurationNames
                    End If

                Next
            End If
            ' Passing the already open part lets the property method write to it without
            ' reopening. Calling it before Save2 puts those properties into the same save. When no
            ' part was opened, Nothing makes the callee open the file itself.
            If Not IsNothing(swDocOpened) Then
                AddUserDefinedCustomPropertiesToComponents(ComponentIn.ID, swDocOpened, ComponentIn.CADPath)
                swDocOpened.Save2(True)
                ' Only a part this method opened is closed. A part the user already had open stays
                ' open but is still saved.
                If IsOpen Then
                    objSWApp.CloseDoc(ComponentIn.CADPath)
                    objSWApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)
                End If
            Else
                AddUserDefinedCustomPropertiesToComponents(ComponentIn.ID, Nothing, ComponentIn.CADPath)
            End If

        Catch ex As Exception
            ' A part opened hidden here is closed again, and the visibility set back.
            If IsOpen Then
                objSWApp.CloseDoc(ComponentIn.CADPath)
                objSWApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)
            End If
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Appends every configuration name of the part to objComponent.ConfigNames, and appends one
    ''' matching height in millimetres to ConfigValues, or "0" when none is found. CADPath is used,
    ''' falling back to FilePath when it is blank. Returns False when both are blank, the part
    ''' cannot be opened, or any step throws.
    ''' </summary>
    Public Function GetConfigurationNamesAndValues(ByRef objComponent As cwUDTDEF.clsComponent, Optional FilePath As String = "") As Boolean
        Dim swPartModel As ModelDoc2
        Dim docPath As String

        docPath = objComponent.CADPath
        If docPath.Trim.Length = 0 Then
            'Nothing in CAD path so check if filepath has been sent for a module
            If FilePath.Trim.Length = 0 Then
                Return False
            Else
                docPath = FilePath
            End If

        End If

        Dim nErrors, nWarnings As Long
        Dim IsOpen As Boolean
        'Need to check document is not visible first
        Dim visibleResult As Boolean = objSWApp.GetDocumentVisible(swDocumentTypes_e.swDocPART)


        Dim swDocOpened As ModelDoc2 = Nothing
        Dim boolNoParameter As Boolean = False
        Dim nParamCount As Integer = 0
        Dim boolHasParameters As Boolean = False

        Try

            'Check the document is open. If it is, then keep it open.
            swDocOpened = objSWApp.GetOpenDocumentByName(docPath)

            If IsNothing(swDocOpened) Then
                objSWApp.DocumentVisible(False, swDocumentTypes_e.swDocPART)
                swDocOpened = objSWApp.OpenDoc6(docPath, Type:=swDocumentTypes_e.swDocPART, Options:=swOpenDocOptions_e.swOpenDocOptions_Silent, Configuration:="", Errors:=nErrors, Warnings:=nWarnings)
                ' A failed open restores visibility before returning, since nothing was opened to
                ' close.
                If IsNothing(swDocOpened) Then
                    objSWApp.DocumentVisible(visibleResult, swDocumentTypes_e.swDocPART)
                    Return False
                End If
                IsOpen = True
            End If


            Dim ConfigNames As String() = swDocOpened.GetConfigurationNames

            For i As Integer = 0 To ConfigNames.Count - 1
                objComponent.ConfigNames.Add(ConfigNames(i))
            Next
            ' Loops over the whole ConfigNames list, including entries already there before this
            ' call, so ConfigValues receives one value per entry.
            For i As Integer = 0 To objComponent.ConfigNames.Count - 1
                Dim foundParameter As Boolean = False
                Dim swConfig As Configuration = swDocOpened.GetConfigurationByName(objComponent.ConfigNames(i))

                ' Once the shortcut below is set, remaining configurations get "0" without being
                ' shown or read.
                If boolNoParameter Then
                    objComponent.ConfigValues.Add("0")
                Else
                    swDocOpened.ShowConfiguration(swConfig.Name)
                    ' The shortcut turns on only when the first five configurations (indexes 0 to
                    ' 4) all lacked a height parameter and the loop reaches index 5. That sixth
                    ' configuration is still read, and later ones are not.
                    If nParamCount = 5 And i = nParamCount Then
                        boolNoParameter = True

                    End If

                    Dim unitsIn As Short() = swDocOpened.GetUnits
                    Dim paramNames(1) As String

                    Dim paramValues(1) As String
                    swConfig.GetParameters(paramNames, paramValues)

                    Dim covParameter As String = "D1@Component_Outline"
                    covParameter = covParameter.ToLower
                    Dim covValue As Double = 0

                    For m As Integer = 0 To paramNames.Count - 1
                        paramNames(m) = paramNames(m).ToLower
                        If paramNames(m) = covParameter Then
                            covValue = Convert.ToDouble(paramValues(m))
                            foundParameter = True
                            Exit For
                        ElseIf paramNames(m).Contains("height") Or paramNames(m).Contains("thickness") Then
                            covValue = Convert.ToDouble(paramValues(m))
                            foundParameter = True
                            Exit For
                        End If
                    Next

                    'Find out if the config has the correct value
                    If foundParameter Then
                        If unitsIn(0) = swUnitsLinear_e.swMM Then
                            covValue = covValue
                        ElseIf unitsIn(0) = swUnitsLinear_e.swCM Then
                            covValue = covValue / 0.1    'cm to mm
                        ElseIf unitsIn(0) = swUnitsLinear_e.swMETER Then
                            covValue = covValue / 0.001  'meters to mm
                        ElseIf unitsIn(0) = swUnitsLinear_e.swINCH Then
                            covValue = covValue * 25.4    'in to mm
                        End If
                        ' Rounded to two decimals after conversion: 0.0123456 m gives 12.3456 mm,
                        ' stored as 12.35.
                        covValue = Math.Round(covValue, 2)
                        objComponent.ConfigValues.Add(covValue.ToString)
                    Else

                        ' Counts configurations without a height parameter, which feeds the
                        ' shortcut above.
                        nParamCount += 1
                        objComponent.ConfigValues.Add("0")
                    End If
                End If
            Next


            If IsOpen Then
                objSWApp.CloseDoc(docPath)
                objSWApp.DocumentVisible(visibleResult, swDocumentTypes_e.swDocPART)
            End If

        Catch ex As Exception
            ' A part opened hidden here is closed again, and the visibility recorded before is
            ' restored.
            If IsOpen Then
                objSWApp.CloseDoc(docPath)
                objSWApp.DocumentVisible(visibleResult, swDocumentTypes_e.swDocPART)
            End If
            Return False
        End Try
        Return True

    End Function


    ''' <summary>
    ''' Copies every user-defined property from the database into the part, using the value stored
    ''' for compId. Existing names are updated and missing ones are added as text. If objSWPartModel
    ''' is Nothing, the part at PathIn is opened hidden, saved and closed here. Because the
    ''' parameter is ByRef, the caller's variable then holds that document.
    ''' </summary>
    Public Function AddUserDefinedCustomPropertiesToComponents(ByVal compId As Integer, ByRef objSWPartModel As ModelDoc2, ByVal PathIn As String) As Boolean
        Dim swPartModel As ModelDoc2
        Dim nErrors, nWarnings As Long
        Dim AllCustomProperties As New List(Of KeyValuePair(Of Integer, String))
        Dim propValue As String = ""
        Dim propertyExists As Boolean = False
        Dim IsOpen As Boolean = False
        Try
            AllCustomProperties = objDatabase.GetAllCustomProperties
            ' An empty property list does nothing and the method returns True at the end.
            If Not AllCustomProperties Is Nothing And AllCustomProperties.Count > 0 Then
                If IsNothing(objSWPartModel) Then
                    objSWApp.DocumentVisible(False, swDocumentTypes_e.swDocPART)
                    objSWPartModel = objSWApp.OpenDoc6(PathIn, Type:=swDocumentTypes_e.swDocPART, Options:=swOpenDocOptions_e.swOpenDocOptions_Silent, Configuration:="", Errors:=nErrors, Warnings:=nWarnings)
                    If Not objSWPartModel Is Nothing Then
                        IsOpen = True
                    Else
                        objSWApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)
                        Return False
                    End If
                End If

                Try
                    For Each kvp As KeyValuePair(Of Integer, String) In AllCustomProperties
                        propValue = objDatabase.GetCustomComponentPropertiesValue(compId, kvp.Key)
                        ' Only the existence flag is used. The current value is read but
                        ' discarded.
                        GetCustomProperty2("", kvp.Value, objSWPartModel, propertyExists)
                        If propertyExists Then
                            objSWPartModel.set_CustomInfo2("", kvp.Value, propValue)
                        Else
                            objSWPartModel.AddCustomInfo3("", kvp.Value, swCustomInfoType_e.swCustomInfoText, propValue)
                        End If
                    Next
                    ' A document supplied by the caller is left unsaved and open here. Saving it
                    ' is the caller's job, as CheckAndAddComponentConfigurations does.
                    If IsOpen Then
                        objSWPartModel.Save2(True)
                        objSWApp.CloseDoc(PathIn)
                        objSWApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)
                    End If
                Catch ex As Exception
                    If IsOpen Then
                        objSWApp.CloseDoc(PathIn)
                        objSWApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)
                    End If
                End Try

                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Like GetCustomProperty but for a given document. Success comes from whether the name is in
    ''' the configuration's property list, ignoring case, so a missing property gives False even if
    ''' the value read succeeded.
    ''' </summary>
    Public Function GetCustomProperty2(ByVal ConfigName As String, ByVal PropertyName As String, ByRef objSWPartModel As ModelDoc2, ByRef Success As Boolean) As String
        Try
            Dim Result As String
            Result = objSWPartModel.GetCustomInfoValue(ConfigName, PropertyName)
            Success = ExistsInStringArray(objSWPartModel.GetCustomInfoNames2(ConfigName), PropertyName)
            Return Result
        Catch ex As Exception
            Success = False
            Return ""
        End Try
    End Function


End Class
