' Runs the wizard's page navigation and its feature-editing views. `currentPage` is the shared
' state: Back, Start Over, Cancel and Finish change it, and the context menu, key and grid
' handlers check it to choose a hole list. Page 4 works on the non-plated hole lists and page 5 on
' the plated ones; other pages touch neither. Each grid row index doubles as the index into the
' matching `ObjModifiedHoleParameterList` list, so combo edits are written to that list and grid
' clicks read back from it. The navigation images come from the resource manager `rm`, with a flag
' per button that decides whether hovering swaps the image.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports cwCADOptions = cwOPTDEF.clsOptions
Imports cwBaseComponent = cwUDTDEF.clsBaseComponent
Imports cwHolesInfo = cwUDTDEF.clsHolesInfo
Imports cwHole = cwUDTDEF.clsHole

Imports System.Resources
Imports System.Runtime.InteropServices
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports SolidWorksTools

Partial Public Class ctlExportWizard
    Inherits System.Windows.Forms.UserControl

#Region "Shared"


    ''' <summary>
    ''' Returns False at once for a missing document. Otherwise it writes `AlignmentIn` as a decimal
    ''' text custom property on the document level (empty configuration name), so a value of 3 is
    ''' stored as "3". The property is added when absent and overwritten when present.
    ''' </summary>
    Private Function SetCurrentAssyAlignment(ByRef objModelDocIn As ModelDoc2, ByVal AlignmentIn As Byte) As Boolean

        If objModelDocIn Is Nothing Then
            Return False
        End If

        Dim propertyNames() As String = If(objModelDocIn.GetCustomInfoNames2(""), New String() {})
        Dim retVal As Boolean

        ' A document without properties gives Nothing for the names, read as an empty list.
        If Not propertyNames Is Nothing Then
            ' The name match is an exact element comparison, so a differently cased existing name
            ' does not count as present and the add branch is taken.
            If Not propertyNames.Contains("CW_Orientation") Then
                ' The add call's own success flag becomes the method's result.
                retVal = objModelDocIn.AddCustomInfo3("", "CW_Orientation", swCustomInfoType_e.swCustomInfoText, AlignmentIn.ToString)

            Else
                ' The property setter reports no status, so an overwrite is always counted as
                ' success.
                objModelDocIn.set_CustomInfo2("", "CW_Orientation", AlignmentIn.ToString)
                retVal = True
            End If
        End If
        ' The save flag is set whether or not the add succeeded, so a failed add still marks the
        ' document as changed.
        SetSaveFlag(objModelDocIn)
        Return retVal
    End Function

    ''' <summary>
    ''' Returns False when warnings are turned off, or when the feature name contains the configured
    ''' name for that geometry type, ignoring case. For example, a configured "Hole" matches
    ''' "CUT-hole12". Otherwise it shows the prompt modally and returns True, whatever the user did
    ''' in it. `Or` does not short-circuit, so the configured name is looked up even when warnings
    ''' are disabled.
    ''' </summary>
    Public Function ShowFeatureNameWarning(ByVal featureName As String, ByVal geometryType As cwBaseComponent.ComponentType) As Boolean
        If featureName.ToUpper.Contains(cwCADOptions.Instance.GetCADFeatureName(geometryType).ToUpper) Or Not cwCADOptions.Instance.FeatureNamesWarning Then
            Return False
        Else
            Dim frmNamePrompt As New frmFreatureNamePrompt()
            frmNamePrompt.ShowDialog()
            Return True
        End If
    End Function

    Public Function PreviousPage() As Boolean
        ' Leaving page 2 of an arrowhead model restores the selection filters. The face filter is
        ' switched off first and then the saved set is switched on, so a face entry inside
        ' `curSelFilters` ends up enabled.
        If currentPage = 2 AndAlso currentModelType = cwBaseComponent.ComponentType.cwArrowHead Then
            objSWApp.SetSelectionFilter(faceSelFilter, False)
            objSWApp.SetSelectionFilters(curSelFilters, True)
        End If
        ' On page 1 or lower, nothing changes and False tells the caller there is no earlier page.
        If currentPage > 1 Then
            currentPage -= 1
            ShowPage(currentPage, False)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Restores the selection filters unconditionally, unlike `PreviousPage`. It redisplays page 1
    ''' only when the wizard is past it, so calling it on page 1 or 0 just resets the filters.
    ''' </summary>
    Public Sub StartOver()
        objSWApp.SetSelectionFilter(faceSelFilter, False)
        objSWApp.SetSelectionFilters(curSelFilters, True)
        If currentPage > 1 Then
            currentPage = 1
            ShowPage(currentPage, False)
        End If
    End Sub

    Public Sub CancelProcess()
        ' Zero marks the wizard as not running. `ShowWarningIfInterupted` relies on this, so a
        ' second call after cancelling shows no message.
        currentPage = 0
        CompleteWizard(False)
    End Sub

    Public Sub DirectFinish()
        ' Only OK completes the wizard, as a successful finish; Cancel leaves the current page and
        ' state untouched.
        If DevComponents.DotNetBar.MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(2701),
               "CircuitWorks",
               System.Windows.Forms.MessageBoxButtons.OKCancel,
               System.Windows.Forms.MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.OK Then
            CompleteWizard(True)
        End If
    End Sub

    Public Sub ShowWarningIfInterupted()
        ' Any page above zero means a session is in progress. The user is told, and the session is
        ' cancelled through `CancelProcess`, which resets the page to 0.
        If currentPage > 0 Then
            DevComponents.DotNetBar.MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(1901),
                                                    "CircuitWorks",
                                                    System.Windows.Forms.MessageBoxButtons.OK,
                                                    System.Windows.Forms.MessageBoxIcon.Information)
            CancelProcess()

        End If
    End Sub

    ''' <summary>
    ''' Besides swapping the image, it records `backEnabled`. The hover handlers read that flag so a
    ''' disabled button never shows its mouse-over image.
    ''' </summary>
    Private Sub BackButtonEnabled(ByVal enable As Boolean)

        If enable Then
            picBack.Image = DirectCast(rm.GetObject("back_image"), Image)
        Else
            picBack.Image = DirectCast(rm.GetObject("back_disabled"), Image)
        End If

        lblBack.Enabled = enable
        picBack.Enabled = enable
        backEnabled = enable
    End Sub

    Private Sub NextButtonEnabled(ByVal enable As Boolean)
        ' While `UnblockUI` is False the call is dropped, not deferred. The image, controls and
        ' `nextEnabled` keep their previous state until a later call arrives with the UI
        ' unblocked.
        If Me.UnblockUI = True Then
            If enable Then
                picNext.Image = DirectCast(rm.GetObject("next_image"), Image)
            Else
                picNext.Image = DirectCast(rm.GetObject("next_disabled"), Image)
            End If

            lblNext.Enabled = enable
            picNext.Enabled = enable
            nextEnabled = enable
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the Back button; `startoverEnabled` gates the hover images.
    ''' </summary>
    Private Sub StartOverButtonEnabled(ByVal enable As Boolean)
        If enable Then
            picStartOver.Image = DirectCast(rm.GetObject("startover"), Image)
        Else
            picStartOver.Image = DirectCast(rm.GetObject("startover_disabled"), Image)
        End If

        lblStartOver.Enabled = enable
        picStartOver.Enabled = enable
        startoverEnabled = enable
    End Sub

#End Region

    ''' <summary>
    ''' Each hover pair swaps to the mouse-over image on enter and back to the normal image on
    ''' leave, but only while its enabled flag is set. A disabled button therefore keeps its
    ''' disabled image.
    ''' </summary>
    Private Sub picBack_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBack.MouseEnter
        If backEnabled Then
            picBack.Image = DirectCast(rm.GetObject("back_mouseover"), Image)
        End If
    End Sub

    Private Sub picBack_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBack.MouseLeave
        If backEnabled Then
            picBack.Image = DirectCast(rm.GetObject("back_image"), Image)
        End If
    End Sub

    Private Sub picNext_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picNext.MouseEnter
        If nextEnabled Then
            picNext.Image = DirectCast(rm.GetObject("next_mouseover"), Image)
        End If
    End Sub

    Private Sub picNext_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picNext.MouseLeave
        If nextEnabled Then
            picNext.Image = DirectCast(rm.GetObject("next_image"), Image)
        End If
    End Sub

    Private Sub picStartOver_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picStartOver.MouseEnter
        If startoverEnabled Then
            picStartOver.Image = DirectCast(rm.GetObject("startover_mouseover"), Image)
        End If
    End Sub

    Private Sub picStartOver_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picStartOver.MouseLeave
        If startoverEnabled Then
            picStartOver.Image = DirectCast(rm.GetObject("startover"), Image)
        End If
    End Sub

    ''' <summary>
    ''' The Cancel button has no enabled flag, so its hover images always swap.
    ''' </summary>
    Private Sub picCancel_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picCancel.MouseEnter
        picCancel.Image = DirectCast(rm.GetObject("cancel_mouseover"), Image)
    End Sub

    Private Sub picCancel_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picCancel.MouseLeave
        picCancel.Image = DirectCast(rm.GetObject("cancel_image"), Image)
    End Sub

#Region "Edit Feature GridView"

    Private Sub mnuContextMenu_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuContextMenu.Opening


        ' The menu is suppressed when the tree is disabled or has no nodes, whatever page is
        ' shown.
        If Not Me.atFeaturesEnabled Or atFeatures.Nodes.Count <= 0 Then
            e.Cancel = True
        End If


        ' Pages 2, 3 and 6 drop the add/remove items, and only when both are present. Pages 4 and
        ' 5 re-add them only when both are absent, so repeated openings never duplicate them. On
        ' any other page the menu keeps whatever items it last had.
        If (currentPage = 3 Or currentPage = 2 Or currentPage = 6) And mnuContextMenu.Items.Contains(Me.mnuRemoveFeature) And mnuContextMenu.Items.Contains(Me.mnuAddFeature) Then
            mnuContextMenu.Items.Remove(Me.mnuRemoveFeature)
            mnuContextMenu.Items.Remove(Me.mnuAddFeature)

        End If

        If (currentPage = 4 Or currentPage = 5) And Not mnuContextMenu.Items.Contains(Me.mnuRemoveFeature) And Not mnuContextMenu.Items.Contains(Me.mnuAddFeature) Then
            mnuContextMenu.Items.Add(mnuRemoveFeature)
            mnuContextMenu.Items.Add(mnuAddFeature)
        End If

    End Sub

    Private Sub atFeatures_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles atFeatures.KeyDown
        ' Backspace and Delete remove only the selected nodes, the same as the Delete menu item,
        ' and only while the tree is enabled.
        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso Me.atFeaturesEnabled Then
            RemoveItemsFromList(True)
        End If
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        RemoveItemsFromList(True)
    End Sub

    Private Sub mnuClearSelections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearSelections.Click
        ' Passing False removes every node and, on pages 4 and 5, empties that page's hole data.
        RemoveItemsFromList(False)
    End Sub

    Private Sub mnuRemoveFeature_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveFeature.Click

        Dim NodeListNPTH As New NodeCollection
        If Not Me.atFeatures.SelectedNodes Is Nothing Then

            ' Each selected node is matched by its second cell's text against grid column 1. Every
            ' matching row, not just the first, is reported, using the grid row index as the list
            ' index. On pages other than 4 and 5 nothing is changed.
            For Each node As Node In atFeatures.SelectedNodes
                Dim nodeText As String = node.Cells(1).Text
                For index As Integer = 0 To Me.grdEditFeatureInstances.Rows.Count - 1
                    If Me.grdEditFeatureInstances.Rows(index).Cells(1).Value = (nodeText) Then

                        'unchecked the selected node from accepted attribute
                        If currentPage = 4 Then
                            AddToModifiedHolesList(ObjModifiedHolesList.listNonPlatedHoles, ObjHolesList.listNonPlatedHoles, index, True)
                        ElseIf currentPage = 5 Then
                            AddToModifiedHolesList(ObjModifiedHolesList.listPlatedHoles, ObjHolesList.listPlatedHoles, index, True)
                        End If

                    End If
                Next

            Next
        End If

    End Sub

    Private Sub mnuAddFeature_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddFeature.Click


        Dim NodeListNPTH As New NodeCollection
        If Not Me.atFeatures.SelectedNodes Is Nothing Then

            For Each node As Node In atFeatures.SelectedNodes
                Dim nodeText As String = node.Cells(1).Text
                For index As Integer = 0 To Me.grdEditFeatureInstances.Rows.Count - 1
                    ' Unlike removal, a match also ticks the row's include checkbox before the row
                    ' is reported to the modified list with the False flag.
                    If Me.grdEditFeatureInstances.Rows(index).Cells(1).Value = (nodeText) Then

                        If currentPage = 4 Then
                            Me.grdEditFeatureInstances.Rows(index).Cells(0).Value = (True)
                            AddToModifiedHolesList(ObjModifiedHolesList.listNonPlatedHoles, ObjHolesList.listNonPlatedHoles, index, False)
                        ElseIf currentPage = 5 Then
                            Me.grdEditFeatureInstances.Rows(index).Cells(0).Value = (True)
                            AddToModifiedHolesList(ObjModifiedHolesList.listPlatedHoles, ObjHolesList.listPlatedHoles, index, False)
                        End If


                    End If
                Next

            Next

        End If

    End Sub

    ''' <summary>
    ''' With `selectedOnly`, the selected nodes are removed and the page's grid is rebuilt. Without
    ''' it, the tree and grid are cleared and the current page's non-plated or plated lists are
    ''' emptied; the other kind's lists are left alone.
    ''' </summary>
    Private Sub RemoveItemsFromList(ByVal selectedOnly As Boolean)
        Dim nodesToRemove As New NodeCollection

        If selectedOnly Then
            If Not Me.atFeatures.SelectedNodes Is Nothing Then
                ' Selected nodes are copied first, so the removal loop does not iterate the very
                ' collection that removing nodes changes.
                For Each node As Node In atFeatures.SelectedNodes
                    nodesToRemove.Add(node)
                Next
                If nodesToRemove.Count > 0 Then

                    For Each node As Node In nodesToRemove

                        atFeatures.Nodes.Remove(node)

                    Next
                End If
            End If
            If currentPage = 4 Then
                ' The dictionary is cleared before the grid is refilled, so only entries added
                ' during `FillEditFeaturesGrid` decide visibility. A row stays visible when its
                ' column-1 name is a key or a value. If the refill adds nothing, every row is
                ' hidden.
                Me.ObjNPTHDictionary.Clear()
                FillEditFeaturesGrid()
                For index As Integer = 0 To Me.grdEditFeatureInstances.Rows.Count - 1
                    Dim nodeText As String = Me.grdEditFeatureInstances.Rows(index).Cells(1).Value
                    If Me.ObjNPTHDictionary.ContainsKey(nodeText) Or Me.ObjNPTHDictionary.ContainsValue(nodeText) Then
                        Me.grdEditFeatureInstances.Rows(index).Visible = True
                    Else : Me.grdEditFeatureInstances.Rows(index).Visible = False
                    End If
                Next
            End If
            If currentPage = 5 Then

                Me.ObjPTHDictionary.Clear()
                FillEditFeaturesGrid()
                For index As Integer = 0 To Me.grdEditFeatureInstances.Rows.Count - 1
                    Dim nodeText As String = Me.grdEditFeatureInstances.Rows(index).Cells(1).Value
                    If Me.ObjPTHDictionary.ContainsKey(nodeText) Or Me.ObjPTHDictionary.ContainsValue(nodeText) Then
                        Me.grdEditFeatureInstances.Rows(index).Visible = True
                    Else : Me.grdEditFeatureInstances.Rows(index).Visible = False
                    End If
                Next
            End If

        Else
            ' Clearing also hides the grid and its label, so an emptied page shows no stale table.
            Me.atFeatures.Nodes.Clear()
            Me.grdEditFeatureInstances.Rows.Clear()
            Me.grdEditFeatureInstances.Visible = False
            Me.lblIndividualHolesTable.Visible = False
            If currentPage = 4 Then
                Me.ObjModifiedHolesList.listNonPlatedHoles.Clear()
                Me.ObjHolesList.listNonPlatedHoles.Clear()
                Me.ObjNPTHDictionary.Clear()
            End If
            If currentPage = 5 Then
                Me.ObjModifiedHolesList.listPlatedHoles.Clear()
                Me.ObjHolesList.listPlatedHoles.Clear()
                Me.ObjPTHDictionary.Clear()
            End If


        End If


        ' On pages 2 and 3 an empty tree disables Next. On page 2, wire-bond and die-flag models
        ' get both radio options back. Next is not re-enabled here when nodes remain.
        If (currentPage = 2 Or currentPage = 3) And (atFeatures.Nodes.Count = 0) Then
            NextButtonEnabled(False)
            If currentPage = 2 And (currentModelType = cwUDTDEF.clsBaseComponent.ComponentType.cwWireBond Or currentModelType = cwUDTDEF.clsBaseComponent.ComponentType.cwDieFlag) Then
                rdCreateCWX.Enabled = True
                rdSilhouette.Enabled = True
            End If
        End If

    End Sub

    Private Sub atFeatures_PrepareCellEditorControl(ByVal sender As Object, ByVal e As DevComponents.AdvTree.PrepareCellEditorEventArgs) Handles atFeatures.PrepareCellEditorControl
        ' `DirectCast` throws an `InvalidCastException` if the tree hands over an editor that is
        ' not a `TextBox`.
        mEditorTextBox = DirectCast(e.Editor, TextBox)
    End Sub

    Private Sub cboHoleAssociatedPart_IndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboHoleAssociatedPart.SelectedIndexChanged
        ' Writes the shown part name into the current row's parameter entry. A grid click that
        ' sets this combo's `SelectedIndex` re-enters this handler and writes the same text back.
        ' A row index past the end of the list throws.
        If Not IsNothing(Me.grdEditFeatureInstances.CurrentRow) Then
            Dim i As Integer = Me.grdEditFeatureInstances.CurrentRow.Index()

            If -1 <> i Then
                If currentPage = 4 Then
                    Me.ObjModifiedHoleParameterList.listNonPlatedHoles(i).AssociatedPart = Me.cboHoleAssociatedPart.GetItemText(Me.cboHoleAssociatedPart.SelectedItem())


                ElseIf currentPage = 5 Then
                    Me.ObjModifiedHoleParameterList.listPlatedHoles(i).AssociatedPart = Me.cboHoleAssociatedPart.GetItemText(Me.cboHoleAssociatedPart.SelectedItem())

                End If

            End If
        End If
    End Sub

    Private Sub cboHoleOwner_IndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboHoleOwner.SelectedIndexChanged
        If Not IsNothing(Me.grdEditFeatureInstances.CurrentRow) Then
            Dim i As Integer = Me.grdEditFeatureInstances.CurrentRow.Index()
            ' Combo positions map as 0 to NONE, 1 to Circuit and 2 to Mechanical. With no
            ' selection (-1) or any other index, the entry is left unchanged. This order must stay
            ' in step with the grid click handler, which maps back the other way.
            Dim j As Integer = Me.cboHoleOwner.SelectedIndex()
            If -1 <> i Then
                If j <> -1 Then
                    If currentPage = 4 Then
                        If j = 0 Then
                            Me.ObjModifiedHoleParameterList.listNonPlatedHoles(i).HoleOwner = cwHole.enmHoleOwner.NONE
                        ElseIf 1 = j Then
                            Me.ObjModifiedHoleParameterList.listNonPlatedHoles(i).HoleOwner = cwHole.enmHoleOwner.Circuit
                        ElseIf 2 = j Then
                            Me.ObjModifiedHoleParameterList.listNonPlatedHoles(i).HoleOwner = cwHole.enmHoleOwner.Mechanical
                        End If
                    ElseIf currentPage = 5 Then
                        If j = 0 Then
                            Me.ObjModifiedHoleParameterList.listPlatedHoles(i).HoleOwner = cwHole.enmHoleOwner.NONE
                        ElseIf 1 = j Then
                            Me.ObjModifiedHoleParameterList.listPlatedHoles(i).HoleOwner = cwHole.enmHoleOwner.Circuit
                        ElseIf 2 = j Then
                            Me.ObjModifiedHoleParameterList.listPlatedHoles(i).HoleOwner = cwHole.enmHoleOwner.Mechanical
                        End If
                    End If

                End If
            End If
        End If

    End Sub

    Private Sub cboHoleType_IndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboHoleType.SelectedIndexChanged
        If Not IsNothing(Me.grdEditFeatureInstances.CurrentRow) Then
            Dim i As Integer = Me.grdEditFeatureInstances.CurrentRow.Index()
            ' Positions 0 to 4 map, in order, to none, component pin, jumper pad, transit via and
            ' mounting hole. The combo's item order must match this mapping, or edits store the
            ' wrong type.
            Dim j As Integer = Me.cboHoleType.SelectedIndex()
            If -1 <> i Then
                If j <> -1 Then
                    If currentPage = 4 Then
                        If j = 0 Then
                            Me.ObjModifiedHoleParameterList.listNonPlatedHoles(i).HoleType = cwHole.enmHoleType.cwNone
                        ElseIf 1 = j Then
                            Me.ObjModifiedHoleParameterList.listNonPlatedHoles(i).HoleType = cwHole.enmHoleType.cwCompPin
                        ElseIf 2 = j Then
                            Me.ObjModifiedHoleParameterList.listNonPlatedHoles(i).HoleType = cwHole.enmHoleType.cwJumperPad
                        ElseIf 3 = j Then
                            Me.ObjModifiedHoleParameterList.listNonPlatedHoles(i).HoleType = cwHole.enmHoleType.cwTransitVia
                        ElseIf 4 = j Then
                            Me.ObjModifiedHoleParameterList.listNonPlatedHoles(i).HoleType = cwHole.enmHoleType.cwMountingHole
                        End If
                    ElseIf currentPage = 5 Then
                        If j = 0 Then
                            Me.ObjModifiedHoleParameterList.listPlatedHoles(i).HoleType = cwHole.enmHoleType.cwNone
                        ElseIf 1 = j Then
                            Me.ObjModifiedHoleParameterList.listPlatedHoles(i).HoleType = cwHole.enmHoleType.cwCompPin
                        ElseIf 2 = j Then
                            Me.ObjModifiedHoleParameterList.listPlatedHoles(i).HoleType = cwHole.enmHoleType.cwJumperPad
                        ElseIf 3 = j Then
                            Me.ObjModifiedHoleParameterList.listPlatedHoles(i).HoleType = cwHole.enmHoleType.cwTransitVia
                        ElseIf 4 = j Then
                            Me.ObjModifiedHoleParameterList.listPlatedHoles(i).HoleType = cwHole.enmHoleType.cwMountingHole
                        End If

                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the clicked row's stored part, owner and type into the three combos. Each
    ''' `SelectedIndex` assignment fires the matching IndexChanged handler, which writes the value
    ''' straight back to the same entry. For example, a Mechanical owner becomes index 2, and the
    ''' handler maps 2 back to Mechanical, so a click leaves the data unchanged.
    ''' </summary>
    Private Sub grdEditFeatureInstances_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdEditFeatureInstances.Click
        If Not IsNothing(Me.grdEditFeatureInstances.CurrentRow) Then
            Dim j As Integer = Me.grdEditFeatureInstances.CurrentRow.Index
            If -1 <> j Then

                Dim partIndex As Integer = 0
                If currentPage = 4 Then

                    ' FindStringExact returns the first item equal to the text, ignoring case,
                    ' or -1. The -1 case clears the combo selection.
                    partIndex = Me.cboHoleAssociatedPart.FindStringExact(Me.ObjModifiedHoleParameterList.listNonPlatedHoles(j).AssociatedPart)

                    Me.cboHoleAssociatedPart.SelectedIndex = partIndex
                    If Me.ObjModifiedHoleParameterList.listNonPlatedHoles(j).HoleOwner = cwHole.enmHoleOwner.NONE Then
                        Me.cboHoleOwner.SelectedIndex = 0
                    ElseIf Me.ObjModifiedHoleParameterList.listNonPlatedHoles(j).HoleOwner = cwHole.enmHoleOwner.Circuit Then
                        Me.cboHoleOwner.SelectedIndex = 1
                    Else
                        Me.cboHoleOwner.SelectedIndex = 2
                    End If
                    If Me.ObjModifiedHoleParameterList.listNonPlatedHoles(j).HoleType = cwHole.enmHoleType.cwNone Then
                        Me.cboHoleType.SelectedIndex = 0
                    ElseIf Me.ObjModifiedHoleParameterList.listNonPlatedHoles(j).HoleType = cwHole.enmHoleType.cwCompPin Then
                        Me.cboHoleType.SelectedIndex = 1
                    ElseIf Me.ObjModifiedHoleParameterList.listNonPlatedHoles(j).HoleType = cwHole.enmHoleType.cwJumperPad Then
                        Me.cboHoleType.SelectedIndex = 2
                    ElseIf Me.ObjModifiedHoleParameterList.listNonPlatedHoles(j).HoleType = cwHole.enmHoleType.cwTransitVia Then
                        Me.cboHoleType.SelectedIndex = 3
                    ElseIf Me.ObjModifiedHoleParameterList.listNonPlatedHoles(j).HoleType = cwHole.enmHoleType.cwMountingHole Then
                        Me.cboHoleType.SelectedIndex = 4
                    End If
                ElseIf currentPage = 5 Then
                    partIndex = Me.cboHoleAssociatedPart.FindStringExact(Me.ObjModifiedHoleParameterList.listPlatedHoles(j).AssociatedPart)
                    Me.cboHoleAssociatedPart.SelectedIndex = partIndex
                    If Me.ObjModifiedHoleParameterList.listPlatedHoles(j).HoleOwner = cwHole.enmHoleOwner.NONE Then
                        Me.cboHoleOwner.SelectedIndex = 0
                    ElseIf Me.ObjModifiedHoleParameterList.listPlatedHoles(j).HoleOwner = cwHole.enmHoleOwner.Circuit Then
                        Me.cboHoleOwner.SelectedIndex = 1
                    Else
                        Me.cboHoleOwner.SelectedIndex = 2
                    End If
                    If Me.ObjModifiedHoleParameterList.listPlatedHoles(j).HoleType = cwHole.enmHoleType.cwNone Then
                        Me.cboHoleType.SelectedIndex = 0
                    ElseIf Me.ObjModifiedHoleParameterList.listPlatedHoles(j).HoleType = cwHole.enmHoleType.cwCompPin Then
                        Me.cboHoleType.SelectedIndex = 1
                    ElseIf Me.ObjModifiedHoleParameterList.listPlatedHoles(j).HoleType = cwHole.enmHoleType.cwJumperPad Then
                        Me.cboHoleType.SelectedIndex = 2
                    ElseIf Me.ObjModifiedHoleParameterList.listPlatedHoles(j).HoleType = cwHole.enmHoleType.cwTransitVia Then
                        Me.cboHoleType.SelectedIndex = 3
                    ElseIf Me.ObjModifiedHoleParameterList.listPlatedHoles(j).HoleType = cwHole.enmHoleType.cwMountingHole Then
                        Me.cboHoleType.SelectedIndex = 4
                    End If

                End If
            End If
        End If

    End Sub


    Private Sub grdEditFeatureInstances_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdEditFeatureInstances.CurrentCellDirtyStateChanged
        If Me.grdEditFeatureInstances.IsCurrentRowDirty Then

            ' Committing at once makes a checkbox's new value readable now instead of when the
            ' cell loses focus. Every row is then scanned for an include cell (column 0) or name
            ' cell (column 3) that is in edit mode.
            Me.grdEditFeatureInstances.CommitEdit(DataGridViewDataErrorContexts.Commit)
            Dim featureName As String

            For x As Integer = 0 To Me.grdEditFeatureInstances.Rows.Count - 1
                Dim includeIsInEditing As Boolean = False
                Dim newNameIsInEditing As Boolean = False
                includeIsInEditing = Me.grdEditFeatureInstances.Rows(x).Cells(0).IsInEditMode()
                newNameIsInEditing = Me.grdEditFeatureInstances.Rows(x).Cells(3).IsInEditMode()


                If includeIsInEditing Then

                    ' Copies the edited checkbox value into every selected cell in a checkbox
                    ' column. For example, with rows 1 to 3 selected, ticking row 2 also ticks
                    ' rows 1 and 3. Each changed row is reported under its own feature name's
                    ' kind.
                    For Each selectedCell As DataGridViewCell In Me.grdEditFeatureInstances.SelectedCells

                        Dim selectedColIndex As Integer = selectedCell.ColumnIndex
                        If Me.grdEditFeatureInstances.Columns(selectedColIndex).GetType Is GetType(DataGridViewCheckBoxColumn) Then
                            Dim selectedRowIndex As Integer = selectedCell.RowIndex

                            selectedCell.Value = (Me.grdEditFeatureInstances.Rows(x).Cells(0).Value)

                            featureName = CStr(Me.grdEditFeatureInstances.Rows(selectedRowIndex).Cells(1).Value())
                            ' The feature name's kind picks the non-plated or the plated list.
                            If FeatureTypeFromName(featureName) = cwBaseComponent.ComponentType.NPTH Then

                                AddToModifiedHolesList(ObjModifiedHolesList.listNonPlatedHoles, ObjHolesList.listNonPlatedHoles, selectedRowIndex, False)
                            ElseIf FeatureTypeFromName(featureName) = cwBaseComponent.ComponentType.PTH Then

                                AddToModifiedHolesList(ObjModifiedHolesList.listPlatedHoles, ObjHolesList.listPlatedHoles, selectedRowIndex, False)
                            End If

                        End If

                    Next
                    ' The edited row itself is reported as well, even when it was also among the
                    ' selected cells. A name that is neither plated nor non-plated leaves both
                    ' lists untouched.
                    featureName = Me.grdEditFeatureInstances.Rows(x).Cells(1).Value()
                    If FeatureTypeFromName(featureName) = cwBaseComponent.ComponentType.NPTH Then
                        AddToModifiedHolesList(ObjModifiedHolesList.listNonPlatedHoles, ObjHolesList.listNonPlatedHoles, x, False)
                    ElseIf FeatureTypeFromName(featureName) = cwBaseComponent.ComponentType.PTH Then
                        AddToModifiedHolesList(ObjModifiedHolesList.listPlatedHoles, ObjHolesList.listPlatedHoles, x, False)
                    End If

                End If
                ' A name edit reports only the edited row. The list is chosen from the feature
                ' name, not from `currentPage`.
                If newNameIsInEditing Then
                    featureName = Me.grdEditFeatureInstances.Rows(x).Cells(1).Value()
                    If FeatureTypeFromName(featureName) = cwBaseComponent.ComponentType.NPTH Then
                        AddToModifiedHolesList(ObjModifiedHolesList.listNonPlatedHoles, ObjHolesList.listNonPlatedHoles, x, False)
                    ElseIf FeatureTypeFromName(featureName) = cwBaseComponent.ComponentType.PTH Then
                        AddToModifiedHolesList(ObjModifiedHolesList.listPlatedHoles, ObjHolesList.listPlatedHoles, x, False)
                    End If

                End If

            Next

        End If
    End Sub
    ''' <summary>
    ''' For each selected cell in column 1 or 2, the feature name is read from column 2. The first
    ''' hole on the current page's list with that name contributes its highlight point as a new
    ''' three-element array.
    ''' </summary>
    Private Sub grdEditFeatureInstances_CurrentCellClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdEditFeatureInstances.CellClick
        Dim ArrayOfPoints As New ArrayList
        For Each cell As DataGridViewCell In Me.grdEditFeatureInstances.SelectedCells
            Dim featureColIndex As Integer = cell.ColumnIndex ' col of feature name
            Dim featureRowIndex As Integer = cell.RowIndex 'row index where we get the name of the feature
            Dim tmpCwInfo As New cwHolesInfo
            Dim featureName As String
            Dim hilightpoints(2) As Double

            If (featureColIndex = 1 Or featureColIndex = 2) Then
                featureName = CStr(Me.grdEditFeatureInstances.Rows(featureRowIndex).Cells(2).Value())
                If currentPage = 4 Then
                    For i As Integer = 0 To ObjHolesList.listNonPlatedHoles.Count - 1
                        If (ObjHolesList.listNonPlatedHoles(i).CircuitWorksFeatureName = featureName) Then
                            hilightpoints(0) = ObjHolesList.listNonPlatedHoles.Item(i).hilightPtX
                            hilightpoints(1) = ObjHolesList.listNonPlatedHoles.Item(i).hilightPtY
                            hilightpoints(2) = ObjHolesList.listNonPlatedHoles.Item(i).hilightPtZ
                            ArrayOfPoints.Add(hilightpoints)
                            Exit For
                        End If
                    Next
                ElseIf currentPage = 5 Then
                    For i As Integer = 0 To ObjHolesList.listPlatedHoles.Count - 1
                        If (ObjHolesList.listPlatedHoles(i).CircuitWorksFeatureName = featureName) Then
                            hilightpoints(0) = ObjHolesList.listPlatedHoles.Item(i).hilightPtX
                            hilightpoints(1) = ObjHolesList.listPlatedHoles.Item(i).hilightPtY
                            hilightpoints(2) = ObjHolesList.listPlatedHoles.Item(i).hilightPtZ
                            ArrayOfPoints.Add(hilightpoints)
                            Exit For
                        End If
                    Next
                End If

                ' The event fires once per qualifying cell, each time with the growing list. Two
                ' selected cells in the same row add the same point twice. A name with no match
                ' adds nothing, but the event still fires.
                RaiseEvent HighlighFeature(ArrayOfPoints)
            End If

        Next

    End Sub

    Private Sub grdEditFeatureInstances_TabKeyPressed(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdEditFeatureInstances.KeyUp
        If e.KeyCode = Keys.Tab Then

            Dim colIndex As Integer = grdEditFeatureInstances.CurrentCell.ColumnIndex
            Dim rowIndex As Integer = grdEditFeatureInstances.CurrentCell.RowIndex
            ' Tab in the last column of any row but the last moves to column 3, the name column,
            ' of the next row. On the last row the grid's own Tab handling is left alone.
            If colIndex = grdEditFeatureInstances.Columns.Count - 1 AndAlso rowIndex < grdEditFeatureInstances.Rows.Count - 1 Then


                grdEditFeatureInstances.CurrentCell = grdEditFeatureInstances(3, rowIndex + 1)
            End If

        End If
    End Sub

#End Region

End Class
