' Connects the export wizard shown in the SolidWorks task pane to the open model. Selections of
' faces, sketches, body features and coordinate systems are passed into the wizard's feature list.
' Wizard events come back here to highlight edges, name hole features, look up keepout board sides
' and read or write custom properties. The custom-property writers and readers share the
' "<name>_ExportedName" and "<name>_CBState" keys. TaskPaneAdded, objExpWizard, objSWModel and the
' modified hole and keepout lists are class state shared across these handlers.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports cwUDTDEF
Imports cwLanguage

Partial Public Class clsSWFunc

    ''' <summary>
    ''' Returns True only when the task pane is up, objExpWizard exists and the selection type is
    ''' one of the four handled cases; every other type falls through the Select and returns False.
    ''' </summary>
    Public Function AddSelectionToTaskPane(ByRef SWFeature As Object, selObjType As Long) As Boolean

        Dim bAddedToList As Boolean = False
        If TaskPaneAdded = True Then
            ' Exit Function returns the default False, so the caller sees the selection as not
            ' added.
            If objExpWizard Is Nothing Then Exit Function
            Select Case selObjType
                Case swSelectType_e.swSelFACES
                    objExpWizard.AddFeatureToList(SWFeature, "Face", clsBaseComponent.ComponentType.None)
                    bAddedToList = True

                Case swSelectType_e.swSelSKETCHES
                    objExpWizard.AddFeatureToList(SWFeature, "ProfileFeature", clsBaseComponent.ComponentType.None)
                    bAddedToList = True

                Case swSelectType_e.swSelBODYFEATURES
                    ' Both "Extrusion" and "Boss" body features are listed under the one label
                    ' "Extrusion"; any other body feature keeps its own type name as the label.
                    If SWFeature.GetTypeName() = "Extrusion" Or SWFeature.GetTypeName() = "Boss" Then
                        objExpWizard.AddFeatureToList(SWFeature, "Extrusion", clsBaseComponent.ComponentType.None)
                    Else
                        objExpWizard.AddFeatureToList(SWFeature, CStr(SWFeature.GetTypeName()), clsBaseComponent.ComponentType.None)
                    End If
                    bAddedToList = True

                Case swSelectType_e.swSelCOORDSYS
                    objExpWizard.AddFeatureToList(SWFeature, "CoordSys", clsBaseComponent.ComponentType.None)
                    bAddedToList = True
            End Select
        End If

        Return bAddedToList

    End Function

    Public Function swTaskPane_TaskPaneActivateNotify() As Integer
    End Function

    ''' <summary>
    ''' The event handlers are detached only if the pane was registered, but the flag is cleared in
    ''' every case, so a second destroy notification detaches nothing.
    ''' </summary>
    Public Function swTaskPane_TaskPaneDestroyNotify() As Integer
        If TaskPaneAdded = True Then
            DetachTaskPaneEventHandlers()
        End If
        TaskPaneAdded = False
    End Function

    ''' <summary>
    ''' ButtonIndex is not examined, so any toolbar button removes the wizard.
    ''' </summary>
    Public Function swTaskPane_TaskPaneToolbarButtonClicked(ByVal ButtonIndex As Integer) As Integer

        RemoveExportWizard()

    End Function

    Private Sub objExpWizard_BoardFaceSelected() Handles objExpWizard.BoardFaceSelected

        ' Board face picks are routed through the part document's new-selection handler; when no
        ' part handler exists the event is dropped.
        If Not PartDocEventHandler Is Nothing Then
            PartDocEventHandler.PartDoc_NewSelectionNotify()
        End If

    End Sub

    Private Sub objExpWizard_WizardCompleted(proceedWithExport As Boolean) Handles objExpWizard.WizardCompleted

        ' The wizard is told to cancel and its pane view deleted before anything else, so the pane
        ' is gone whether or not the export goes ahead.
        objExpWizard.RequestCancel()

        swTaskPane.DeleteView()
        swTaskPane = Nothing

        ' Keepout names are written back to the model whenever the export is to proceed, even when
        ' userCancelled suppresses the WizardCompleted event.
        If proceedWithExport = True Then
            If Not objExpWizard.userCancelled Then
                RaiseEvent WizardCompleted()
            End If
            AddModifiedKeepoutCustomNamesToFile()
        End If

    End Sub

    ''' <summary>
    ''' Stores both lists for later use, persists the hole names and checkbox states into the model,
    ''' then passes the holes list on to the main form.
    ''' </summary>
    Private Sub objExpWizard_FillModifiedHolesList(ByRef ObjHolesList As clsHolesList, ByRef ObjHoleParameterList As clsHolesList) Handles objExpWizard.FillModifiedHolesList

        objModifiedHolesList = ObjHolesList
        ObjModifiedHoleParameterList = ObjHoleParameterList
        AddCustomNamesAndCBStateToFile()
        RaiseEvent FillMainFormHolesList(ObjHolesList)

    End Sub

    ''' <summary>
    ''' The stored list is what AddModifiedKeepoutCustomNamesToFile later writes out when the wizard
    ''' completes.
    ''' </summary>
    Private Sub objExpWizard_FillModifiedKeepoutList(ByRef ObjKeepoutList As cwUDTDEF.clsModifiedKeepouts) Handles objExpWizard.FillModifiedKeepoutList

        objModifiedKeepoutsList = ObjKeepoutList

    End Sub

    ''' <summary>
    ''' Finds which board side the named keepout is on, writing the result into curBoardIndex.
    ''' </summary>
    Private Sub objExpWizard_GetBoardSideofCurrKeepout(ByRef curKeepoutName As String, ByRef curBoardIndex As Integer) Handles objExpWizard.GetBoardSideofCurrKeepout

        Dim swSubComponent As Component2 = Nothing
        Dim swChildComponents As Object

        objSWModel = objSWApp.ActiveDoc

        ' In an assembly only the top-level children of the root component are checked, in order,
        ' and the search stops at the first child that sets curBoardIndex to a non-zero value.
        If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
            swChildComponents = objSWModel.GetActiveConfiguration.GetRootComponent.GetChildren
            ' The loop runs 1 to UBound+1 and reads index iCount-1, which walks the zero-based
            ' children array; for three children it reads indexes 0, 1 and 2.
            For iComCount = 1 To UBound(swChildComponents) + 1
                swSubComponent = swChildComponents(iComCount - 1)
                GetCurrentKeepoutSide(swSubComponent, curKeepoutName, curBoardIndex)
                If curBoardIndex <> 0 Then Exit Sub
            Next
        Else
            ' For a non-assembly document the component passed on is still Nothing.
            GetCurrentKeepoutSide(swSubComponent, curKeepoutName, curBoardIndex)
        End If

    End Sub

    ''' <summary>
    ''' Stores the board side under the key "&lt;KeepoutName&gt;_ExportedName" in the model's
    ''' general custom properties.
    ''' </summary>
    Public Sub AddCustomKeepoutInfoToFile(ByRef KeepoutName As String, ByRef BoardSide As String)
        Dim CWExportedName As String

        CWExportedName = KeepoutName & "_ExportedName"
        ' The old property is deleted first so the add writes a fresh value rather than meeting an
        ' existing property of the same name.
        objSWModel.DeleteCustomInfo2("", CWExportedName)
        objSWModel.AddCustomInfo3("", CWExportedName, swCustomInfoType_e.swCustomInfoText, BoardSide)

    End Sub

    ''' <summary>
    ''' Writes two text properties per feature: the user name under "&lt;name&gt;_ExportedName" and
    ''' the checkbox as the text "True" or "False" under "&lt;name&gt;_CBState", which
    ''' objExpWizard_GetCheckBoxFromStorage reads back.
    ''' </summary>
    Public Sub AddCustomHoleInfoToFile(ByRef CircuitWorksFeatureName As String, ByRef UserDefinedName As String, ByRef CBState As Boolean)

        Dim CWExportedName As String
        Dim CWCBStateName As String
        Dim CheckBoxState As String

        CWExportedName = CircuitWorksFeatureName & "_ExportedName"
        CWCBStateName = CircuitWorksFeatureName & "_CBState"
        If CBState = True Then
            CheckBoxState = "True"
        Else
            CheckBoxState = "False"
        End If
        objSWModel.DeleteCustomInfo2("", CWExportedName)
        objSWModel.DeleteCustomInfo2("", CWCBStateName)
        objSWModel.AddCustomInfo3("", CWExportedName, swCustomInfoType_e.swCustomInfoText, UserDefinedName)
        objSWModel.AddCustomInfo3("", CWCBStateName, swCustomInfoType_e.swCustomInfoText, CheckBoxState)

    End Sub

    Private Sub AddModifiedKeepoutCustomNamesToFile()

        For i = 0 To objModifiedKeepoutsList.listModifedKeepouts.Count - 1
            AddCustomKeepoutInfoToFile(objModifiedKeepoutsList.listModifedKeepouts(i).KeepoutName, objModifiedKeepoutsList.listModifedKeepouts(i).BoardSide)
        Next

    End Sub

    ''' <summary>
    ''' Plated and non-plated holes get different key suffixes, so a feature named X is stored as
    ''' "X_NPTH_ExportedName" or "X_PTH_ExportedName" and the two kinds never overwrite each other.
    ''' </summary>
    Private Sub AddCustomNamesAndCBStateToFile()

        Dim holeKey As String

        For i = 0 To objModifiedHolesList.listNonPlatedHoles.Count - 1
            holeKey = objModifiedHolesList.listNonPlatedHoles(i).CircuitWorksFeatureName & "_NPTH"
            AddCustomHoleInfoToFile(holeKey, objModifiedHolesList.listNonPlatedHoles(i).userDefinedName, objModifiedHolesList.listNonPlatedHoles(i).include)
        Next

        For i = 0 To objModifiedHolesList.listPlatedHoles.Count - 1
            holeKey = objModifiedHolesList.listPlatedHoles(i).CircuitWorksFeatureName & "_PTH"
            AddCustomHoleInfoToFile(holeKey, objModifiedHolesList.listPlatedHoles(i).userDefinedName, objModifiedHolesList.listPlatedHoles(i).include)
        Next

    End Sub

    ''' <summary>
    ''' Each array entry is indexed as an x, y, z triple and selected as an edge at that point.
    ''' </summary>
    Private Sub objExpWizard_HighlighFeature(ByRef HighlightPointArray As ArrayList) Handles objExpWizard.HighlighFeature

        Dim swModExt As ModelDocExtension

        Dim swSelMgr As SelectionMgr
        Dim blnAppend As Boolean = False

        If objSWModel Is Nothing Then Exit Sub
        swModExt = objSWModel.Extension
        swSelMgr = objSWModel.SelectionManager

        ' With a single point the selection replaces whatever was selected; with two or more every
        ' point is appended so all stay highlighted together.
        If HighlightPointArray.Count > 1 Then
            blnAppend = True
        End If

        If Not swModExt Is Nothing Then
            For i = 0 To HighlightPointArray.Count - 1
                swModExt.SelectByID2("", "EDGE", HighlightPointArray(i)(0), HighlightPointArray(i)(1), HighlightPointArray(i)(2), blnAppend, 0, Nothing, 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds default names for hole features and refills ObjHolesList; ObjDictionary is handed to
    ''' GetGeometryForNameGeneration.
    ''' </summary>
    Private Sub objExpWizard_GenerateNamesForHoleFeatures(ByRef ObjDictionary As Dictionary(Of String, String), ByRef ObjHolesList As clsHolesList, bIgnoreNPTHs As Boolean, bIgnorePTHs As Boolean) Handles objExpWizard.GenerateNamesForHoleFeatures

        Dim swSubComponent As Component2 = Nothing
        Dim swCompGeomArray() As clsBaseComponent = Nothing
        Dim objHolesInfo As clsHolesInfo
        Dim swChildComponents As Object
        Dim nModHoleCounter As Integer = 0
        Dim nHoleCounter As Integer = 1

        objSWModel = objSWApp.ActiveDoc

        ' In an assembly the first top-level child that yields a non-empty geometry array is used;
        ' children that yield Nothing are skipped.
        If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
            swChildComponents = objSWModel.GetActiveConfiguration.GetRootComponent.GetChildren
            For iComCount = 1 To UBound(swChildComponents) + 1
                swSubComponent = swChildComponents(iComCount - 1)
                swCompGeomArray = GetGeometryForNameGeneration(swSubComponent, ObjDictionary)
                If IsNothing(swCompGeomArray) Then Continue For
                If swCompGeomArray.Length > 0 Then Exit For
            Next
        Else
            swCompGeomArray = GetGeometryForNameGeneration(swSubComponent, ObjDictionary)
        End If

        ' Both lists are emptied before filling, so each call rebuilds them from scratch.
        ObjHolesList.listNonPlatedHoles.Clear()
        ObjHolesList.listPlatedHoles.Clear()

        If Not swCompGeomArray Is Nothing Then
            For Each swCompRef In swCompGeomArray
                Dim swLineSeg() As clsLineSegment = Nothing
                Dim nLineSegIndex As Integer = 1
                ' VB's And binds tighter than Or, so this reads as (NPTH and not ignored) Or
                ' (plated and not ignored). The kind comes from the configured hole feature
                ' names, non-plated tested first.
                If swCompRef.Type = clsBaseComponent.ComponentType.NPTH And Not bIgnoreNPTHs Or (swCompRef.Type = clsBaseComponent.ComponentType.PTH And Not bIgnorePTHs) Then
                    ' One hole entry is made per extrusion of the component, not per component.
                    For i = 0 To swCompRef.Shape.nExtrusions - 1
                        Dim nLineSegCount As Integer = swCompRef.Shape.Extrusions(i).nLineSegments
                        swLineSeg = swCompRef.Shape.Extrusions(i).LineSegments

                        objHolesInfo = New clsHolesInfo

                        ' A single-segment extrusion gets one localized prefix and a highlight
                        ' point from its first segment; any other count gets a different prefix
                        ' and no highlight point.
                        If nLineSegCount = 1 Then
                            objHolesInfo.SWFeatureName = swCompRef.Name
                            objHolesInfo.CircuitWorksFeatureName = clsLanguage.langStr(1571) & " " & CStr(nHoleCounter)
                            objHolesInfo.include = True
                            objHolesInfo.hilightPtX = swLineSeg(0).highlightX
                            objHolesInfo.hilightPtY = swLineSeg(0).highlightY
                            objHolesInfo.hilightPtZ = swLineSeg(0).highlightZ
                            ' An entry is inserted only when exactly one ignore flag is set: the
                            ' non-plated list when only plated holes are ignored, the plated list
                            ' when only non-plated holes are ignored.
                            If Not bIgnoreNPTHs And bIgnorePTHs Then
                                ObjHolesList.listNonPlatedHoles.Insert(nModHoleCounter, objHolesInfo)
                            End If
                            If bIgnoreNPTHs And Not bIgnorePTHs Then
                                ObjHolesList.listPlatedHoles.Insert(nModHoleCounter, objHolesInfo)
                            End If

                            ' Because only one list receives entries and the counter rises with
                            ' every hole, each insert lands at the end; the first hole goes to
                            ' index 0 and the second to index 1.
                            nModHoleCounter += 1
                            nHoleCounter += 1
                            nLineSegIndex += 1

                        Else
                            objHolesInfo.SWFeatureName = swCompRef.Name
                            objHolesInfo.CircuitWorksFeatureName = clsLanguage.langStr(1572) & " " & CStr(nHoleCounter)
                            objHolesInfo.include = True

                            If Not bIgnoreNPTHs And bIgnorePTHs Then
                                ObjHolesList.listNonPlatedHoles.Insert(nModHoleCounter, objHolesInfo)
                            End If
                            If bIgnoreNPTHs And Not bIgnorePTHs Then
                                ObjHolesList.listPlatedHoles.Insert(nModHoleCounter, objHolesInfo)
                            End If
                            nModHoleCounter += 1
                            nHoleCounter += 1
                            nLineSegIndex += 1

                        End If
                    Next
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' A property that cannot be read leaves CustomName as it was, because the exception is
    ''' swallowed; readFromFile then reflects whether CustomName is non-empty.
    ''' </summary>
    Private Sub GetCustomValueFromFile(ByRef swmodelDoc As ModelDoc2, ByRef propertyName As String, ByRef CustomName As String, ByRef readFromFile As String)

        Try
            CustomName = swmodelDoc.GetCustomInfoValue("", propertyName)
        Catch
        End Try

        If String.IsNullOrEmpty(CustomName) Then
            readFromFile = False
        Else
            readFromFile = True
        End If

    End Sub

    ''' <summary>
    ''' Looks up the stored user name under "&lt;name&gt;_ExportedName", taking the first component
    ''' document in the assembly that holds a non-empty value.
    ''' </summary>
    Private Sub objExpWizard_GetCustomNameFromStorage(ByRef CircuitWorksFeatureName As String, ByRef CustomName As String, ByRef readFromFile As Boolean) Handles objExpWizard.GetCustomNameFromStorage

        Dim CWExportedName As String
        Dim swSubCompModelDoc As ModelDoc2

        CWExportedName = CircuitWorksFeatureName & "_ExportedName"
        swSubCompModelDoc = objSWApp.ActiveDoc

        ' The branch is chosen from objSWModel's document type, while swSubCompModelDoc is taken
        ' from the active document for the non-assembly case.
        If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
            Dim swSubComponent As Component2 = Nothing
            Dim swChildComponents As Object = objSWModel.GetActiveConfiguration.GetRootComponent.GetChildren
            For iCount = 1 To UBound(swChildComponents) + 1
                swSubComponent = swChildComponents(iCount - 1)
                swSubCompModelDoc = swSubComponent.GetModelDoc2
                GetCustomValueFromFile(swSubCompModelDoc, CWExportedName, CustomName, readFromFile)
                If Not String.IsNullOrEmpty(CustomName) Then Exit Sub
            Next
        Else
            GetCustomValueFromFile(swSubCompModelDoc, CWExportedName, CustomName, readFromFile)
        End If
    End Sub

    ''' <summary>
    ''' Reads back the "&lt;name&gt;_CBState" text written by AddCustomHoleInfoToFile, searching the
    ''' assembly's top-level components until one has a value.
    ''' </summary>
    Private Sub objExpWizard_GetCheckBoxFromStorage(ByRef CircuitWorksFeatureName As String, ByRef checkBoxState As Double, ByRef readFromFile As Boolean) Handles objExpWizard.GetCheckBoxFromStorage

        Dim CustomName As String = ""
        Dim CWExportedCheckBoxName As String
        Dim swSubCompModelDoc As ModelDoc2

        CWExportedCheckBoxName = CircuitWorksFeatureName & "_CBState"
        swSubCompModelDoc = objSWApp.ActiveDoc

        If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
            Dim swSubComponent As Component2 = Nothing
            Dim swChildComponents As Object = objSWModel.GetActiveConfiguration.GetRootComponent.GetChildren
            For iCount = 1 To UBound(swChildComponents) + 1
                swSubComponent = swChildComponents(iCount - 1)
                swSubCompModelDoc = swSubComponent.GetModelDoc2
                GetCustomValueFromFile(swSubCompModelDoc, CWExportedCheckBoxName, CustomName, readFromFile)
                If Not String.IsNullOrEmpty(CustomName) Then Exit For
            Next
        Else
            GetCustomValueFromFile(swSubCompModelDoc, CWExportedCheckBoxName, CustomName, readFromFile)
        End If

        ' Only the exact text "False" gives Unchecked; "True", an empty value or a missing
        ' property all give Checked, so features default to included.
        If CustomName = "False" Then
            checkBoxState = CheckState.Unchecked
        Else
            checkBoxState = CheckState.Checked
        End If

    End Sub

End Class
