' Redraws the export wizard for one numbered page, 1 through 10. It shows, hides, relabels and
' resizes the shared controls, then runs whatever model search or library check that page needs.
' The page is stored in currentPage, and its branch sets the step list, the progress pictures, the
' tab, the option panel, the feature list and the Back, Next and Start Over buttons. A page that
' does not apply to the current model type calls NextPage or PreviousPage, chosen by clickedNext,
' so the wizard keeps moving in the user's direction. State set on one page is read on later ones:
' currentModelType, firstPageShown for page 3's Back button, the selection filters switched on
' page 2 and restored on page 3, and the names and height from page 7 that page 8 compares with
' the library.
Imports System.IO
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools

Imports cwUDTDEF.clsBaseComponent.ComponentType
Imports cwUDTTreeCtl
Imports cwOPTDEF
Imports cwUDTDEF
Imports System.ComponentModel

Imports System.Runtime.InteropServices
Imports cwLanguage
Imports SolidWorks.Interop.SWRoutingLib


Partial Public Class ctlExportWizard
    Inherits System.Windows.Forms.UserControl

    'update the wizard gui for the given page
    Public Sub ShowPage(ByVal pageToShow As Byte, ByVal clickedNext As Boolean)
        ' Stored before anything else, because the Select below branches on it and it must already
        ' hold this page when a branch moves on through NextPage or PreviousPage from inside this
        ' call.
        currentPage = pageToShow
        'clear features list
        atFeatures.Nodes.Clear()

        ' Every page change clears userCancelled, so a cancel flag from an earlier page does not
        ' carry into this one.
        userCancelled = False

        Select Case currentPage
            ' Page 1 resets the whole step list to a single bold heading and hides every progress
            ' picture. An assembly does not stop here but calls NextPage at once, while a part
            ' stays to choose its top-level type.
            Case 1
                lblHoleOwner.Visible = False : cboHoleOwner.Visible = False
                lblHoleType.Visible = False : cboHoleType.Visible = False
                lblHoleAssociatedPart.Visible = False : cboHoleAssociatedPart.Visible = False
                ' Only lblBoardList1 carries text on this page. The other six are blanked so that
                ' step names from a later page do not linger when the user comes back here.
                lblBoardList1.Text = clsLanguage.langStr(1728) : lblBoardList2.Text = ""
                lblBoardList3.Text = "" : lblBoardList4.Text = ""
                lblBoardList5.Text = "" : lblBoardList6.Text = "" : lblBoardList7.Text = ""
                ' Each New Font copies the label's current font with only the style changed. The
                ' step being shown is bold and the rest are regular. Later pages restyle only the
                ' two or three labels around the current step, so this page is the one that resets
                ' them all.
                lblBoardList1.Font = New Font(lblBoardList1.Font, FontStyle.Bold)
                lblBoardList2.Font = New Font(lblBoardList2.Font, FontStyle.Regular)
                lblBoardList3.Font = New Font(lblBoardList3.Font, FontStyle.Regular)
                lblBoardList4.Font = New Font(lblBoardList4.Font, FontStyle.Regular)
                lblBoardList5.Font = New Font(lblBoardList5.Font, FontStyle.Regular)
                lblBoardList6.Font = New Font(lblBoardList6.Font, FontStyle.Regular)
                lblBoardList7.Font = New Font(lblBoardList7.Font, FontStyle.Regular)
                lblBoardList1.Enabled = True : lblBoardList2.Enabled = True
                lblBoardList3.Enabled = True : lblBoardList4.Enabled = True
                lblBoardList5.Enabled = True : lblBoardList6.Enabled = True
                lblBoardList7.Enabled = True
                pic1.Visible = False : pic2.Visible = False
                pic3.Visible = False : pic4.Visible = False : pic5.Visible = False
                pic6.Visible = False
                lblIndividualHolesTable.Visible = False : lblSWFeatureTable.Visible = False
                ' Page 9 hides lblFinish1 and picFinish1, and pages 1 and 8 show them again, so
                ' stepping back from the last page restores them.
                lblFinish1.Visible = True : picFinish1.Visible = True

                'set the basic guilde size
                panelGuilde.Height = 30 : ctlTabControl.Top = 36 : ctlTabControl.Height = Me.Height - 94

                'set the next button to the Next Text
                lblNext.Text = clsLanguage.langStr(1258)

                ' GetType here is the SolidWorks document type, not the .NET type. For an
                ' assembly, lightweight components are resolved before any page searches the
                ' model, and the page is then left through NextPage without touching the buttons.
                If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                    currentModelType = cwUDTDEF.clsBaseComponent.ComponentType.Assembly
                    ' The call is late-bound through CObj, so the method is looked up on the live
                    ' document object at run time. False is passed for its warn-user argument, so
                    ' no prompt interrupts the wizard.
                    CObj(objSWModel).ResolveAllLightWeightComponents(False)
                    NextPage()
                Else
                    ' For a part, the type tab (index 0) is shown so the user can pick Board,
                    ' Electrical or Mechanical before going on.
                    ctlTabControl.SelectedTabIndex = 0

                    'perform a check to set the proper radio button
                    If rdBoard.Checked = False And rdElectrical.Checked = False And rdMechanical.Checked = False Then
                        'attempt to select the top level type button based on the model features
                        If FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.Board, False, False) Then
                            ' A default is chosen only when no radio is checked, so a choice made
                            ' earlier survives a return to page 1. Board is tried before
                            ' electrical hardware, so a part that matches both searches opens on
                            ' Board.
                            rdBoard.Checked = True
                        ElseIf FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.ElectricalHardware, False, False) Then
                            rdElectrical.Checked = True
                        Else
                            ' The wizard's feature search knows no board or hardware feature yet,
                            ' so every part opens on Board.
                            rdBoard.Checked = True
                        End If
                    End If

                    ' For a part, page 1 is the first step: Next is on, Back and Start Over are
                    ' off, and firstPageShown = 1 tells page 3 that an earlier page exists.
                    NextButtonEnabled(True)
                    BackButtonEnabled(False)
                    StartOverButtonEnabled(False)
                    firstPageShown = 1
                End If

            ' Page 2 splits by model type. An assembly is asked for its board face and alignment.
            ' Any other model lists the features already found in it and shows the option panel.
            Case 2
                lblHoleOwner.Visible = False : cboHoleOwner.Visible = False
                lblHoleType.Visible = False : cboHoleType.Visible = False
                lblHoleAssociatedPart.Visible = False : cboHoleAssociatedPart.Visible = False
                lblBoardList1.Enabled = True : lblBoardList2.Enabled = True
                lblBoardList1.Font = New Font(lblBoardList1.Font, FontStyle.Bold)
                lblBoardList2.Font = New Font(lblBoardList2.Font, FontStyle.Regular)
                pic1.Visible = False : pic2.Visible = False
                pic3.Visible = False : pic4.Visible = False : pic5.Visible = False
                pic6.Visible = False
                lblIndividualHolesTable.Visible = False : lblSWFeatureTable.Visible = False
                ' Start Over is available from page 2 on, and page 1 turns it off again.
                StartOverButtonEnabled(True)

                ' The assembly step list has seven entries: list1 is page 2, list2 page 3, list3
                ' page 4, list4 page 5, list5 page 6, list6 page 8 and list7 page 9. The part list
                ' in the Else has five: list1 page 2, list2 page 3, list3 page 7, list4 page 8 and
                ' list5 page 9. The bold label on each page follows this mapping.
                If currentModelType = cwUDTDEF.clsBaseComponent.ComponentType.Assembly Then
                    lblBoardList1.Text = clsLanguage.langStr(1729)
                    lblBoardList2.Text = clsLanguage.langStr(1754)
                    lblBoardList3.Text = clsLanguage.langStr(1757)
                    lblBoardList4.Text = clsLanguage.langStr(1759)
                    lblBoardList5.Text = clsLanguage.langStr(1761)
                    lblBoardList6.Text = clsLanguage.langStr(1776)
                    lblBoardList7.Text = clsLanguage.langStr(1763)

                    'set the basic guilde size
                    panelGuilde.Height = 140 : ctlTabControl.Top = 146 : ctlTabControl.Height = Me.Height - 210
                    ctlTabControl.SelectedTabIndex = 1
                    optPanel.Visible = False
                    atFeaturesEnabled = True
                    lblBodyText.Text = clsLanguage.langStr(1736)
                    atFeatures.Columns(0).Text = clsLanguage.langStr(1912) & ":"
                    ' For an assembly the list shows a single column without grid lines, and the
                    ' instance edit grid is hidden.
                    atFeatures.Columns(1).Visible = False : grdEditFeatureInstances.Visible = False
                    atFeatures.GridColumnLines = False
                    panelListview.Top = 100 : atFeatures.Height = 50
                    lblKeepout.Visible = False : cboKeepoutType.Visible = False
                    lblBoardSide.Visible = False : cboBoardSide.Visible = False
                    BackButtonEnabled(True)
                    ' Records page 2 as the first page shown. Page 3 reads this to keep Back
                    ' enabled.
                    firstPageShown = 2

                    ' When the wizard is only asking for alignment, Next carries the same text
                    ' that page 9 gives it. The label is moved so its right edge sits 3 pixels
                    ' left of picNext: with picNext.Left = 200 and a label 50 wide, Left becomes
                    ' 200 - 50 - 3 = 147.
                    If alignmentPromptOnly Then
                        lblNext.Text = clsLanguage.langStr(1763)
                        lblNext.Left = (picNext.Left - (lblNext.Right - lblNext.Left)) - 3
                    Else
                        lblNext.Text = clsLanguage.langStr(1258)
                    End If

                    'set a selected assembly face as a board
                    Dim faceWasSelected As Boolean = False
                    Dim face As Face2
                    Try
                        ' Looks up the face stored under the entity name TopFace. Any exception
                        ' from this late-bound call leaves face Nothing, and the page then carries
                        ' on as if no face had been named.
                        face = CObj(objSWModel).GetEntityByName("TopFace", swSelectType_e.swSelFACES)
                    Catch ex As Exception
                        face = Nothing
                    End Try
                    ' A found face is added to the model's current selection, and
                    ' BoardFaceSelected is raised. faceWasSelected then stops the alignment
                    ' placeholder node below from being added.
                    If Not IsNothing(face) Then
                        Dim swSelMgr As SelectionMgr = objSWModel.SelectionManager
                        If Not IsNothing(swSelMgr) Then
                            Dim selData As SelectData = swSelMgr.CreateSelectData
                            swSelMgr.AddSelectionListObject(face, selData)
                            faceWasSelected = True

                            RaiseEvent BoardFaceSelected()
                        End If
                    End If


                    ' With no alignment yet, the view is set to isometric and zoomed to fit, the
                    ' saved filters in curSelFilters are switched off and only the face filter is
                    ' switched on so the user can pick a face. Next stays off. Page 3 reverses
                    ' both filter calls.
                    currentModelAlignment = GetCurrentAssyAlignment()
                    If currentModelAlignment = clsComponent.ComponentAlignment.NoAlignment Then
                        objSWModel.ShowNamedView2("*Isometric", -1)
                        objSWModel.ViewZoomtofit2()
                        objSWApp.SetSelectionFilters(curSelFilters, False)
                        objSWApp.SetSelectionFilter(faceSelFilter, True)
                        NextButtonEnabled(False)
                    Else
                        'set a selected assembly face as a board
                        If faceWasSelected = False Then
                            ' With an alignment and no named face, the list shows one node that
                            ' names the aligned side. Bottom and inverted bottom share one text,
                            ' sidewall and inverted sidewall share another, and every other
                            ' alignment gets the third. ImageIndex 3 chooses the node's icon from
                            ' the tree's image set.
                            atFeatures.Nodes.Clear()
                            Dim boardSideText As String
                            If currentModelAlignment = clsComponent.ComponentAlignment.AlignedToBottomFace Or _
                                    currentModelAlignment = clsComponent.ComponentAlignment.InvertAlignedToBottomFace Then
                                boardSideText = clsLanguage.langStr(1914)
                            ElseIf currentModelAlignment = clsComponent.ComponentAlignment.AlignedToSidewallFace Or _
                                    currentModelAlignment = clsComponent.ComponentAlignment.InvertAlignedToSidewallFace Then
                                boardSideText = clsLanguage.langStr(1915)
                            Else
                                boardSideText = clsLanguage.langStr(1913)
                            End If
                            Dim CWFeatureNode As New DevComponents.AdvTree.Node(boardSideText)
                            CWFeatureNode.ImageIndex = 3
                            atFeatures.Nodes.Add(CWFeatureNode)
                        End If
                        NextButtonEnabled(True)
                    End If
                Else
                    ' For a part, five steps are listed, the option panel is shown with the CWX
                    ' radio enabled, and the list gains a second column with grid lines.
                    lblBoardList1.Text = clsLanguage.langStr(1749)
                    lblBoardList2.Text = clsLanguage.langStr(1752)
                    lblBoardList3.Text = clsLanguage.langStr(1730)
                    lblBoardList4.Text = clsLanguage.langStr(1731)
                    lblBoardList5.Text = clsLanguage.langStr(1763)
                    lblBoardList6.Text = "" : lblBoardList7.Text = ""

                    'set the basic guilde size
                    panelGuilde.Height = 102 : ctlTabControl.Top = 108 : ctlTabControl.Height = Me.Height - 172
                    ctlTabControl.SelectedTabIndex = 1
                    atFeaturesEnabled = True
                    grdEditFeatureInstances.Visible = False
                    optPanel.Visible = True : optPanel.Top = 105 : optPanel.Height = 80
                    panelListview.Top = 210
                    rdCreateCWX.Enabled = True : rdCreateCWX.Visible = True
                    rdSilhouette.Text = clsLanguage.langStr(1787)
                    rdFeature.Text = clsLanguage.langStr(1788)
                    lblBodyText.Text = clsLanguage.langStr(1750)
                    atFeatures.Columns(0).Text = clsLanguage.langStr(1751)
                    atFeatures.Columns(1).Visible = True : atFeatures.GridColumnLines = True
                    atFeatures.Height = 75
                    lblKeepout.Visible = False : cboKeepoutType.Visible = False
                    lblBoardSide.Visible = False : cboBoardSide.Visible = False
                    firstPageShown = 2
                    ' This search uses NoComponent with both flags True, unlike the typed searches
                    ' on later pages, and its Boolean result is not used here.
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.NoComponent, True, True)
                End If

            ' Page 3 restores the selection filters and searches the model for features of
            ' currentModelType, for parts and assemblies alike.
            Case 3
                lblHoleOwner.Visible = False : cboHoleOwner.Visible = False
                lblHoleType.Visible = False : cboHoleType.Visible = False
                lblHoleAssociatedPart.Visible = False : cboHoleAssociatedPart.Visible = False
                lblBoardList1.Enabled = False : lblBoardList2.Enabled = True
                lblBoardList3.Enabled = True
                lblBoardList1.Font = New Font(lblBoardList1.Font, FontStyle.Regular)
                lblBoardList2.Font = New Font(lblBoardList2.Font, FontStyle.Bold)
                lblBoardList3.Font = New Font(lblBoardList3.Font, FontStyle.Regular)
                pic1.Visible = True : pic2.Visible = False
                pic3.Visible = False : pic4.Visible = False : pic5.Visible = False
                pic6.Visible = False
                lblIndividualHolesTable.Visible = False : lblSWFeatureTable.Visible = False
                ' Undoes page 2's filter change in the opposite order: the face filter is turned
                ' off, then the saved filters are turned back on.
                objSWApp.SetSelectionFilter(faceSelFilter, False)
                objSWApp.SetSelectionFilters(curSelFilters, True)
                ctlTabControl.SelectedTabIndex = 1
                NextButtonEnabled(True)
                optPanel.Top = 90 : optPanel.Height = 58
                panelListview.Top = 185
                ' The CWX option is hidden from page 3 on. Page 2's part branch is the only place
                ' in this method that turns it back on.
                rdCreateCWX.Enabled = False : rdCreateCWX.Visible = False
                rdSilhouette.Text = clsLanguage.langStr(1737)
                rdFeature.Text = clsLanguage.langStr(1738) & ":"
                optPanel.Visible = True

                ' Boards and electrical hardware get one body text, and assemblies and every other
                ' type get the other.
                Select Case currentModelType
                    Case clsBaseComponent.ComponentType.Board, clsBaseComponent.ComponentType.ElectricalHardware
                        lblBodyText.Text = clsLanguage.langStr(1753)
                    Case Else
                        lblBodyText.Text = clsLanguage.langStr(1755)
                End Select
                atFeatures.Columns(0).Text = clsLanguage.langStr(1756)
                atFeatures.Columns(1).Visible = True : atFeatures.GridColumnLines = True
                atFeatures.Height = 100 : grdEditFeatureInstances.Visible = False
                lblKeepout.Visible = False : cboKeepoutType.Visible = False
                lblBoardSide.Visible = False : cboBoardSide.Visible = False
                ' If any feature of the current type is found, the feature radio is checked and
                ' the list enabled. If none is found, the page falls back to the silhouette radio
                ' with the list disabled.
                If FindCircuitWorksFeaturesInComponent(objSWModel, currentModelType, False, True) Then
                    rdSilhouette.Checked = False : rdFeature.Checked = True : atFeaturesEnabled = True
                Else
                    rdSilhouette.Checked = True : rdFeature.Checked = False : atFeaturesEnabled = False
                End If

                ' firstPageShown is still 0 only when neither page 1's part branch nor page 2 has
                ' set it. In that case there is no earlier page to return to, so Back is disabled.
                If firstPageShown = 0 Then
                    BackButtonEnabled(False)
                Else
                    BackButtonEnabled(True)
                End If

                ' Both hole dictionaries are emptied here, before pages 4 and 5 search the model
                ' for holes.
                ObjNPTHDictionary.Clear()
                ObjPTHDictionary.Clear()

            ' Page 4 searches an assembly for electrical holes and shows the hole owner, type and
            ' associated-part pickers. Any other model type skips it.
            Case 4
                lblHoleOwner.Visible = True : cboHoleOwner.Visible = True
                lblHoleType.Visible = True : cboHoleType.Visible = True
                lblHoleAssociatedPart.Visible = True : cboHoleAssociatedPart.Visible = True
                lblBoardList2.Enabled = False : lblBoardList3.Enabled = True
                lblBoardList4.Enabled = True
                lblBoardList2.Font = New Font(lblBoardList2.Font, FontStyle.Regular)
                lblBoardList3.Font = New Font(lblBoardList3.Font, FontStyle.Bold)
                lblBoardList4.Font = New Font(lblBoardList4.Font, FontStyle.Regular)
                pic1.Visible = True : pic2.Visible = True
                pic3.Visible = False : pic4.Visible = False : pic5.Visible = False
                pic6.Visible = False
                If currentModelType = clsBaseComponent.ComponentType.Assembly Then
                    'select the ListView Tab and disable the Next Button
                    ctlTabControl.SelectedTabIndex = 1
                    ' While the search runs, Back and Next are off, UnblockUI is cleared and the
                    ' wait cursor is shown. Next, UnblockUI and the cursor are restored after
                    ' FillEditFeaturesGrid.
                    BackButtonEnabled(True) : NextButtonEnabled(False)
                    UnblockUI = False
                    Cursor.Current = Cursors.WaitCursor
                    optPanel.Visible = False : lblBodyText.Text = clsLanguage.langStr(1758)
                    atFeatures.Columns(0).Text = clsLanguage.langStr(1756)
                    atFeatures.Columns(1).Visible = True
                    lblKeepout.Visible = False : cboKeepoutType.Visible = False
                    lblBoardSide.Visible = False : cboBoardSide.Visible = False
                    atFeatures.Height = 120 : panelListview.Top = 120
                    lblSWFeatureTable.Top = 100
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.ElectricalHoles, False, True)

                Else
                    ' The lines after this If still run once NextPage or PreviousPage returns, so
                    ' any change to them also affects the pages reached by skipping.
                    If clickedNext Then NextPage() Else PreviousPage()
                End If
                lblSWFeatureTable.Visible = True : FillEditFeaturesGrid()

                UnblockUI = True
                NextButtonEnabled(True)
                Cursor.Current = Cursors.Default

                'holes of the component have been stored in the object dictionaries, Clear the object dictionaries
                'to avoid any overwrites in future selection of hole counts
                ObjPTHDictionary.Clear()

            ' Page 5 repeats page 4's pattern for mounting holes on an assembly. Unlike page 4, it
            ' empties neither dictionary afterwards.
            Case 5
                lblHoleOwner.Visible = True : cboHoleOwner.Visible = True
                lblHoleType.Visible = True : cboHoleType.Visible = True
                lblHoleAssociatedPart.Visible = True : cboHoleAssociatedPart.Visible = True
                lblBoardList3.Enabled = False : lblBoardList4.Enabled = True
                lblBoardList5.Enabled = True
                lblBoardList3.Font = New Font(lblBoardList3.Font, FontStyle.Regular)
                lblBoardList4.Font = New Font(lblBoardList4.Font, FontStyle.Bold)
                lblBoardList5.Font = New Font(lblBoardList5.Font, FontStyle.Regular)
                pic1.Visible = True : pic2.Visible = True
                pic3.Visible = True : pic4.Visible = False : pic5.Visible = False
                pic6.Visible = False

                If currentModelType = clsBaseComponent.ComponentType.Assembly Then
                    'select the ListView Tab and disable the Next Button
                    ctlTabControl.SelectedTabIndex = 1
                    BackButtonEnabled(True) : NextButtonEnabled(False)
                    UnblockUI = False
                    Cursor.Current = Cursors.WaitCursor
                    optPanel.Visible = False : lblBodyText.Text = clsLanguage.langStr(1760)
                    atFeatures.Columns(0).Text = clsLanguage.langStr(1756) : atFeatures.Columns(1).Visible = True
                    atFeatures.Height = 120 : panelListview.Top = 120
                    lblKeepout.Visible = False : cboKeepoutType.Visible = False
                    lblBoardSide.Visible = False : cboBoardSide.Visible = False
                    lblSWFeatureTable.Top = 100
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.MountingHoles, False, True)
                Else
                    ' As on page 4, the table label, grid fill, UnblockUI and Next steps below
                    ' also run after a skip has returned.
                    If clickedNext Then NextPage() Else PreviousPage()
                End If
                lblSWFeatureTable.Visible = True
                FillEditFeaturesGrid()

                UnblockUI = True
                NextButtonEnabled(True)
                Cursor.Current = Cursors.Default
            ' Page 6 runs twelve typed searches on an assembly, one for each routed feature kind,
            ' and shows the keepout picker. Next is enabled at once, unlike pages 4 and 5, because
            ' no wait state is set here.
            Case 6 'all component features
                lblHoleOwner.Visible = False : cboHoleOwner.Visible = False
                lblHoleType.Visible = False : cboHoleType.Visible = False
                lblHoleAssociatedPart.Visible = False : cboHoleAssociatedPart.Visible = False
                lblBoardList4.Enabled = False : lblBoardList5.Enabled = True
                lblBoardList6.Enabled = True
                lblBoardList4.Font = New Font(lblBoardList4.Font, FontStyle.Regular)
                lblBoardList5.Font = New Font(lblBoardList5.Font, FontStyle.Bold)
                lblBoardList6.Font = New Font(lblBoardList6.Font, FontStyle.Regular)
                pic1.Visible = True : pic2.Visible = True
                pic3.Visible = True : pic4.Visible = True : pic5.Visible = False
                pic6.Visible = False
                lblIndividualHolesTable.Visible = False : lblSWFeatureTable.Visible = False

                If currentModelType = clsBaseComponent.ComponentType.Assembly Then
                    'select the ListView Tab and enable the Next Button
                    ctlTabControl.SelectedTabIndex = 1
                    BackButtonEnabled(True) : NextButtonEnabled(True)
                    optPanel.Visible = False : lblBodyText.Text = clsLanguage.langStr(1762)
                    atFeatures.Columns(0).Text = clsLanguage.langStr(1756) : atFeatures.Columns(1).Visible = True
                    lblKeepout.Visible = True : cboKeepoutType.Visible = True
                    lblBoardSide.Visible = False : cboBoardSide.Visible = False
                    atFeatures.Height = 100 : panelListview.Top = 130
                    grdEditFeatureInstances.Visible = False

                    ' The searches run one after another in this order, and their Boolean results
                    ' are not used.
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedConnector, False, True)
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedClearance, False, True)
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedCopper, False, True)
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedExtendedPad, False, True)
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedFill, False, True)
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedKeepout, False, True)
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedGroundFill, False, True)
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedCutoutActive, False, True)
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedCutoutInactive, False, True)
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedPlaneActive, False, True)
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedPlaneInactive, False, True)
                    FindCircuitWorksFeaturesInComponent(objSWModel, clsBaseComponent.ComponentType.RoutedCoincidentGeometry, False, True)

                Else
                    If clickedNext Then NextPage() Else PreviousPage()
                End If

            ' Page 7 is only for boards and electrical hardware. It fills the package name, part
            ' number and height on tab 2 from the model's custom properties, falling back to
            ' pieces of the file title. Every other type skips it.
            Case 7
                lblHoleOwner.Visible = False : cboHoleOwner.Visible = False
                lblHoleType.Visible = False : cboHoleType.Visible = False
                lblHoleAssociatedPart.Visible = False : cboHoleAssociatedPart.Visible = False
                If currentModelType = ElectricalHardware Or currentModelType = Board Then
                    lblBoardList2.Enabled = False : lblBoardList3.Enabled = True
                    lblBoardList4.Enabled = True : lblBoardList5.Enabled = True
                    lblBoardList2.Font = New Font(lblBoardList2.Font, FontStyle.Regular)
                    lblBoardList3.Font = New Font(lblBoardList3.Font, FontStyle.Bold)
                    lblBoardList4.Font = New Font(lblBoardList4.Font, FontStyle.Regular)
                    lblBoardList5.Font = New Font(lblBoardList5.Font, FontStyle.Regular)
                    pic1.Visible = True : pic2.Visible = True
                    pic3.Visible = False : pic4.Visible = False : pic5.Visible = False
                    pic6.Visible = False
                    lblIndividualHolesTable.Visible = False : lblSWFeatureTable.Visible = False
                    ctlTabControl.SelectedTabIndex = 2 : BackButtonEnabled(True) : NextButtonEnabled(True)

                    If Not (objSWModel Is Nothing) Then
                        ' CustomInfo2 with an empty configuration name reads the document-level
                        ' property. An empty result is treated below as not set.
                        Dim packageName As String = objSWModel.CustomInfo2("", "CW_Name")
                        Dim number As String = objSWModel.CustomInfo2("", "CW_Number")
                        Dim compheight As String = objSWModel.CustomInfo2("", clsOptions.Instance.PropCompHeight)
                        Dim packageHeight As Double
                        ' The height text converts implicitly to Double. Empty means 0, and text
                        ' that is not a number raises InvalidCastException here.
                        If compheight = "" Then
                            packageHeight = 0.0#
                        Else
                            packageHeight = compheight
                        End If

                        ' The title is upper-cased before the extension is removed, so a
                        ' lower-case ".sldprt" is stripped too. For example, "res_0805.sldprt"
                        ' becomes "RES_0805".
                        Dim searchString As String = objSWModel.GetTitle.ToUpper
                        'remove the ".SLDPRT" extension
                        searchString = searchString.Replace(".SLDPRT", "")

                        Dim titleparts() As String
                        ' NameDelimiter 1 splits on a dash, 2 splits on a space, and any other
                        ' value splits on an underscore. With the default, "RES_0805" gives
                        ' {"RES", "0805"}.
                        Select Case clsOptions.Instance.NameDelimiter
                            Case 1
                                titleparts = Split(searchString, "-")
                            Case 2
                                titleparts = Split(searchString, " ")
                            Case Else '0
                                titleparts = Split(searchString, "_")
                        End Select

                        ' The first title piece becomes the package name and the last becomes the
                        ' part number. A title with no delimiter splits into one element, so
                        ' UBound is 0 and both fields take the whole title.
                        If packageName = "" Then
                            txtPackageName.Text = titleparts(0)
                        Else
                            txtPackageName.Text = packageName
                        End If

                        If number = "" Then
                            txtPartNumber.Text = titleparts(UBound(titleparts))
                        Else
                            txtPartNumber.Text = number
                        End If

                        ' Outside mm display the stored height is divided by 0.0254, so 0.00254
                        ' is shown as 0.1. Page 8 turns the shown inches into mm before comparing.
                        ' Setting Value outside the control's Minimum..Maximum raises
                        ' ArgumentOutOfRangeException.
                        If clsOptions.Instance.DisplayUnits = clsOptions.swUnitsSystem.Millimeters Then
                            numComponentHeight.Value = CDec(packageHeight)
                        Else
                            numComponentHeight.Value = CDec(packageHeight / 0.0254)
                        End If
                    End If

                Else
                    If clickedNext Then NextPage() Else PreviousPage()
                End If

            ' Page 8 decides which library and copy options to offer. Its checkboxes are first
            ' hidden and unchecked, and each branch below then reveals only the ones that apply.
            Case 8
                lblHoleOwner.Visible = False : cboHoleOwner.Visible = False
                lblHoleType.Visible = False : cboHoleType.Visible = False
                lblHoleAssociatedPart.Visible = False : cboHoleAssociatedPart.Visible = False
                ctlTabControl.SelectedTabIndex = 3 : lblNext.Text = clsLanguage.langStr(1258)
                BackButtonEnabled(True) : NextButtonEnabled(True)
                chkAddtoLibrary.Visible = False : chkCopyFile.Visible = False
                chkAddtoLibrary.Checked = False
                lblFinish.Visible = False : lblIndividualHolesTable.Visible = False
                lblSWFeatureTable.Visible = False
                lblFinish1.Visible = True : picFinish1.Visible = True

                Dim modelPath As String
                Try
                    ' A failure to read the path leaves modelPath empty.
                    modelPath = objSWModel.GetPathName
                Catch
                    modelPath = ""
                End Try


                If currentModelType = ElectricalHardware Or currentModelType = Board Then
                    ' The library is queried with a component built only from the names entered on
                    ' page 7. The checks after the call read its CADPath, Height, Type and
                    ' PartNumber as they stand after the lookup.
                    Dim drivingComponent As New clsComponent
                    lblBoardList3.Enabled = False : lblBoardList4.Enabled = True
                    lblBoardList5.Enabled = True
                    lblBoardList3.Font = New Font(lblBoardList3.Font, FontStyle.Regular)
                    lblBoardList4.Font = New Font(lblBoardList4.Font, FontStyle.Bold)
                    lblBoardList5.Font = New Font(lblBoardList5.Font, FontStyle.Regular)
                    pic1.Visible = True : pic2.Visible = True
                    pic3.Visible = True : pic4.Visible = False : pic5.Visible = False
                    pic6.Visible = False

                    'show info
                    panelCopy.Visible = True : panelAddtoLibrary.Visible = True
                    chkCopyFile.Text = clsLanguage.langStr(1745, clsOptions.Instance.ComponentPath)

                    With drivingComponent
                        .Name = txtPackageName.Text
                        .PartNumber = txtPartNumber.Text
                    End With

                    Dim componentLibrary As cwDatabase.clsLibrary = cwDatabase.clsLibrary.Instance()
                    ' Inside this branch, samePath uses If(), which evaluates only the chosen
                    ' operand. Path.GetFullPath therefore only ever receives two non-empty paths,
                    ' never the empty string it would reject with ArgumentException.
                    If componentLibrary.IsComponentInLibrary(drivingComponent, False, True, False, False) Then
                        ' Heights are compared rounded to 4 decimals, so 2.54 and 2.5400001
                        ' count as equal and do not offer an overwrite.
                        Dim checkcompheight As Double
                        ' The library height is in mm: outside mm display the shown height is
                        ' multiplied by 25.4, so 0.1 becomes 2.54.
                        If clsOptions.Instance.DisplayUnits = clsOptions.swUnitsSystem.Millimeters Then
                            checkcompheight = numComponentHeight.Value
                        Else
                            checkcompheight = numComponentHeight.Value * 25.4
                        End If
                        ' An empty path (a document never saved, a library entry without a model) is
                        ' compared as it stands, since it has no full path.
                        Dim samePath As Boolean = If(modelPath = "" Or drivingComponent.CADPath = "", modelPath = drivingComponent.CADPath, Path.GetFullPath(drivingComponent.CADPath) = Path.GetFullPath(modelPath))
                        'compare the properties of the library component with this component
                        If Not samePath _
                                Or Math.Round(checkcompheight, 4) <> Math.Round(drivingComponent.Height, 4) _
                                Or currentModelType <> drivingComponent.Type _
                                Or drivingComponent.PartNumber <> txtPartNumber.Text Then

                            'allow the user to save the component over the library component
                            lblLibrary.Text = clsLanguage.langStr(1765)
                            ' A difference in any one of path, height to 4 decimals, type or part
                            ' number offers an overwrite of the library entry, unchecked by
                            ' default. For example, a library height of 2.5 against a shown height
                            ' of 2.54 mm offers it.
                            chkAddtoLibrary.Text = clsLanguage.langStr(1766)
                            chkAddtoLibrary.Visible = True : chkAddtoLibrary.Checked = False
                            ' The copy option appears only when the library entry points at a
                            ' different file and the document has one. It starts disabled and unchecked.
                            If Not samePath And modelPath <> "" Then
                                ' On this branch the copy option is shown disabled, and nothing
                                ' else in this method enables it.
                                chkCopyFile.Visible = True : chkCopyFile.Enabled = False
                                chkCopyFile.Checked = False
                            Else
                                chkCopyFile.Visible = False
                            End If
                        Else
                            'the component is the same as the library component - use the existing library location
                            lblLibrary.Text = clsLanguage.langStr(1764)
                        End If
                    Else
                        'this is not a library component
                        chkAddtoLibrary.Visible = True : chkAddtoLibrary.Checked = False
                        ' A component not yet in the library starts with copy shown but disabled
                        ' and unchecked. It is hidden again below when the document has no path or
                        ' already sits in the component folder.
                        chkCopyFile.Visible = True : chkCopyFile.Enabled = False
                        chkCopyFile.Checked = False
                        ' The component-path folder comparison below hides the copy option when
                        ' the file already sits there.
                        lblLibrary.Text = clsLanguage.langStr(1767)
                        chkAddtoLibrary.Text = clsLanguage.langStr(1768)
                        If modelPath <> "" Then
                            ' Only the parent folders are compared. For example, "C:\lib\a.sldprt"
                            ' and a component path of "C:\lib\" both give "C:\lib", so the copy
                            ' option is hidden.
                            If Path.GetDirectoryName(modelPath) = Path.GetDirectoryName(clsOptions.Instance.ComponentPath) Then
                                chkCopyFile.Visible = False
                            End If
                        Else
                            chkCopyFile.Visible = False
                        End If
                    End If
                Else
                    'check for board path
                    lblBoardList5.Enabled = False : lblBoardList6.Enabled = True
                    lblBoardList7.Enabled = True
                    lblBoardList5.Font = New Font(lblBoardList5.Font, FontStyle.Regular)
                    lblBoardList6.Font = New Font(lblBoardList6.Font, FontStyle.Bold)
                    lblBoardList7.Font = New Font(lblBoardList7.Font, FontStyle.Regular)
                    pic1.Visible = True : pic2.Visible = True
                    pic3.Visible = True : pic4.Visible = True : pic5.Visible = True
                    pic6.Visible = False
                    ' For other model types, page 8 only offers to copy the file. A document with
                    ' no path, or one already in the component folder, moves straight on.
                    If modelPath = "" Then
                        NextPage()
                    ElseIf Path.GetDirectoryName(modelPath) = Path.GetDirectoryName(clsOptions.Instance.ComponentPath) Then
                        NextPage() 'no need to show the copy file page if the doc path is the same as the component path
                    Else
                        chkCopyFile.Text = clsLanguage.langStr(1777, clsOptions.Instance.BoardPath)
                        lblLibrary.Text = clsLanguage.langStr(1778)

                        panelAddtoLibrary.Visible = False
                        ' Here the copy option is shown enabled, unlike the library branches
                        ' above, where it starts disabled.
                        chkCopyFile.Visible = True : chkCopyFile.Enabled = True
                        chkCopyFile.Checked = False
                    End If
                End If

                'hide and uncheck chkCopyFile for swXDotWorks
                If clsOptions.Instance.IsSwXDotWorks = True Then
                    ' This runs after both branches, so when IsSwXDotWorks is set, page 8 always
                    ' ends with the copy option hidden and unchecked.
                    chkCopyFile.Visible = False : chkCopyFile.Checked = False
                End If

            ' Page 9 is the summary. Boards and hardware bold list5, other types bold list7 with
            ' every progress picture shown, and both hide the library and copy panels.
            Case 9
                lblHoleOwner.Visible = False : cboHoleOwner.Visible = False
                lblHoleType.Visible = False : cboHoleType.Visible = False
                lblHoleAssociatedPart.Visible = False : cboHoleAssociatedPart.Visible = False
                If currentModelType = ElectricalHardware Or currentModelType = Board Then
                    lblBoardList4.Enabled = False : lblBoardList5.Enabled = True
                    lblBoardList4.Font = New Font(lblBoardList4.Font, FontStyle.Regular)
                    lblBoardList5.Font = New Font(lblBoardList5.Font, FontStyle.Bold)
                    pic1.Visible = True : pic2.Visible = True
                    pic3.Visible = True : pic4.Visible = True : pic5.Visible = False
                    pic6.Visible = False
                    lblIndividualHolesTable.Visible = False : lblSWFeatureTable.Visible = False
                    lblLibrary.Text = clsLanguage.langStr(1780)
                Else
                    lblBoardList6.Enabled = False : lblBoardList7.Enabled = True
                    lblBoardList6.Font = New Font(lblBoardList6.Font, FontStyle.Regular)
                    lblBoardList7.Font = New Font(lblBoardList7.Font, FontStyle.Bold)
                    pic1.Visible = True : pic2.Visible = True
                    pic3.Visible = True : pic4.Visible = True : pic5.Visible = True
                    pic6.Visible = True
                    lblLibrary.Text = clsLanguage.langStr(1770)
                End If
                panelAddtoLibrary.Visible = False : panelCopy.Visible = False
                lblFinish.Visible = True
                ' Next takes its final text and is moved against picNext in the same way as on
                ' page 2, so its right edge sits 3 pixels to the left of picNext.
                lblNext.Text = clsLanguage.langStr(1763) : lblNext.Left = (picNext.Left - (lblNext.Right - lblNext.Left)) - 3
                lblFinish1.Visible = False : picFinish1.Visible = False

            ' Page 10 ends the run. An alignment-only pass first forces a rebuild under the wait
            ' cursor.
            Case 10
                lblHoleOwner.Visible = False : cboHoleOwner.Visible = False
                lblHoleType.Visible = False : cboHoleType.Visible = False
                lblHoleAssociatedPart.Visible = False : cboHoleAssociatedPart.Visible = False

                If alignmentPromptOnly Then
                    Cursor.Current = Cursors.WaitCursor
                    ' True restricts the rebuild to the top-level document.
                    objSWModel.ForceRebuild3(True)
                    Cursor.Current = Cursors.Default
                    CompleteWizard(False)
                ElseIf currentModelType = ElectricalHardware Or currentModelType = Board Then
                    ' CompleteWizard gets True only when the wizard is not alignment-only and the
                    ' model is neither a board nor electrical hardware.
                    CompleteWizard(False)
                Else
                    CompleteWizard(True)
                End If

        End Select

    End Sub

End Class
