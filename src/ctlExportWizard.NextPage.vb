#Region " Imports "

Imports System.collections.generic
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports cwUDTDEF
Imports cwDatabase
Imports DevComponents.DotNetBar

#End Region

Partial Public Class ctlExportWizard
    Inherits System.Windows.Forms.UserControl

#Region " Controls "

#End Region

#Region " Public Methods and Variables"

#End Region

#Region " Private Variables "


#End Region

    ''' <summary>
    ''' Move to the next page within the wizard
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub NextPage()
        Dim bRet As Boolean
        Dim i As Integer

        ' Take action based on the page that's currently showing

        Select Case currentPage
            Case 2 ' Alignment page
                ' Make sure the selected face is a flat face and rename user coordinate system

                If (currentModelType = clsBaseComponent.ComponentType.Silkscreen) Or (currentModelType = clsBaseComponent.ComponentType.Stencil) Then
                    ' Only require a valid feature selection if multiple components will be imported
                    If rdFeature.Checked = True Then
                        ' Only the first selected feature is renamed to the UCS name, so
                        ' SWFeatures must hold at least one entry when the feature option is
                        ' chosen. A refused rename keeps the wizard on this page.
                        bRet = RenameFeature(SWFeatures(0), cwOPTDEF.clsOptions.Instance.UCSName)
                        If bRet = False Then Exit Sub
                    ElseIf rdSilhouette.Checked Then
                        ' Any component feature found in the model blocks silhouette export and
                        ' keeps the wizard on this page.
                        bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Component, True, True)
                        If bRet Then
                            ' CircuitWorks features were found in an assembly where silhouette export was selected
                            MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1903, cwOPTDEF.clsOptions.Instance.UCSName), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    End If

                Else
                    ' Restore the original selection filters
                    objSWApp.SetSelectionFilter(faceSelFilter, False)
                    ' The face filter is switched off first, then the filters saved in
                    ' curSelFilters are switched back on. Only types other than silkscreen and
                    ' stencil restore them here.
                    objSWApp.SetSelectionFilters(curSelFilters, True)
                End If

                ' Set the board alignment and the current model alignment
                If alignmentPromptOnly Then
                    If currentModelType = clsBaseComponent.ComponentType.Board Then
                        ' When only the alignment is asked for, the board component inside an
                        ' assembly is marked and aligned here. This is needed because the drill
                        ' table page, which normally does it, is skipped.
                        If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY And Not objBoardComponent Is Nothing Then
                            ' The imported file (on which the board was actively selected) is an assembly 
                            ' In order to mark it as the board some options have to be modified.
                            MarkAsBoardComponent(objBoardComponent.GetModelDoc2())
                            SetCurrentAssyAlignment(objBoardComponent.GetModelDoc2(), currentModelAlignment)
                        End If
                        SetCurrentAssyAlignment(objSWModel, currentModelAlignment)
                    End If

                    ' Setting the page to 9 makes the increment at the end of NextPage land on
                    ' page 10. Pages 3 to 9 are then skipped, along with their renames, checks and
                    ' marking, whenever only the alignment was asked for.
                    currentPage = 9
                End If

            Case 3
                ' Validate the feature name, if it is a non-standard feature name, rename it before
                ' writing the name to the database

                If rdFeature.Checked = True Then
                    ' SWFeatures and the tree nodes are read by the same index, so SWFeatures(i)
                    ' must be the feature shown in node i. Cells(1) holds the name that is checked
                    ' and applied.
                    For i = 0 To atFeatures.Nodes.Count - 1

                        ' Validate the current name
                        bRet = ShowFeatureNameWarning(atFeatures.Nodes(i).Cells(1).Text, currentModelType)
                        ' The result of RenameFeature is not checked in this loop. A refused
                        ' rename shows its message, but the step still goes on.
                        If bRet Then
                            ' Warning: the feature name was invalid or a reserved string, rename it to be unique
                            If i = 0 Then
                                ' Use the GetCADFeatureName function for the first feature
                                RenameFeature(SWFeatures(i), cwOPTDEF.clsOptions.Instance.GetCADFeatureName(currentModelType))
                            Else
                                ' All other names use a combination of the default name and the iteration number to ensure uniqueness
                                RenameFeature(SWFeatures(i), cwOPTDEF.clsOptions.Instance.GetCADFeatureName(currentModelType) & CStr(i + 1))
                            End If
                        Else
                            ' This is a good feature name, record and continue
                            RenameFeature(SWFeatures(i), atFeatures.Nodes(i).Cells(1).Text)
                        End If
                    Next i

                    Select Case currentModelType
                        Case clsBaseComponent.ComponentType.Board
                            ' We get here from alignment page only after nothing was selected for the silkscreen feature
                            ' So don't break the following tree
                            bRet = False
                            If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                                If Not objBoardComponent Is Nothing Then
                                    'marking the top level assembly as components would lead to an error later on while generating the board annotations inside the assembly
                                    bRet = FindFeaturesInModelDoc2(objBoardComponent.GetModelDoc2, clsBaseComponent.ComponentType.Silkscreen, False, False)
                                End If
                            Else
                                bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Silkscreen, False, False)
                            End If
                            ' A True result means a silkscreen feature already exists in the
                            ' board's model, which stops the step.
                            If bRet Then
                                'If this is the case then the silkscreen feature should have been chosen in several components unless in alignment AND silkscreen is done
                                MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1907, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Silkscreen)), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                            If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                                If Not objBoardComponent Is Nothing Then
                                    'marking the top level assembly as components would lead to an error later on while generating the board annotations inside the assembly
                                    bRet = FindFeaturesInModelDoc2(objBoardComponent.GetModelDoc2, clsBaseComponent.ComponentType.Stencil, False, False)
                                End If
                            Else
                                bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Stencil, False, False)
                            End If
                            If bRet Then
                                'If this is the case then the stencil feature should have been chosen in several components
                                MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1907, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Stencil)), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If

                        Case clsBaseComponent.ComponentType.Silkscreen
                            ' The cross-checks run only for parts. In an assembly, a silkscreen
                            ' export does not look for board or stencil features.
                            If objSWModel.GetType = swDocumentTypes_e.swDocPART Then
                                bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Board, False, False)
                                If bRet Then
                                    'If this is the case then the board feature should have been chosen in several components
                                    MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1907, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Board)), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Exit Sub
                                End If
                                bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Stencil, False, False)
                                If bRet Then
                                    'If this is the case then the stencil feature should have been chosen in several components
                                    MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1907, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Stencil)), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Exit Sub
                                End If
                            End If

                        Case clsBaseComponent.ComponentType.Stencil
                            ' As for silkscreen, stencil exports only cross-check board and
                            ' silkscreen features when the model is a part.
                            If objSWModel.GetType = swDocumentTypes_e.swDocPART Then
                                bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Board, False, False)
                                If bRet Then
                                    'If this is the case then the board feature should have been chosen in several components
                                    MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1907, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Board)), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Exit Sub
                                End If
                                bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Silkscreen, False, False)
                                If bRet Then
                                    'If this is the case then the silkscreen feature should have been chosen in several components
                                    MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1907, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Silkscreen)), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Exit Sub
                                End If
                            End If

                        Case Else
                            ' Nothing for now

                    End Select

                Else
                    ' With no feature selected, a board feature anywhere in the model stops the
                    ' step. Silkscreen and stencil features are only looked for in parts.
                    bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Board, False, False)
                    If bRet Then
                        ' If this is the case then the board feature should have been chosen in several components
                        MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1907, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Board)), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    'marking the top level assembly as components would lead to an error later on while generating the board annotations inside the assembly
                    If Not objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                        bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Silkscreen, False, False)
                    Else
                        bRet = False
                    End If
                    If bRet Then
                        ' If this is the case then the silkscreen feature should have been chosen in several components
                        MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1907, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Silkscreen)), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    If Not objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                        bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Stencil, False, False)
                    Else
                        bRet = False
                    End If
                    If bRet Then
                        ' If this is the case then the stencil feature should have been chosen in several components
                        MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1907, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Stencil)), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                End If

            Case 4 ' Land
                If currentModelType = clsBaseComponent.ComponentType.Board Then
                    ' When features are selected, their names are checked and renamed, and
                    ' existing lands elsewhere are not searched for.
                    If atFeatures.Nodes.Count = 0 Then
                        ' No features were selected (this is normal)! Make sure there
                        ' isn't a Land feature in a higher level component first
                        bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Land, False, False)
                        If bRet Then
                            ' Existing lands were found, ask user to export properly
                            MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1911, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Land)), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If

                    Else
                        For i = 0 To atFeatures.Nodes.Count - 1
                            ' Validate the current name
                            bRet = ShowFeatureNameWarning(atFeatures.Nodes(i).Cells(1).Text, clsBaseComponent.ComponentType.Land)
                            ' Unlike the feature page, every replaced land name carries a suffix
                            ' starting at 1. A bad name on node 0 becomes the land default & "1".
                            If bRet Then
                                ' Warning: the feature name was invalid or a reserved string, rename it to be unique
                                RenameFeature(SWFeatures(i), cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Land) & CStr(i + 1))
                            Else
                                RenameFeature(SWFeatures(i), atFeatures.Nodes(i).Cells(1).Text)
                            End If
                        Next
                    End If
                End If

            Case 5 ' mask
                If currentModelType = clsBaseComponent.ComponentType.Board Then
                    If atFeatures.Nodes.Count = 0 Then
                        ' No features were selected (this is normal)! Make sure there
                        ' isn't a mask feature in a higher level component first
                        bRet = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Mask, False, False)
                        If bRet Then
                            ' Existing masks were found, ask user to export properly
                            MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1911, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Mask)), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If

                    Else
                        For i = 0 To atFeatures.Nodes.Count - 1
                            ' Validate the current name
                            bRet = ShowFeatureNameWarning(atFeatures.Nodes(i).Cells(1).Text, clsBaseComponent.ComponentType.Mask)
                            ' Replaced mask names are numbered the same way as lands, starting at
                            ' 1 for node 0.
                            If bRet Then
                                ' Warning: the feature name was invalid or a reserved string, rename it to be unique
                                RenameFeature(SWFeatures(i), cwOPTDEF.clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Mask) & CStr(i + 1))
                            Else
                                RenameFeature(SWFeatures(i), atFeatures.Nodes(i).Cells(1).Text)
                            End If
                        Next
                    End If
                End If

            Case 6 ' SMT pad
                If currentModelType = clsBaseComponent.ComponentType.Board Then
                    For i = 0 To atFeatures.Nodes.Count - 1
                        ' SMT pad names are not passed through ShowFeatureNameWarning. Whatever
                        ' text the tree holds is applied as it stands.
                        RenameFeature(SWFeatures(i), atFeatures.Nodes(i).Cells(1).Text)
                    Next
                End If

            Case 7 ' Enter part info
                If currentModelType = clsBaseComponent.ComponentType.Board Or currentModelType = clsBaseComponent.ComponentType.Electrical Then
                    ' Make sure the package name is not empty before allowing the user to move on
                    If txtPackageName.Text = "" Then
                        ' An empty package name keeps the wizard on this page before anything has
                        ' been written to the model.
                        MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1781), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    Else
                        ' Each property is deleted before it is added, so the add writes a fresh
                        ' entry rather than meeting one of the same name left from an earlier run.
                        objSWModel.DeleteCustomInfo2("", "CW_Name")
                        objSWModel.AddCustomInfo3("", "CW_Name", swCustomInfoType_e.swCustomInfoText, txtPackageName.Text)
                    End If

                    ' Repeat for the part number
                    If txtPartNumber.Text = "" Then
                        ' By this point CW_Name has already been rewritten. Stopping on an empty
                        ' part number therefore leaves the new package name on the model.
                        MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1782), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    Else
                        objSWModel.DeleteCustomInfo2("", "CW_Number")
                        objSWModel.AddCustomInfo3("", "CW_Number", swCustomInfoType_e.swCustomInfoText, txtPartNumber.Text)
                    End If

                    objSWModel.DeleteCustomInfo2("", cwOPTDEF.clsOptions.Instance.PropCompHeight)
                    If cwOPTDEF.clsOptions.Instance.DisplayUnits = cwOPTDEF.clsOptions.swUnitsSystem.Millimeters Then
                        objSWModel.AddCustomInfo3("", cwOPTDEF.clsOptions.Instance.PropCompHeight, 3, numComponentHeight.Value)
                    Else
                        objSWModel.AddCustomInfo3("", cwOPTDEF.clsOptions.Instance.PropCompHeight, 3, numComponentHeight.Value * 0.0254)
                    End If

                    If cwOPTDEF.clsOptions.Instance.ThermalSetComponentProperties Then
                        Dim thermalProp() As String = Nothing
                        Dim thermalType() As String = Nothing
                        Dim thermalPropName() As String = Nothing
                        Dim thermalPropValue() As String = Nothing
                        Dim thermalPropUnit() As String = Nothing
                        cwOPTDEF.clsOptions.Instance.GetThermalPropertyOptions(False, thermalProp, thermalType, thermalPropName, thermalPropValue, thermalPropUnit)

                        Dim j As Integer
                        ' The loop is bounded by thermalProp, so thermalPropName and
                        ' thermalPropValue need at least as many entries. Empty values are
                        ' skipped, which leaves any earlier property of that name on the model
                        ' untouched.
                        For j = 0 To UBound(thermalProp)
                            If Not thermalPropValue(j) = "" Then
                                objSWModel.DeleteCustomInfo2("", thermalPropName(j))
                                objSWModel.AddCustomInfo3("", thermalPropName(j), swCustomInfoType_e.swCustomInfoText, thermalPropValue(j))
                            End If
                        Next
                    End If

                    SetSaveFlag(objSWModel)
                End If

            Case 8 ' File Library
                If currentModelType = clsBaseComponent.ComponentType.Silkscreen Or currentModelType = clsBaseComponent.ComponentType.Stencil Then
                    If chkAddtoLibrary.Checked Then
                        Dim objComponent As New clsComponent
                        objComponent.Name = txtPackageName.Text
                        objComponent.PartNumber = txtPartNumber.Text
                        objComponent.CADPath = objSWModel.GetPathName
                        objComponent.Type = currentModelType
                        If cwOPTDEF.clsOptions.Instance.DisplayUnits = cwOPTDEF.clsOptions.swUnitsSystem.Millimeters Then
                            objComponent.Height = numComponentHeight.Value
                        Else
                            objComponent.Height = numComponentHeight.Value * 25.4
                        End If

                        If cwOPTDEF.clsOptions.Instance.ThermalSetComponentProperties Then
                            Dim thermalProp() As String = Nothing
                            Dim thermalType() As String = Nothing
                            Dim thermalPropName() As String = Nothing
                            Dim thermalPropValue() As String = Nothing
                            Dim thermalPropUnit() As String = Nothing
                            cwOPTDEF.clsOptions.Instance.GetThermalPropertyOptions(False, thermalProp, thermalType, thermalPropName, thermalPropValue, thermalPropUnit)

                            Dim j As Integer
                            For j = 0 To UBound(thermalProp)
                                If Not thermalPropValue(j) = "" Then
                                    ' Same filter as on the part info page: only non-empty thermal
                                    ' values are added to the library component.
                                    objComponent.AddProperty(thermalPropName(j), thermalPropValue(j))
                                End If
                            Next
                        End If

                        ' Update the library
                        If objSWModel.GetPathName = "" Then
                            ' A model that has never been saved has no path, so nothing can be
                            ' linked or copied and the step stops here.
                            MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1904), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                        If cwOPTDEF.clsOptions.Instance.IsSwXDotWorks Then
                            'get PLMID, saves us an unnecessary call to Database.dll
                            Dim sPLMID As String = objSWModel.Extension.GetPLMID()
                            'also only set it if there is something
                            If Not String.IsNullOrEmpty(sPLMID) Then objComponent.swDocID = sPLMID
                        End If

                        Dim componentLibrary As clsLibrary = clsLibrary.Instance
                        ' This lookup runs before the copy below, so it sees the model's own path,
                        ' not the copied one.
                        Dim bInLibrary As Boolean = componentLibrary.IsComponentInLibrary(objComponent, False, True, False, False)

                        If Me.chkCopyFile.Checked Then
                            ' Only the directory part of ComponentPath is used, and the file keeps
                            ' the model's file name. An existing file of that name there is
                            ' overwritten. An exception from File.Copy leaves NextPage before the
                            ' library is updated and before the page changes.
                            Dim strFileName As String = IO.Path.Combine(IO.Path.GetDirectoryName(cwOPTDEF.clsOptions.Instance.ComponentPath), IO.Path.GetFileName(objComponent.CADPath))
                            IO.File.Copy(objSWModel.GetPathName, strFileName, True)
                            objComponent.CADPath = strFileName
                        Else
                            objComponent.CADPath = objSWModel.GetPathName
                        End If

                        If bInLibrary Then
                            ' Update the component information
                            objComponent.Name = txtPackageName.Text
                            objComponent.PartNumber = txtPartNumber.Text
                            objComponent.Type = currentModelType
                            If cwOPTDEF.clsOptions.Instance.DisplayUnits = cwOPTDEF.clsOptions.swUnitsSystem.Millimeters Then
                                objComponent.Height = numComponentHeight.Value
                            Else
                                objComponent.Height = numComponentHeight.Value * 25.4
                            End If

                            bRet = clsLibrary.Instance.UpdateComponent(objComponent.ID, objComponent, "")
                            If bRet Then
                                ' Success
                                MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1772, objComponent.Name), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Else
                                ' Update failed
                                MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1773, objComponent.Name), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        Else
                            ' Use the little wizard to get the information and attach the model to the component the user selects
                            bRet = clsLibrary.Instance.IsComponentInLibrary(objComponent, True, False, False, False)
                            If bRet Then
                                MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1774, objComponent.Name), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Else
                                MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1775, objComponent.Name), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If
                    End If
                ElseIf currentModelType = clsBaseComponent.ComponentType.Board Then
                    If Me.chkCopyFile.Checked Then
                        ' Board models are copied next to BoardPath under their own file name,
                        ' overwriting a file of the same name. Boards are never added to the
                        ' library in this step.
                        Dim strFileName As String = IO.Path.Combine(IO.Path.GetDirectoryName(cwOPTDEF.clsOptions.Instance.BoardPath), IO.Path.GetFileName(objSWModel.GetPathName))
                        IO.File.Copy(objSWModel.GetPathName, strFileName, True)

                        MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1779, strFileName), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If

            Case 9 ' Drill table
                If currentModelType = clsBaseComponent.ComponentType.Board Then
                    ' Set the board alignment and the current model alignment
                    If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY And Not objBoardComponent Is Nothing Then
                        ' The imported file (on which the board was actively selected) is an assembly 
                        ' In order to mark it as the board some options have to be modified.
                        MarkAsBoardComponent(objBoardComponent.GetModelDoc2())
                        SetCurrentAssyAlignment(objBoardComponent.GetModelDoc2(), currentModelAlignment)
                    End If

                    ' The top model is always marked and aligned here. For an assembly with a
                    ' selected board component, that component's document was handled just above
                    ' as well.
                    MarkAsBoardComponent(objSWModel)
                    SetCurrentAssyAlignment(objSWModel, currentModelAlignment)
                ElseIf currentModelType = clsBaseComponent.ComponentType.Silkscreen Then
                    ' Silkscreen and every other non-board type receive the same marking.
                    MarkAsElectricalComponent()
                Else
                    MarkAsElectricalComponent()
                End If

        End Select

        ' Increment the page counter and display the new page
        currentPage += 1
        ' Every Exit Sub above returns before this point, so a failed check keeps the wizard on
        ' the same page. Only a step that runs through to the end advances by exactly one page.
        ShowPage(currentPage, True)

    End Sub

    ''' <summary>
    ''' Returns True without touching the feature when the name already matches. Otherwise success
    ''' is judged by reading Name back: if it still equals the old name, the change was refused, a
    ''' message names both and False is returned.
    ''' </summary>
    Private Function RenameFeature(ByRef objFeature As Feature, ByVal featureName As String) As Boolean
        '------------------------------
        ' Renames a feature
        '------------------------------

        ' Rename the feature
        Dim oldName As String = objFeature.Name

        If (featureName = oldName) Then
            Return True
        End If

        objFeature.Name = featureName

        ' Make sure the feature renamed correctly
        If objFeature.Name = oldName Then
            MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1902, oldName, featureName), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Marks the current model (assembly) with a custom property that shows it is a circuit board
    ''' </summary>
    ''' <param name="objModelDocIn"></param>
    ''' <remarks></remarks>
    Private Sub MarkAsBoardComponent(ByRef objModelDocIn As ModelDoc2)

        ' Map board flag
        If objModelDocIn Is Nothing Then Exit Sub

        ' A Nothing document returns above, so a component whose GetModelDoc2 yields Nothing gets
        ' no mark. An existing property (for example set to No) is not added again, so its value is set.
        If Not objModelDocIn.AddCustomInfo3("", "CW_Board", swCustomInfoType_e.swCustomInfoYesOrNo, "Yes") Then objModelDocIn.CustomInfo2("", "CW_Board") = "Yes"

        SetSaveFlag(objModelDocIn)

    End Sub

End Class
