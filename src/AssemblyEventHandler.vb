' Connects a SolidWorks assembly document to a custom feature manager tab whose tree control shows
' data exported from the assembly. Init must run first: it stores the assembly, document, app and
' add-in references that every other member uses, and it creates the tab. The TreeDirty, TreeBusy
' and TreeVisible flags let model events mark the tree stale while RebuildCWFMTree exports only
' when the tab is showing or a rebuild is forced, keeping the result in objRevisions. Tree events
' then map a node's 1-based component and instance numbers onto objRevisions to zoom, select or
' set properties in the model. Model selections map back to tree nodes through
' ShowSelItemProperties.
Imports SolidWorks.Interop.swconst

Public Class AssemblyEventHandler
    Inherits DocumentEventHandler

    ''' <summary>
    ''' Filled only by RebuildCWFMTree's export, so it stays Nothing until a rebuild has run; the
    ''' tree, property and zoom handlers all index into it.
    ''' </summary>
    Public objRevisions As cwUDTDEF.clsECADRevisions
    Private WithEvents iAssembly As SolidWorks.Interop.sldworks.AssemblyDoc

    Private WithEvents objSWFeatMgrTab As SolidWorks.Interop.sldworks.FeatMgrView
    Private WithEvents objCWTree As cwUDTTree.ctlUDTTree

    ''' <summary>
    ''' Set by UpdateSWProperties around its own zoom and property calls so that the selection
    ''' changes they cause do not re-enter AssemblyDoc_NewSelectionNotify.
    ''' </summary>
    Public SuspendNotifications As Boolean = False

    ''' <summary>
    ''' Starts True so the first activation of the tab builds the tree.
    ''' </summary>
    Public TreeDirty As Boolean = True
    ''' <summary>
    ''' Re-entrancy guard: while a rebuild runs, further rebuild requests and the add/regen
    ''' notifications are ignored.
    ''' </summary>
    Private TreeBusy As Boolean = False
    Private TreeVisible As Boolean = False

    Public Overrides Function Init(ByVal sw As SolidWorks.Interop.sldworks.SldWorks, _
                  ByVal addin As clsSWFunc, _
                  ByVal model As SolidWorks.Interop.sldworks.ModelDoc2) As Boolean

        userAddin = addin
        iAssembly = model
        iDocument = iAssembly
        iSwApp = sw

        AddFeatureMgrTab()

    End Function

    Public Function AssemblyDoc_DestroyNotify() As Integer

        userAddin.RemoveExportWizard()

        DetachEventHandlers()
    End Function

    Public Function AssemblyDoc_NewSelectionNotify() As Integer

        ' Sends each selected object to the task pane, using the selection manager's 1-based
        ' indices, then syncs the tree to the selection without opening the properties form.
        If SuspendNotifications = False Then

            Dim iSelMgr As SolidWorks.Interop.sldworks.SelectionMgr
            iSelMgr = iAssembly.SelectionManager
            Dim selCount As Long = iSelMgr.GetSelectedObjectCount()

            Dim i As Long

            For i = 1 To selCount
                Dim selType As Long = iSelMgr.GetSelectedObjectType2(i)
                Dim selectedObject As Object = iSelMgr.GetSelectedObject5(i)

                userAddin.AddSelectionToTaskPane(selectedObject, selType)
            Next i

            ShowSelItemProperties(False)

        End If

    End Function

    Private Function AssemblyDoc_AddItemNotify(ByVal EntityType As Integer, ByVal itemName As String) As Integer

        ' Marks the tree stale; RebuildCWFMTree(False) only exports if the tab is visible,
        ' otherwise TreeDirty waits for ActivateSWFeatureTree.
        If TreeBusy = False Then
            TreeDirty = True
            RebuildCWFMTree(False)
        End If


    End Function

    Private Function AssemblyDoc_RegenPostNotify() As Integer

        If TreeBusy = False Then
            TreeDirty = True
            RebuildCWFMTree(False)
        End If

    End Function

    Private Function AssemblyDoc_FileSaveAsNotify(ByVal FileName As String) As Integer

        Dim OldSourceFileName As String = ""

        If Not iDocument Is Nothing Then
            ' Only when the document carries a CW_SourceFile custom property is the old source
            ' moved to the new file name, using whichever EDMD module the UseNewIDX3Project option
            ' selects.
            If iDocument.Extension.CustomPropertyManager("").Get3("CW_SourceFile", True, OldSourceFileName, "") Then
                If cwOPTDEF.clsOptions.Instance.UseNewIDX3Project = False Then
                    EDMD.EDMDMain.SetExternalLocation(OldSourceFileName, FileName, True, cwOPTDEF.clsOptions.Instance.GetEDMDDecimalDelimiter())
                Else
                    EDMD3X.EDMDMain.SetExternalLocation2(OldSourceFileName, FileName, True, cwOPTDEF.clsOptions.Instance.GetEDMDDecimalDelimiter())
                End If
            End If
        End If


    End Function

    ''' <summary>
    ''' True once any rebuild has stored an export result, whether or not the tree control displayed
    ''' it.
    ''' </summary>
    Public Function HasTreeBeenBuilt() As Boolean
        If objRevisions Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function AddFeatureMgrTab() As Boolean
        '--- Add the CircuitWorks feature manager tab

        Dim objFMTabMgr As SolidWorks.Interop.sldworks.ModelViewManager
        Dim bmpRes As New SolidWorksTools.File.BitmapHandler
        Dim asm As System.Reflection.Assembly
        Dim strBitmapFile As String = ""
        Try
            ' The tab bitmap is an embedded resource of this assembly, written to a file because
            ' CreateFeatureMgrControl2 takes a file path.
            asm = System.Reflection.Assembly.GetAssembly(Me.GetType)
            strBitmapFile = bmpRes.CreateFileFromResourceBitmap("swCADFunc.FeatureManager.bmp", asm)

            objFMTabMgr = iDocument.ModelViewManager
            objSWFeatMgrTab = objFMTabMgr.CreateFeatureMgrControl2(strBitmapFile, "{7cbbe8d9-8f16-419a-8dc2-fcbdf9f6ffee}", "", "CircuitWorks", swFeatMgrPane_e.swFeatMgrPaneTop)
            If Not objSWFeatMgrTab Is Nothing Then
                ' The hosted control is taken as the tree type so its events are handled by the
                ' WithEvents field.
                objCWTree = objSWFeatMgrTab.GetControl()
                If Not objCWTree Is Nothing Then
                    objCWTree.ShownInCW(False)
                End If
                iDocument.FeatureManagerSplitterPosition = 0       'PreSelect CircuitWorks when drawing window opens
            End If
            AddFeatureMgrTab = True

        Catch ex As Exception
            DevComponents.DotNetBar.MessageBoxEx.Show("Error adding CircuitWorks Feature Manager: " & ex.ToString, "CircuitWorks", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            AddFeatureMgrTab = False
        Finally
            asm = Nothing
            bmpRes.Dispose()
        End Try
    End Function

    Private Function objSWFeatMgrTab_ActivateNotify(ByRef View As Object) As Integer

        ActivateSWFeatureTree()

    End Function

    ''' <summary>
    ''' Called when the tab becomes active; a rebuild happens only if model changes marked the tree
    ''' stale while it was hidden.
    ''' </summary>
    Public Sub ActivateSWFeatureTree()
        TreeVisible = True
        If TreeDirty = True And TreeBusy = False Then RebuildCWFMTree()
    End Sub

    Public Function RebuildCWFMTree(Optional ByVal ForceRebuild As Boolean = False) As Boolean

        Dim ExportSuccess As Boolean

        Dim HolesList As New cwUDTDEF.clsHolesList


        ' A call made during a rebuild returns False at once without touching the flags.
        If TreeBusy = True Then Return False Else TreeBusy = True
        Try

            ' Without ForceRebuild, nothing is exported unless the tab is visible and the tree is
            ' stale, and the method then returns the default False.
            If (TreeVisible And TreeDirty) Or ForceRebuild Then

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                If Not objCWTree Is Nothing Then objCWTree.Refresh()

                clsSWFunc.Instance().SetActiveDoc(iAssembly)

                ' A view-only assembly gets only a message; TreeDirty stays set, so the next
                ' activation tries again.
                If iAssembly.IsOpenedViewOnly Then
                    DevComponents.DotNetBar.MessageBoxEx.Show( _
                        cwLanguage.clsLanguage.langStr(1389), _
                            "CircuitWorks", _
                            System.Windows.Forms.MessageBoxButtons.OK, _
                            System.Windows.Forms.MessageBoxIcon.Exclamation)
                Else


                    'Check to verify there is an alignment assigned
                    Dim AssyAlign As Byte = clsSWFunc.Instance().GetCurrentAssyAlignment()


                    If AssyAlign = assyAlignmentUDF.NotDefined Then
                        ' When the wizard is cancelled the flags are reset here because the early
                        ' Return skips the TreeBusy reset after the Try block, although Finally
                        ' still restores the cursor.
                        If Not clsSWFunc.Instance().ShowExportWizard(True, False) Then
                            TreeDirty = True
                            TreeBusy = False
                            DevComponents.DotNetBar.MessageBoxEx.Show( _
                                cwLanguage.clsLanguage.langStr(1390), _
                                    "CircuitWorks", _
                                    System.Windows.Forms.MessageBoxButtons.OK, _
                                    System.Windows.Forms.MessageBoxIcon.Error)
                            Return False            'User elected to Cancel
                        End If
                    End If

                    If AssyAlign > 0 Then
                        'Display the ECAD tree
                        Dim AddOnFlag As Boolean = cwOPTDEF.clsOptions.Instance.AddOnExport 'we need to temporarily swap this to False for version 18, assemblies
                        ' AddOnExport is forced False only for the duration of this export and
                        ' then put back to the caller's setting.
                        cwOPTDEF.clsOptions.Instance.AddOnExport = False
                        objRevisions = clsSWFunc.Instance().ExportAssembly(ExportSuccess, True)
                        cwOPTDEF.clsOptions.Instance.AddOnExport = AddOnFlag

                        If ExportSuccess = True Then
                            MarkLibraryComponents(objRevisions.objECAD)
                            If Not objCWTree Is Nothing Then objCWTree.ShowData(objRevisions, 2, False)
                        End If

                        ' Cleared whether or not the export succeeded, so a failed export is not
                        ' retried until another notification or a forced rebuild.
                        TreeDirty = False

                    End If

                End If

            End If

        Catch ex As Exception
            DevComponents.DotNetBar.MessageBoxEx.Show( _
                     "Error enabling CircuitWorks Feature Manager: " & ex.ToString, _
                        "CircuitWorks", _
                            System.Windows.Forms.MessageBoxButtons.OK, _
                                System.Windows.Forms.MessageBoxIcon.Exclamation)
        Finally
            If Not IsNothing(objCWTree) Then
                objCWTree.showHidePicWaitOnTreeView(False)
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
        TreeBusy = False
        ' Reports the export result, so False also covers the cases where no export was attempted.
        Return ExportSuccess

    End Function

    ''' <summary>
    ''' Runs the library check on every component of the first board only; any exception stops the
    ''' loop and yields False.
    ''' </summary>
    Private Function MarkLibraryComponents(ByRef objECADin As cwUDTDEF.clsUDTDEF) As Boolean
        Try
            For I = 0 To objECADin.Boards(0).nComponents - 1
                cwDatabase.clsLibrary.Instance().IsComponentInLibrary(objECADin.Boards(0).Components(I), False, True, False, False)
            Next I
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function objSWFeatMgrTab_DeactivateNotify(ByRef View As Object) As Integer

        TreeVisible = False

    End Function

    Private Sub objCWTree_BuildinCAD() Handles objCWTree.BuildinCAD

        Dim iSelMgr As SolidWorks.Interop.sldworks.SelectionMgr
        Dim iSelObject As Object
        Dim swComponent As SolidWorks.Interop.sldworks.Component2

        ' Uses only the first selected object; the file opened is the component's model path, or
        ' the component's own path when it has no loaded model document.
        iSelMgr = iAssembly.SelectionManager
        iSelObject = iSelMgr.GetSelectedObject5(1)
        swComponent = iSelMgr.GetSelectedObjectsComponent2(1)

        If Not swComponent Is Nothing Then
            Dim iModel As SolidWorks.Interop.sldworks.ModelDoc2

            iModel = swComponent.GetModelDoc

            clsSWFunc.Instance().OpenCADPart(If(iModel Is Nothing, swComponent.GetPathName, iModel.GetPathName), "")
        End If

    End Sub

    Private Sub objCWTree_NodeChanged(ByVal Rev As Integer, ByVal Node As String, ByVal Cpt As Integer, ByVal Inst As Integer) Handles objCWTree.NodeChanged

        UpdateSWProperties(Node, Cpt, Inst)

    End Sub

    Private Sub ctlUDTTree_UpdateRefDes() Handles objCWTree.UpdateRefDes

        ' After the tree is refreshed, the pending reference-designator pairs are handed to the
        ' add-in and then cleared so the same pairs are not applied twice.
        If Not objCWTree.IsDisposed Then
            objCWTree.RefreshTree("CO", True, True)
        End If

        If objRevisions.nSelectedItems > 0 Then userAddin.ShowProperties(objRevisions, False)
        If objCWTree.RefDesPairList.Count > 0 Then
            userAddin.UpdateComponentRefDes(objRevisions, objCWTree.RefDesPairList)
            objCWTree.RefDesPairList.Clear()
        End If


    End Sub

    Private Sub objCWTree_NodeSelected() Handles objCWTree.NodeSelected

        Dim Rev As Integer
        Dim Node As String
        Dim Cpt As Integer
        Dim Inst As Integer

        ' Uses only the first selected tree item; its component and instance numbers are 1-based,
        ' as ZoomSelected expects.
        Rev = objRevisions.selectedItems(0).revisionID
        Node = objRevisions.selectedItems(0).nodeType
        Cpt = objRevisions.selectedItems(0).cptID
        Inst = objRevisions.selectedItems(0).instID

        '"CO" = ECAD component, "TS" = test point
        ZoomSelected(Node, Cpt, Inst)

        ' Selects the item in the model without the zoom flag, then refreshes the properties pane
        ' without showing the form.
        userAddin.ShowProperties(objRevisions, False)

    End Sub

    Private Sub objCWTree_Properties() Handles objCWTree.Properties
        userAddin.ShowProperties(objRevisions, True)
    End Sub

    Private Sub objCWTree_ZoomExtents() Handles objCWTree.ZoomExtents
        clsSWFunc.Instance().ZoomExtents()
    End Sub

    Private Sub objCWTree_ZoomSelected() Handles objCWTree.ZoomSelected

        Dim Rev As Integer
        Dim Node As String
        Dim Cpt As Integer
        Dim Inst As Integer

        Rev = objRevisions.selectedItems(0).revisionID
        Node = objRevisions.selectedItems(0).nodeType
        Cpt = objRevisions.selectedItems(0).cptID
        Inst = objRevisions.selectedItems(0).instID

        '"CO" = ECAD component, "TS" = test point
        ZoomSelected(Node, Cpt, Inst, True)

    End Sub

    Public Sub ShowSelItemProperties(ByVal ShowForm As Boolean)

        Dim SWName As String = ""
        Dim CWId As String = ""

        Try

            ' Asking for the form with no export yet forces a rebuild first, so objRevisions can
            ' be filled.
            If objRevisions Is Nothing Then
                If ShowForm = True Then RebuildCWFMTree(True)
            End If

            Dim swFunc As clsSWFunc = clsSWFunc.Instance()
            Dim PrName As String = ""
            Dim PrNumber As String = ""
            Dim PrRefDes As String = ""

            If swFunc.GetSelectedItemProperties(PrName, PrNumber, PrRefDes, CWId, SWName) Then

                ' When the selected entity carries no stored ID, it is found by matching its
                ' SolidWorks name against instance features.
                If CWId = "" And Not SWName = "" Then
                    CWId = IDfromCADID(SWName)
                End If

                If Not CWId = "" Then
                    ' The ID is "node,component,instance" with 0-based numbers while tree tags are
                    ' "1,node,component,instance" with 1-based numbers; for example "CO,3,0"
                    ' becomes the tag "1,CO,4,1".
                    Dim CWIdFields As String() = Split(CWId, ",")
                    Dim Node As String = CWIdFields(0)
                    Dim Cpt As Integer = CInt(CWIdFields(1))
                    Dim Inst As Integer = CInt(CWIdFields(2))

                    If Not objCWTree Is Nothing Then
                        objCWTree.FindNodeByTag("1," & Node & "," & CStr(Cpt + 1) & "," & CStr(Inst + 1))
                    End If

                    userAddin.ShowProperties(objRevisions, ShowForm)

                End If


            End If


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Linear scan of the first board; the first instance whose feature name matches wins, giving a
    ''' 0-based ID such as "CO,2,5", and "" when there is no export or no match.
    ''' </summary>
    Private Function IDfromCADID(ByVal SWNameIn As String) As String

        If objRevisions Is Nothing Then
            Return ""
        End If

        For Componentcntr = 0 To objRevisions.objECAD.Boards(0).nComponents - 1

            For InstanceCntr = 0 To objRevisions.objECAD.Boards(0).Components(Componentcntr).nInstances - 1
                If objRevisions.objECAD.Boards(0).Components(Componentcntr).Instances(InstanceCntr).AssociatedCADFeature = SWNameIn Then
                    Return "CO," & Componentcntr & "," & InstanceCntr
                End If

            Next

        Next

        Return ""

    End Function

    ''' <summary>
    ''' CptNoIn and InstNoIn are 1-based tree numbers; for example component 4, instance 1 reads
    ''' Components(3).Instances(0) and stores CID "CO,3,0". Only "CO" nodes do anything.
    ''' </summary>
    Public Sub UpdateSWProperties(ByVal NodeIn As String, ByVal CptNoIn As Integer, ByVal InstNoIn As Integer, Optional ByVal RefreshCWTree As Boolean = True)

        Try

            If NodeIn = "CO" Then     '"CO" = ECAD component, "TS" = test point, "CH" = change

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                Dim Success As Boolean
                Dim RefDes As String
                Dim CID As String

                Dim CptName As String = objRevisions.objECAD.Boards(0).Components(CptNoIn - 1).Name  '+++ V12 Rel 6 fix
                Dim PartNo As String = ""
                Dim DB As String = ""

                ' An instance node writes its reference designator and ID; InstNoIn 0 means the
                ' component node itself, handled through its first instance.
                If InstNoIn > 0 Then
                    RefDes = objRevisions.objECAD.Boards(0).Components(CptNoIn - 1).Instances(InstNoIn - 1).RefDes
                    CID = "CO," & CptNoIn - 1 & "," & InstNoIn - 1
                    Success = clsSWFunc.Instance().SetSelectedItemProperties("", "", RefDes, CID)
                Else
                    CptName = objRevisions.objECAD.Boards(0).Components(CptNoIn - 1).Name
                    PartNo = objRevisions.objECAD.Boards(0).Components(CptNoIn - 1).PartNumber
                    Dim FeatureName As String = objRevisions.objECAD.Boards(0).Components(CptNoIn - 1).Instances(0).AssociatedCADFeature
                    Dim FeatureOnTop As Boolean = objRevisions.objECAD.Boards(0).Components(CptNoIn - 1).Instances(0).OnTop
                    ' Suppressed while the component's first-instance feature is selected, so that
                    ' this selection does not trigger AssemblyDoc_NewSelectionNotify.
                    SuspendNotifications = True
                    Success = clsSWFunc.Instance().ZoomByName(FeatureName, FeatureOnTop, True)
                    Success = clsSWFunc.Instance().SetSelectedItemProperties(CptName, PartNo, "", "")
                    SuspendNotifications = False
                End If


                ' On success the tree is refreshed unless the caller opted out; on failure the
                ' cursor is reset before the message box so it is not left waiting.
                If Success Then
                    If RefreshCWTree = True Then objCWTree.RefreshTree("CO", True, True)
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Else
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

                    DevComponents.DotNetBar.MessageBoxEx.Show( _
                        cwLanguage.clsLanguage.langStr(502, "CircuitWorks"), _
                            "CircuitWorks", _
                                System.Windows.Forms.MessageBoxButtons.OK, _
                                    System.Windows.Forms.MessageBoxIcon.Exclamation)
                End If

            End If



        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Cpt and Inst are 1-based; when either is 0, such as a component node with instance 0, the
    ''' component selection is cleared instead. The third argument to ZoomByName is Not Zoom.
    ''' </summary>
    Public Sub ZoomSelected(ByVal Node As String, ByVal Cpt As Integer, ByVal Inst As Integer, Optional ByVal Zoom As Boolean = False)

        Try

            Dim ItemName As String
            Dim OnTop As Boolean

            Select Case Node

                Case "CO"   '"CO" = ECAD component, "TS" = test point, "CH" = change

                    'Sort out offset problem
                    If Cpt > 0 And Inst > 0 Then
                        ItemName = objRevisions.objECAD.Boards(0).Components(Cpt - 1).Instances(Inst - 1).AssociatedCADFeature
                        OnTop = objRevisions.objECAD.Boards(0).Components(Cpt - 1).Instances(Inst - 1).OnTop

                        ' A feature that cannot be found by name is reported by name in a message
                        ' box.
                        If clsSWFunc.Instance().ZoomByName(ItemName, OnTop, Not Zoom) = False Then
                            DevComponents.DotNetBar.MessageBoxEx.Show( _
                                cwLanguage.clsLanguage.langStr(506, ItemName), _
                                    "CircuitWorks", _
                                        System.Windows.Forms.MessageBoxButtons.OK, _
                                            System.Windows.Forms.MessageBoxIcon.Exclamation)

                        End If

                    Else
                        clsSWFunc.Instance().ClearComponentSelection()

                    End If


            End Select

        Catch ex As Exception

        End Try
    End Sub

End Class
