' Fills the export wizard's hole-instance grid and supports the pages around it.
' FillEditFeaturesGrid sorts the feature-tree nodes into plated and non-plated holes and raises
' events so the host can generate hole names and return stored names and include flags. It then
' lets edits already recorded in ObjModifiedHolesList override those stored values, writes the
' result back into ObjHolesList and shows it in grdEditFeatureInstances. The shared state is the
' dictionaries, ObjHolesList, ObjModifiedHolesList, ObjModifiedHoleParameterList and currentPage.
' A right-click on the tree enables the add or remove menu from the grid's checkbox column. Other
' methods map the keepout combo index to a component type and walk a SolidWorks feature's parents
' to add suitable ones through AddFeatureToList.
Imports System.Drawing.Drawing2D

Partial Public Class ctlExportWizard
    Inherits System.Windows.Forms.UserControl
    'The page that we are currently on.

    Private Sub atFeatures_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles atFeatures.MouseDown
        ' Runs only on a right click with a selection. For each selected node it counts grid rows
        ' whose column 1 equals the node's cell 1 text, split by the checkbox in column 0. Rows
        ' whose checkbox value is neither True nor False are not counted.
        If (e.Button = System.Windows.Forms.MouseButtons.Right And atFeatures.SelectedNodes IsNot Nothing) Then
            For Each node As DevComponents.AdvTree.Node In atFeatures.SelectedNodes
                Dim includedRowCount As Integer = 0
                Dim excludedRowCount As Integer = 0
                Dim currentNodeName As String = node.Cells(1).Text

                For rowIndex = 0 To grdEditFeatureInstances.Rows.Count - 1
                    If grdEditFeatureInstances.Rows(rowIndex).Cells(1).Value = currentNodeName Then
                        If grdEditFeatureInstances.Rows(rowIndex).Cells(0).Value = True Then
                            includedRowCount = includedRowCount + 1
                        ElseIf grdEditFeatureInstances.Rows(rowIndex).Cells(0).Value = False Then
                            excludedRowCount = excludedRowCount + 1
                        End If
                    End If
                Next

                'this can have meaning when we have selected only ONE node
                If excludedRowCount > 0 And includedRowCount = 0 Then
                    mnuRemoveFeature.Enabled = False
                    mnuAddFeature.Enabled = True
                End If

                ' Any included row wins over excluded rows of the same node, so a mix of included
                ' and excluded rows enables Remove.
                If includedRowCount > 0 Then
                    mnuRemoveFeature.Enabled = True
                    mnuAddFeature.Enabled = False
                End If
            Next 'node
        End If
    End Sub
    ''' <summary>
    ''' Copies the name and include flag from the first list entry whose CircuitWorksFeatureName
    ''' equals the item's. If nothing matches, the item keeps the values it already had.
    ''' </summary>
    Private Sub AssignCustomChangesToHolesItem(ByRef CustomHolesList As List(Of cwUDTDEF.clsHolesInfo), ByRef HoleItem As cwUDTDEF.clsHolesInfo)
        For iListItemInd As Integer = 0 To CustomHolesList.Count - 1
            If CustomHolesList(iListItemInd).CircuitWorksFeatureName = HoleItem.CircuitWorksFeatureName Then
                HoleItem.userDefinedName = CustomHolesList(iListItemInd).userDefinedName
                HoleItem.include = CustomHolesList(iListItemInd).include
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Applies each custom entry to every hole in the list chosen by bNonPlated (non-plated when
    ''' True) that has the same CircuitWorksFeatureName. It stops once the number of matches equals
    ''' the custom list's count. Example: 2 custom entries and holes H1, H2, H3. If H1 and H2 match,
    ''' the count reaches 2 after H2 and H3 is never scanned.
    ''' </summary>
    Private Sub AssignCustomChangesToHolesList(ByRef CustomHolesList As List(Of cwUDTDEF.clsHolesInfo), ByRef ObjHolesList As cwUDTDEF.clsHolesList, bNonPlated As Boolean)


        If bNonPlated Then
            Dim appliedCount As Integer = 0

            For index As Integer = 0 To ObjHolesList.listNonPlatedHoles.Count - 1
                If appliedCount = CustomHolesList.Count Then Exit For

                For iListItemInd As Integer = 0 To CustomHolesList.Count - 1
                    Dim editedName As String = ""
                    ' A custom entry with no name still overwrites the hole's name, but with an
                    ' empty string rather than Nothing.
                    If CustomHolesList(iListItemInd).userDefinedName IsNot Nothing Then editedName = CustomHolesList(iListItemInd).userDefinedName
                    Dim bIncludeEdited As Boolean = CustomHolesList(iListItemInd).include
                    If ObjHolesList.listNonPlatedHoles(index).CircuitWorksFeatureName = CustomHolesList(iListItemInd).CircuitWorksFeatureName Then
                        ObjHolesList.listNonPlatedHoles(index).userDefinedName = editedName
                        ObjHolesList.listNonPlatedHoles(index).include = bIncludeEdited
                        appliedCount += 1
                    End If

                Next

                If appliedCount = CustomHolesList.Count Then Exit For
            Next


        Else
            Dim appliedCount As Integer = 0


            For index As Integer = 0 To ObjHolesList.listPlatedHoles.Count - 1

                For iListItemInd As Integer = 0 To CustomHolesList.Count - 1
                    Dim editedName As String = ""
                    If CustomHolesList(iListItemInd).userDefinedName IsNot Nothing Then editedName = CustomHolesList(iListItemInd).userDefinedName
                    Dim bIncludeEdited As Boolean = CustomHolesList(iListItemInd).include
                    If ObjHolesList.listPlatedHoles(index).CircuitWorksFeatureName = CustomHolesList(iListItemInd).CircuitWorksFeatureName Then
                        ObjHolesList.listPlatedHoles(index).userDefinedName = editedName
                        ObjHolesList.listPlatedHoles(index).include = bIncludeEdited
                        appliedCount += 1
                    End If

                Next

                If appliedCount = CustomHolesList.Count Then Exit For
            Next

        End If
    End Sub
    Private Sub FillEditFeaturesGrid()
        'Get all of the features.
        Dim bShowEditFeaturesInstanceTable As Boolean = False
        Dim typeID As cwUDTDEF.clsBaseComponent.ComponentType
        Dim npthExists As Boolean = False
        Dim pthExists As Boolean = False

        ' The grid and its label are visible only on pages 4 and 5, and only when the tree has
        ' nodes. Otherwise both are hidden and nothing below runs.
        If (currentPage = 4 Or currentPage = 5) And atFeatures.Nodes.Count > 0 Then
            bShowEditFeaturesInstanceTable = True
        End If


        grdEditFeatureInstances.Visible = bShowEditFeaturesInstanceTable
        lblIndividualHolesTable.Visible = bShowEditFeaturesInstanceTable


        'Get thenodes that are selected. For each of the selected nodes, go through each of the subfeature (if any) and add to table.
        'Loop through each feature & the subfeatures (if any).
        If bShowEditFeaturesInstanceTable Then
            ' Only top-level nodes are read. Cell 1 gives the type and is stored as the dictionary
            ' value; cell 0 is the key. A name is skipped if it is already a key or a value.
            ' Nothing is removed here, so the dictionaries keep entries from earlier calls.
            For iNodeFeatureCount = 0 To atFeatures.Nodes.Count - 1
                'Add to table.
                typeID = FeatureTypeFromName(atFeatures.Nodes(iNodeFeatureCount).Cells(1).Text)

                Dim SWFeatureName As String = atFeatures.Nodes(iNodeFeatureCount).Cells(0).Text
                Dim cwFeatureCompName As String = atFeatures.Nodes(iNodeFeatureCount).Cells(1).Text

                If (typeID = cwUDTDEF.clsBaseComponent.ComponentType.NPTH) Then
                    If Not ObjNPTHDictionary.ContainsKey(SWFeatureName) And Not ObjNPTHDictionary.ContainsValue(SWFeatureName) Then
                        ObjNPTHDictionary.Add(SWFeatureName, cwFeatureCompName)
                    End If
                    npthExists = True
                ElseIf typeID = cwUDTDEF.clsBaseComponent.ComponentType.PTH Then

                    If Not ObjPTHDictionary.ContainsKey(SWFeatureName) And Not ObjPTHDictionary.ContainsValue(SWFeatureName) Then
                        ObjPTHDictionary.Add(SWFeatureName, cwFeatureCompName)

                    End If
                    pthExists = True

                End If
            Next iNodeFeatureCount
            ' Rows are cleared once here and refilled from index 0. Without this, rows from
            ' earlier calls would pile up.
            grdEditFeatureInstances.Rows.Clear()
            If npthExists Then


                'Change code so that it go thru the non-hole parameter change code only when 1 is missing from hole parameters 0152
                RaiseEvent GenerateNamesForHoleFeatures(ObjNPTHDictionary, ObjHolesList, False, True)

                'Check if hole parameters list is populated or i set with something?
                Dim bNonHoleParamTableIsInvalidated As Boolean = True
                ' The parameter list counts as still valid when it has at least as many holes as
                ' the current list and at least one current hole shares a name with it. One match
                ' is enough. Example: current holes A and B, parameter holes B, C and D: 3 is at
                ' least 2 and B matches, so nothing is rebuilt. If the current list is empty, the
                ' loop never runs and the parameter list is cleared.
                If ObjModifiedHoleParameterList.listNonPlatedHoles.Count >= ObjHolesList.listNonPlatedHoles.Count Then
                    For Each currentHole As cwUDTDEF.clsHolesInfo In ObjHolesList.listNonPlatedHoles
                        For Each parameterHole As cwUDTDEF.clsHolesInfo In ObjModifiedHoleParameterList.listNonPlatedHoles
                            If currentHole.CircuitWorksFeatureName = parameterHole.CircuitWorksFeatureName Then
                                bNonHoleParamTableIsInvalidated = False
                                Exit For
                            End If
                        Next
                        If Not bNonHoleParamTableIsInvalidated Then Exit For


                    Next


                End If

                If bNonHoleParamTableIsInvalidated Then
                    ' It is cleared before refilling so that index ind on the parameter list
                    ' points at the element just added from the same index of ObjHolesList.
                    If ObjModifiedHoleParameterList.listNonPlatedHoles.Count > 0 Then ObjModifiedHoleParameterList.listNonPlatedHoles.Clear()
                    For ind As Integer = 0 To ObjHolesList.listNonPlatedHoles.Count - 1
                        ObjModifiedHoleParameterList.listNonPlatedHoles.Add(ObjHolesList.listNonPlatedHoles(ind))
                        ObjModifiedHoleParameterList.listNonPlatedHoles(ind).AssociatedPart = "Board"
                        ObjModifiedHoleParameterList.listNonPlatedHoles(ind).HoleOwner = cwUDTDEF.clsHole.enmHoleOwner.Board
                        ObjModifiedHoleParameterList.listNonPlatedHoles(ind).HoleType = cwUDTDEF.clsHole.enmHoleType.NPTH
                    Next
                End If


                ' For each hole, a new info object gets the stored name and include flag under the
                ' key name plus "_NPTH", e.g. "Hole1_NPTH". AssignCustomChangesToHolesItem then
                ' lets an edit already in ObjModifiedHolesList override them. The merged values
                ' are copied back into ObjHolesList before the row is added.
                For index As Integer = 0 To ObjHolesList.listNonPlatedHoles.Count - 1
                    Dim bHoleAlreadyModified As Boolean = False
                    Dim bNameIsEdited As Boolean = False
                    Dim bIncludeEdited As Boolean = False
                    Dim ObjNonPTHNew = New cwUDTDEF.clsHolesInfo()
                    ObjNonPTHNew.SWFeatureName = ObjHolesList.listNonPlatedHoles(index).SWFeatureName
                    ObjNonPTHNew.CircuitWorksFeatureName = ObjHolesList.listNonPlatedHoles(index).CircuitWorksFeatureName
                    RaiseEvent GetCustomNameFromStorage(ObjNonPTHNew.CircuitWorksFeatureName & "_NPTH", ObjNonPTHNew.userDefinedName, bNameIsEdited)
                    RaiseEvent GetCheckBoxFromStorage(ObjNonPTHNew.CircuitWorksFeatureName & "_NPTH", ObjNonPTHNew.include, bIncludeEdited)
                    AssignCustomChangesToHolesItem(ObjModifiedHolesList.listNonPlatedHoles, ObjNonPTHNew)

                    ObjHolesList.listNonPlatedHoles(index).include = ObjNonPTHNew.include
                    ObjHolesList.listNonPlatedHoles(index).userDefinedName = ObjNonPTHNew.userDefinedName
                    For nptHoleIndex = 0 To ObjModifiedHolesList.listNonPlatedHoles.Count - 1
                        If ObjModifiedHolesList.listNonPlatedHoles.Item(nptHoleIndex).CircuitWorksFeatureName = ObjNonPTHNew.CircuitWorksFeatureName Then
                            bHoleAlreadyModified = True
                            Exit For
                        End If
                    Next
                    ' A hole is recorded as modified only when storage reported an edit and no
                    ' entry with that name exists yet, so repeated refreshes do not add
                    ' duplicates.
                    If (bNameIsEdited Or bIncludeEdited) And Not bHoleAlreadyModified Then
                        ObjModifiedHolesList.listNonPlatedHoles.Insert(ObjModifiedHolesList.listNonPlatedHoles.Count, ObjNonPTHNew)
                    End If
                    ' Row columns are, in order: include checkbox, SolidWorks feature name,
                    ' CircuitWorks feature name and user-defined name.
                    grdEditFeatureInstances.Rows.Insert(index, ObjHolesList.listNonPlatedHoles(index).include, ObjHolesList.listNonPlatedHoles(index).SWFeatureName, ObjHolesList.listNonPlatedHoles(index).CircuitWorksFeatureName, ObjHolesList.listNonPlatedHoles(index).userDefinedName)
                Next
            End If


            If pthExists Then

                ' The two flags are passed in the opposite order to the non-plated call above,
                ' which selects the plated holes.
                RaiseEvent GenerateNamesForHoleFeatures(ObjPTHDictionary, ObjHolesList, True, False)

                'Check if hole parameters list is populated or is set with something?
                Dim bPlatedHoleParamTableIsInvalidated As Boolean = True
                If ObjModifiedHoleParameterList.listPlatedHoles.Count >= ObjHolesList.listPlatedHoles.Count Then
                    For Each currentHole As cwUDTDEF.clsHolesInfo In ObjHolesList.listPlatedHoles
                        For Each parameterHole As cwUDTDEF.clsHolesInfo In ObjModifiedHoleParameterList.listPlatedHoles
                            If currentHole.CircuitWorksFeatureName = parameterHole.CircuitWorksFeatureName Then
                                bPlatedHoleParamTableIsInvalidated = False
                                Exit For
                            End If
                        Next
                        If Not bPlatedHoleParamTableIsInvalidated Then Exit For

                    Next


                End If

                If bPlatedHoleParamTableIsInvalidated Then
                    If ObjModifiedHoleParameterList.listPlatedHoles.Count > 0 Then ObjModifiedHoleParameterList.listPlatedHoles.Clear()
                    For ind As Integer = 0 To ObjHolesList.listPlatedHoles.Count - 1
                        ObjModifiedHoleParameterList.listPlatedHoles.Add(ObjHolesList.listPlatedHoles(ind))
                        ObjModifiedHoleParameterList.listPlatedHoles(ind).AssociatedPart = "Board"
                        ObjModifiedHoleParameterList.listPlatedHoles(ind).HoleOwner = cwUDTDEF.clsHole.enmHoleOwner.Board
                        ' Rebuilt plated entries get HoleType cwNone, whereas non-plated ones get
                        ' NPTH. Both get Board as part and owner.
                        ObjModifiedHoleParameterList.listPlatedHoles(ind).HoleType = cwUDTDEF.clsHole.enmHoleType.cwNone
                    Next

                End If

                For index As Integer = 0 To ObjHolesList.listPlatedHoles.Count - 1
                    Dim bHoleAlreadyModified As Boolean = False
                    Dim bNameIsEdited As Boolean = False
                    Dim bIncludeEdited As Boolean = False
                    Dim ObjPTHNew = New cwUDTDEF.clsHolesInfo()
                    ObjPTHNew.SWFeatureName = ObjHolesList.listPlatedHoles(index).SWFeatureName
                    ObjPTHNew.CircuitWorksFeatureName = ObjHolesList.listPlatedHoles(index).CircuitWorksFeatureName
                    ' Same merge as the non-plated loop, but with the key suffix "_PTH", so a
                    ' plated and a non-plated hole with the same name keep separate stored values.
                    RaiseEvent GetCustomNameFromStorage(ObjPTHNew.CircuitWorksFeatureName & "_PTH", ObjPTHNew.userDefinedName, bNameIsEdited)
                    RaiseEvent GetCheckBoxFromStorage(ObjPTHNew.CircuitWorksFeatureName & "_PTH", ObjPTHNew.include, bIncludeEdited)
                    AssignCustomChangesToHolesItem(ObjModifiedHolesList.listPlatedHoles, ObjPTHNew)
                    ObjHolesList.listPlatedHoles(index).include = ObjPTHNew.include
                    ObjHolesList.listPlatedHoles(index).userDefinedName = ObjPTHNew.userDefinedName
                    For pthHoleIndex = 0 To ObjModifiedHolesList.listPlatedHoles.Count - 1
                        If ObjModifiedHolesList.listPlatedHoles.Item(pthHoleIndex).CircuitWorksFeatureName = ObjPTHNew.CircuitWorksFeatureName Then
                            bHoleAlreadyModified = True
                            Exit For
                        End If
                    Next
                    If (bNameIsEdited Or bIncludeEdited) And Not bHoleAlreadyModified Then
                        ObjModifiedHolesList.listPlatedHoles.Insert(ObjModifiedHolesList.listPlatedHoles.Count, ObjPTHNew)
                    End If
                    ' Plated rows are inserted from index 0, so they appear before the non-plated
                    ' rows already in the grid. Example: 2 NPTH rows and then 1 PTH row give PTH
                    ' at row 0 and the NPTH rows at 1 and 2.
                    grdEditFeatureInstances.Rows.Insert(index, ObjHolesList.listPlatedHoles(index).include, ObjHolesList.listPlatedHoles(index).SWFeatureName, ObjHolesList.listPlatedHoles(index).CircuitWorksFeatureName, ObjHolesList.listPlatedHoles(index).userDefinedName)
                Next
            End If

            ' The click handler is called directly with a new plain Object as sender and fresh
            ' EventArgs, so the sender carries no reference to the grid.
            Call grdEditFeatureInstances_click(New Object(), New System.EventArgs())

        End If

    End Sub


    ''' <summary>
    ''' Index 2 has no case of its own. It falls to Case Else together with -1 (no selection) and
    ''' any index above 11, and all of these give MechanicalLayer1.
    ''' </summary>
    Private Function KeepoutTypeFromComboBox() As cwUDTDEF.clsBaseComponent.ComponentType
        'Gets the type of keepout based off the combo-box. This might be moved to the cwUDTDef of Components
        Select Case cboKeepoutType.SelectedIndex
            Case 0
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.Keepout_Layer
            Case 1
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.All_Top_Layers
            Case 3
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.All_Bottom_Layers
            Case 4
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.All_Mid_Layers
            Case 5
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.Top_Layer
            Case 6
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.Bottom_Layer
            Case 7
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.Mid_Layer
            Case 8
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.MechanicalLayer4
            Case 9
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.MechanicalLayer3
            Case 10
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.MechanicalLayer2
            Case 11
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.Board_Outline
            Case Else
                KeepoutTypeFromComboBox = cwUDTDEF.clsBaseComponent.ComponentType.MechanicalLayer1
        End Select
    End Function

    Private Sub chkAddtoLibrary_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAddtoLibrary.CheckedChanged
        ' The copy-file option can be changed only while the add-to-library box is checked.
        chkCopyFile.Enabled = chkAddtoLibrary.Checked
    End Sub
    Public Sub AddParentFeaturesToList(ByRef SWParentFeature As Object)
        Try
            ' DirectCast throws if the object is not a Feature. The outer Catch swallows that, and
            ' nothing is added. A parent count of 0 leaves the loop empty.
            Dim iParentCount As Integer = DirectCast(SWParentFeature, SolidWorks.Interop.sldworks.Feature).IGetParentCount
            Dim parentFeatures As Object = SWParentFeature.GetParents
            For parentIndex = 0 To iParentCount - 1
                Dim parentFeature As Object = parentFeatures(parentIndex)
                ' The stored type comes from GetTypeName2, while the Select below matches on
                ' GetTypeName.
                Dim parentTypeName As String = parentFeature.GetTypeName2
                Dim parentCompType As cwUDTDEF.clsBaseComponent.ComponentType = FeatureTypeFromName(parentTypeName)
                Select Case parentFeature.GetTypeName
                    ' Boss and extrusion parents are added with the type taken from GetTypeName2.
                    Case "Boss", "Extrusion"
                        AddFeatureToList(parentFeature, parentFeature.GetTypeName, parentCompType)
                    ' Cut, chamfer and fillet parents recompute the type from GetTypeName. They
                    ' are added only when their definition is simple fillet, chamfer or extrude
                    ' data. Errors in this branch are swallowed per parent, so the loop moves on
                    ' to the next parent.
                    Case "Cut", "Chamfer", "Fillet"
                        Try
                            Dim currFeat As SolidWorks.Interop.sldworks.Feature = DirectCast(parentFeature, SolidWorks.Interop.sldworks.Feature)
                            Dim swFeatureData As Object = currFeat.GetDefinition
                            parentCompType = FeatureTypeFromName(currFeat.GetTypeName)
                            If TypeOf (swFeatureData) Is SolidWorks.Interop.sldworks.SimpleFilletFeatureData2 Or TypeOf (swFeatureData) Is SolidWorks.Interop.sldworks.ChamferFeatureData2 Or TypeOf (swFeatureData) Is SolidWorks.Interop.sldworks.IExtrudeFeatureData2 Then
                                AddFeatureToList(parentFeature, parentFeature.GetTypeName, parentCompType)
                            End If

                        Catch
                        End Try
                End Select
            Next
        Catch
        End Try

    End Sub

End Class
