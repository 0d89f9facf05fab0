' Routes an object picked in the CAD model into the wizard's feature list according to the current
' wizard page, then refreshes the edit grid. Each accepted pick adds a node to atFeatures whose
' text is the feature name and whose second cell is an alias. Most branches also store the feature
' object in SWFeatures at the same index as its node, so the two stay aligned. The method relies
' on state held elsewhere in the class: currentPage, currentModelType, the SolidWorks application
' and model objects, objKeepoutMap and the saved selection filters. The remaining members answer
' cancel and awaiting-input queries and forward button and link clicks to the page navigation
' routines.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools
Imports cwUDTDEF
Imports cwOPTDEF
Imports DevComponents.DotNetBar

Partial Public Class ctlExportWizard
    Inherits System.Windows.Forms.UserControl

#Region "Variable Declarations"
#End Region

#Region "Properties"
#End Region

#Region "Functions"
    ''' <summary>
    ''' SWFeature is passed ByRef because on later pages a picked face is replaced by its owning
    ''' feature, and the caller sees that replacement. A type the current page does not accept shows
    ''' a bubble tooltip and leaves the list unchanged. The geometryType argument is not read here.
    ''' </summary>
    Public Sub AddFeatureToList(ByRef SWFeature As Object, ByVal featureType As String, ByVal geometryType As cwUDTDEF.clsBaseComponent.ComponentType)
        'This feature will draw the name of the feature and make sure that it only is adding appropriate feature names to the list.
        'First grab mouse location to know when and where to draw tooltips
        Dim mouseXPoint As Integer = System.Windows.Forms.Control.MousePosition.X
        ' The pointer position is read once at entry, so any tooltip appears where the pick
        ' happened. The 10 pixel Y offset places the bubble just below that point.
        Dim mouseYPoint As Integer = System.Windows.Forms.Control.MousePosition.Y + 10
        'Second, if not the first page, check and see if we need to find the Sketch feature from the face
        If currentPage > 2 Then 'We can assume that they had to have selected a feature to get to the next page
            If featureType = "Face" Then
                'We will need to find the sketch feature from the face object
                Try
                    SWFeature = SWFeature.GetFeature
                    featureType = SWFeature.GetTypeName
                Catch
                End Try
                'Exception occurs if not setup as a Freextruded sheet metal base flange if not checked later one
            End If
        End If
        Dim innerNode As DevComponents.AdvTree.Node
        'Third, based on the page we are on, add the feature and the type to the Edit Features list.
        Select Case currentPage
            Case 2 'Select Feature Page.  Should be asking the user to select the solid body
                ' For board and assembly models page 2 accepts only a face. Other model types
                ' accept only a coordinate system.
                If currentModelType = clsBaseComponent.ComponentType.ePWB Or currentModelType = clsBaseComponent.ComponentType.Assembly Then
                    If featureType = "Face" Then
                        'Since we are only working with the solid body we should only allow one.
                        If atFeatures.Nodes.Count = 1 Then atFeatures.Nodes.Clear()
                        ' The node text comes from a language string rather than the feature name,
                        ' and SWFeatures is not updated in this branch.
                        Dim rootNode As New DevComponents.AdvTree.Node(cwLanguage.clsLanguage.langStr(1748)) : rootNode.ImageIndex = 0
                        atFeatures.Nodes.Add(rootNode)
                        ' The node is already in the list when the orientation check runs. If the
                        ' check fails, an error box is shown and this method does not enable Back
                        ' or Next.
                        If GetSelectedFaceOrientation() Then
                            BackButtonEnabled(True) : NextButtonEnabled(True)
                            If alignmentPromptOnly Then lblSelectNext2.Text = cwLanguage.clsLanguage.langStr(1770)
                        Else
                            MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1390), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    Else
                        objSWApp.ShowBubbleTooltipAt2(mouseXPoint, mouseYPoint, _
                                                      0, "CircuitWorks", cwLanguage.clsLanguage.langStr(1905), 2, 0, _
                                                      "", 0, 0, "", "")
                    End If
                ElseIf featureType = "CoordSys" Then
                    ' The coordinate system replaces any previous pick. SWFeatures is shrunk to
                    ' one slot holding it, matching the single node, and the node's second cell
                    ' shows the configured UCS name.
                    rdFeature.Checked = True : rdSilhouette.Checked = False
                    If atFeatures.Nodes.Count = 1 Then atFeatures.Nodes.Clear()
                    Dim rootNode As New DevComponents.AdvTree.Node(SWFeature.Name) : rootNode.ImageIndex = 4
                    atFeatures.Nodes.Add(rootNode)
                    rootNode.Cells.Add(New DevComponents.AdvTree.Cell(cwOPTDEF.clsOptions.Instance.UCSName))
                    ReDim SWFeatures(0)
                    SWFeatures(0) = SWFeature
                    BackButtonEnabled(True) : NextButtonEnabled(True)
                Else
                    objSWApp.ShowBubbleTooltipAt2(mouseXPoint, mouseYPoint, _
                                                  0, "CircuitWorks", cwLanguage.clsLanguage.langStr(1906), 2, 0, _
                                                  "", 0, 0, "", "")
                End If
            ' For board models several features can build up in the list, and cut, chamfer,
            ' revolved cut and fillet features are accepted. Other model types accept only
            ' profile, extrusion, boss and base flange features, one at a time.
            Case 3 'Select Unfolded Features Page.
                'Allow multiselect of most of the features that can define an extruded shape
                If currentModelType = clsBaseComponent.ComponentType.ePWB And (featureType = "ProfileFeature" Or _
                    featureType = "Extrusion" Or featureType = "Boss" Or featureType = "SMBaseFlange" Or featureType = "Cut" Or _
                    featureType = "Chamfer" Or featureType = "RevCut" Or featureType = "Fillet") Then
                    Dim objThisFeature As SolidWorks.Interop.sldworks.Feature = Nothing
                    objThisFeature = CType(SWFeature, SolidWorks.Interop.sldworks.Feature)
                    Try
                        ' Only fillet, chamfer and extrude definitions have their parent features
                        ' passed to AddParentFeaturesToList, and this happens before the picked
                        ' feature is added. Any error from reading the definition is ignored, so
                        ' the pick still proceeds.
                        Dim objDefinition = objThisFeature.GetDefinition
                        If TypeOf objDefinition Is SolidWorks.Interop.sldworks.SimpleFilletFeatureData2 Or TypeOf objDefinition Is SolidWorks.Interop.sldworks.ChamferFeatureData2 Or TypeOf objDefinition Is SolidWorks.Interop.sldworks.IExtrudeFeatureData2 Then
                            AddParentFeaturesToList(objThisFeature)
                        End If
                    Catch
                    End Try
                    rdFeature.Checked = True : rdSilhouette.Checked = False
                    If currentModelType = clsBaseComponent.ComponentType.ePWB Then
                        'Prevent multiple features of same name being added to the list
                        For Each objFeat As DevComponents.AdvTree.Node In atFeatures.Nodes
                            If objFeat.Text = SWFeature.name Then
                                Exit Sub
                            End If
                        Next
                    End If

                    innerNode = New DevComponents.AdvTree.Node(SWFeature.Name)
                    ' Image indexes pick the node icon: 2 profile, 5 cut, 12 chamfer, 13 fillet,
                    ' and 1 for extrusion, boss, base flange and revolved cut.
                    If featureType = "ProfileFeature" Then
                        innerNode.ImageIndex = 2
                    ElseIf featureType = "Cut" Then
                        innerNode.ImageIndex = 5
                    ElseIf featureType = "Chamfer" Then
                        innerNode.ImageIndex = 12
                    ElseIf featureType = "Fillet" Then
                        innerNode.ImageIndex = 13
                    Else
                        innerNode.ImageIndex = 1
                    End If
                    atFeatures.Nodes.Add(innerNode)
                    ' The array is resized to the new node count, so the feature lands at the same
                    ' index as the node just added.
                    ReDim Preserve SWFeatures(atFeatures.Nodes.Count - 1)
                    SWFeatures(atFeatures.Nodes.Count - 1) = SWFeature
                    Dim aliasName As String
                    Dim featureName As String = clsOptions.Instance.GetCADFeatureName(currentModelType)
                    Dim defaultFeatureName As String

                    defaultFeatureName = SWFeature.Name

                    ' The alias keeps the feature's own name if it already contains the configured
                    ' name for this model type, compared without case. Otherwise the configured
                    ' name is used, with the node count appended once more than one node exists.
                    ' For example, with "BOARD" configured, "Boss-Extrude1" added as the third
                    ' node becomes "BOARD3", and "Board_Outline" is kept as it is.
                    If defaultFeatureName.ToUpper.Contains(featureName.ToUpper) Then
                        aliasName = defaultFeatureName

                    Else
                        aliasName = featureName
                        If atFeatures.Nodes.Count > 1 Then
                            aliasName = featureName & atFeatures.Nodes.Count
                        End If
                    End If
                    innerNode.Cells.Add(New DevComponents.AdvTree.Cell(aliasName))
                    BackButtonEnabled(True) : NextButtonEnabled(True)
                ElseIf featureType = "ProfileFeature" Or featureType = "Extrusion" Or featureType = "Boss" Or featureType = "SMBaseFlange" Then
                    rdFeature.Checked = True : rdSilhouette.Checked = False
                    ' For non-board models any single existing pick is replaced, so the list holds
                    ' at most one feature.
                    If atFeatures.Nodes.Count = 1 Then atFeatures.Nodes.Clear()
                    innerNode = New DevComponents.AdvTree.Node(SWFeature.Name)
                    If featureType = "ProfileFeature" Then
                        innerNode.ImageIndex = 2
                    ElseIf featureType = "Cut" Then
                        innerNode.ImageIndex = 5
                    Else
                        innerNode.ImageIndex = 1
                    End If
                    atFeatures.Nodes.Add(innerNode)
                    ReDim Preserve SWFeatures(atFeatures.Nodes.Count - 1)
                    SWFeatures(atFeatures.Nodes.Count - 1) = SWFeature
                    Dim aliasName As String
                    Dim featureName As String = clsOptions.Instance.GetCADFeatureName(currentModelType)
                    Dim defaultFeatureName As String


                    defaultFeatureName = SWFeature.Name
                    ' Same alias rule as the board branch. Because the list here holds one node at
                    ' most, the count suffix is not added.
                    If defaultFeatureName.ToUpper.Contains(featureName.ToUpper) Then
                        aliasName = defaultFeatureName
                    Else
                        aliasName = featureName
                        If atFeatures.Nodes.Count > 1 Then
                            aliasName = featureName & atFeatures.Nodes.Count
                        End If
                    End If
                    innerNode.Cells.Add(New DevComponents.AdvTree.Cell(aliasName))
                    BackButtonEnabled(True) : NextButtonEnabled(True)
                Else
                    objSWApp.ShowBubbleTooltipAt2(mouseXPoint, mouseYPoint, _
                                                  0, "CircuitWorks", cwLanguage.clsLanguage.langStr(1898), 2, 0, _
                                                  "", 0, 0, "", "")
                End If
            ' Pages 4 and 5 accept the same hole and pattern types and let picks accumulate. They
            ' differ only in which configured name the aliases use.
            Case 4, 5 'Select drill features or placed components page
                'Allow multiselect of most of the feature that can be used to define a hole, or components if they are being represented as holes.
                If featureType = "ProfileFeature" Or featureType = "Cut" Or featureType = "HoleWzd" Or _
                        featureType = "LPattern" Or featureType = "CirPattern" Or featureType = "SketchPattern" Or _
                        featureType = "CurvePattern" Or featureType = "TablePattern" Or featureType = "MirrorPattern" Or _
                        featureType = "SketchHole" Then
                    Dim IsSlot As Boolean = False
                    ' Event handlers decide whether the pick is a slot by setting IsSlot through
                    ' its ByRef argument. If no handler sets it, the pick counts as not a slot.
                    RaiseEvent IsSelectedObjectIsSlot(SWFeature, IsSlot)
                    Dim boardFeatureFound As Boolean = FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.ePWB, False, False)
                    'If a slot was selected but the model has no board feature, show an error
                    If IsSlot = True And Not boardFeatureFound = True Then

                        objSWApp.ShowBubbleTooltipAt2(mouseXPoint, mouseYPoint, _
                                               0, "CircuitWorks", cwLanguage.clsLanguage.langStr(2407), 2, 0, _
                                               "", 0, 0, "", "")

                        Exit Sub
                    End If

                    innerNode = New DevComponents.AdvTree.Node(SWFeature.Name)
                    ' Image indexes choose the icon for each hole or pattern type. Index 1 is the
                    ' fallback for any type not matched.
                    If featureType = "ProfileFeature" Then
                        innerNode.ImageIndex = 2
                    ElseIf featureType = "Cut" Then
                        innerNode.ImageIndex = 5
                    ElseIf featureType = "HoleWzd" Then
                        innerNode.ImageIndex = 6
                    ElseIf featureType = "LPattern" Then
                        innerNode.ImageIndex = 7
                    ElseIf featureType = "CirPattern" Then
                        innerNode.ImageIndex = 8
                    ElseIf featureType = "SketchPattern" Then
                        innerNode.ImageIndex = 9
                    ElseIf featureType = "CurvePattern" Then
                        innerNode.ImageIndex = 10
                    ElseIf featureType = "SketchHole" Then
                        innerNode.ImageIndex = 11
                    ElseIf featureType = "TablePattern" Then
                        innerNode.ImageIndex = 14
                    ElseIf featureType = "MirrorPattern" Then
                        innerNode.ImageIndex = 15
                    Else
                        innerNode.ImageIndex = 1
                    End If
                    ' Seed features are handled before the duplicate check, so this call also runs
                    ' for a feature that is already listed.
                    AddSeedPatternFeatureToList(SWFeature)

                    'Set preference for name based on current page in the wizard
                    Dim aliasName As String
                    Dim featureName As String
                    Dim defaultFeatureName As String

                    ' Duplicate names exit without adding a node and without refreshing the grid.
                    For Each objFeature As DevComponents.AdvTree.Node In atFeatures.Nodes
                        If objFeature.Text = SWFeature.name Then
                            Exit Sub
                        End If
                    Next

                    atFeatures.Nodes.Add(innerNode)
                    ReDim Preserve SWFeatures(atFeatures.Nodes.Count - 1)
                    SWFeatures(atFeatures.Nodes.Count - 1) = SWFeature
                    'Now let's build the rename commands.
                    defaultFeatureName = SWFeature.Name

                    ' Page 4 names the picks as holes, and page 5 as plated holes. Both
                    ' pages accept the same feature types.
                    If currentPage = 4 Then
                        featureName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.ePWBHole)
                    Else
                        featureName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.PTH)
                    End If

                    ' Same alias rule as page 3. For example, with "HOLE" configured, a cut named
                    ' "Cut-Extrude2" added as the second node becomes "HOLE2".
                    If defaultFeatureName.ToUpper.Contains(featureName.ToUpper) Then
                        aliasName = defaultFeatureName
                    Else
                        aliasName = featureName
                        If atFeatures.Nodes.Count > 1 Then
                            aliasName = featureName & atFeatures.Nodes.Count
                        End If
                    End If
                    innerNode.Cells.Add(New DevComponents.AdvTree.Cell(aliasName))
                    rdFeature.Checked = True : rdSilhouette.Checked = False
                Else
                    objSWApp.ShowBubbleTooltipAt2(mouseXPoint, mouseYPoint, _
                                                  0, "CircuitWorks", cwLanguage.clsLanguage.langStr(1899), 2, 0, _
                                                  "", 0, 0, "", "")
                End If
            ' Keepout picks accumulate. Each one sets the board side controls and the selected
            ' node, so the side shown belongs to the latest pick.
            Case 6 'Select Keepouts
                'Allow multiselect of most of the feature that can be used to define a keepout.
                If featureType = "ProfileFeature" Or featureType = "Extrusion" Or featureType = "Boss" Or featureType = "SMBaseFlange" Then
                    innerNode = New DevComponents.AdvTree.Node(SWFeature.Name)
                    If featureType = "ProfileFeature" Then
                        innerNode.ImageIndex = 2
                    Else
                        innerNode.ImageIndex = 1
                    End If
                    'Prevent multiple Feature of Same Name being Added.
                    Dim sFeatName As String = SWFeature.Name
                    ' The duplicate check runs before the node is added. A repeated name leaves
                    ' the list and the grid untouched.
                    For Each objFeature As DevComponents.AdvTree.Node In atFeatures.Nodes
                        If objFeature.Text = sFeatName Then
                            Exit Sub
                        End If
                    Next

                    atFeatures.Nodes.Add(innerNode)
                    ReDim Preserve SWFeatures(atFeatures.Nodes.Count - 1)
                    SWFeatures(atFeatures.Nodes.Count - 1) = SWFeature
                    ' The keepout type is read from the feature name first. If the name gives no
                    ' known type, the type selected in the combo box is used.
                    Dim keepoutType As clsBaseComponent.ComponentType = FeatureTypeFromName(SWFeature.name)
                    If keepoutType = clsBaseComponent.ComponentType.eUnknownType Then keepoutType = KeepoutTypeFromComboBox()

                    ' Only the listed keepout types show the board side controls. Any other type
                    ' hides them.
                    If keepoutType = clsBaseComponent.ComponentType.ePWBKeepoutComponent Or _
                        keepoutType = clsBaseComponent.ComponentType.ePWBKeepoutConductor Or _
                           keepoutType = clsBaseComponent.ComponentType.ePWBKeepoutViaHole Or _
                        keepoutType = clsBaseComponent.ComponentType.ePWBKeepoutRoutingConductor Or _
                        keepoutType = clsBaseComponent.ComponentType.ePWBKeepoutRoutingViahole Or _
                       keepoutType = clsBaseComponent.ComponentType.ePWBKeepoutBoardEdge Or _
                       keepoutType = clsBaseComponent.ComponentType.ePWBKeepoutChipRoutingChannel Or _
                       keepoutType = clsBaseComponent.ComponentType.ePWBKeepoutBoardGeometry Or _
                        keepoutType = clsBaseComponent.ComponentType.ePWBKeepoutBoardInsertGeometry Then
                        lblBoardSide.Visible = True : cboBoardSide.Visible = True
                    Else
                        lblBoardSide.Visible = False : cboBoardSide.Visible = False
                    End If
                    Dim featureName As String = clsOptions.Instance.GetCADFeatureName(keepoutType)

                    Dim nodeName As String = ""

                    'Set preference for name based on current page in the wizard
                    If SWFeature.Name.ToUpper.Contains(featureName.ToUpper) Then

                        innerNode.Cells.Add(New DevComponents.AdvTree.Cell(SWFeature.Name))
                        nodeName = SWFeature.Name
                    Else


                        nodeName = featureName & " " & SWFeature.Name
                        innerNode.Cells.Add(New DevComponents.AdvTree.Cell(nodeName))
                    End If

                    atFeatures.SelectedNode = innerNode
                    ' The side box is cleared to -1 first, so a side left over from the previous
                    ' pick is not shown. A side already stored in objKeepoutMap takes priority.
                    ' Otherwise the GetBoardSideofCurrKeepout event is asked for the side, and 0
                    ' is used if no handler changes it.
                    If lblBoardSide.Visible = True And cboBoardSide.Visible = True Then
                        'need to check and see if there is a feature in the keepout map, if not, it will pull the keepout map from the document.
                        cboBoardSide.SelectedIndex = -1

                        If objKeepoutMap.ContainsKey(nodeName) Then
                            'This should return a -1 if the keepout has not been mapped to a board side, otherwise the selection value.
                            cboBoardSide.SelectedIndex = objKeepoutMap.Item(nodeName)
                        Else
                            Dim BoardSide As Integer = 0
                            RaiseEvent GetBoardSideofCurrKeepout(nodeName, BoardSide)
                            cboBoardSide.SelectedIndex = BoardSide

                        End If

                    End If

                    rdFeature.Checked = True : rdSilhouette.Checked = False
                Else
                    objSWApp.ShowBubbleTooltipAt2(mouseXPoint, mouseYPoint, _
                                                  0, "CircuitWorks", cwLanguage.clsLanguage.langStr(1898), 2, 0, _
                                                  "", 0, 0, "", "")
                End If
            ' Page 1 takes no picks, and any page number not listed here also falls through
            ' without changes. The grid is still refreshed.
            Case 1 'Do not select features on this page.
        End Select
        ' The edit grid is rebuilt after every path that did not exit early, including rejected
        ' picks.
        FillEditFeaturesGrid()
    End Sub

#End Region

    ''' <summary>
    ''' Turns off the face selection filter, reapplies the filters held in curSelFilters, and always
    ''' answers False.
    ''' </summary>
    Public Function RequestCancel() As Boolean
        objSWApp.SetSelectionFilter(faceSelFilter, False)
        objSWApp.SetSelectionFilters(curSelFilters, True)

        Return False
    End Function

    ''' <summary>
    ''' Returns False once the user has cancelled or the wizard reaches page 9. On page 9 with a UCS
    ''' part or UCS assembly it also sets userCancelled, so later calls return False through the
    ''' first branch. Every other case returns True.
    ''' </summary>
    Public Function IsAwaitingInput() As Boolean
        Dim returnValue As Boolean
        If userCancelled Then
            returnValue = False
        ElseIf currentPage = 9 Then
            If currentModelType = clsBaseComponent.ComponentType.eUCS_Part Or currentModelType = clsBaseComponent.ComponentType.eUCS_Assembly Then
                'Disable the object.
                userCancelled = True
            End If
            returnValue = False
        Else
            returnValue = True

        End If
        Return returnValue
    End Function

#Region "Page Navigation Page Controls and functions"
    ''' <summary>
    ''' Each picture button and its matching link label call the same routine, so clicking either
    ''' one has the same effect.
    ''' </summary>
    Private Sub picNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picNext.Click
        NextPage()
    End Sub

    Private Sub picBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picBack.Click
        PreviousPage()
    End Sub

    Private Sub lblBack_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblBack.LinkClicked
        PreviousPage()
    End Sub

    Private Sub lblNext_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblNext.LinkClicked
        NextPage()
    End Sub

    ''' <summary>
    ''' Both start-over controls call StartOver, so they behave the same.
    ''' </summary>
    Private Sub lblStartOver_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblStartOver.LinkClicked
        StartOver()
    End Sub

    Private Sub picStartOver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picStartOver.Click
        StartOver()
    End Sub

    ''' <summary>
    ''' Both cancel controls call CancelProcess, so they behave the same.
    ''' </summary>
    Private Sub lblCancel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblCancel.LinkClicked
        CancelProcess()
    End Sub

    Private Sub picCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picCancel.Click
        CancelProcess()
    End Sub

    ''' <summary>
    ''' Both finish controls call DirectFinish, so they behave the same.
    ''' </summary>
    Private Sub lblFinish1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblFinish1.LinkClicked
        DirectFinish()
    End Sub

    Private Sub picFinish1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picFinish1.Click
        DirectFinish()
    End Sub

#End Region 'Buttonframe

End Class
