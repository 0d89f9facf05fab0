' Brings the board part of an open SolidWorks assembly into line with a set of board changes by
' deleting, redrawing and re-creating its features. UpdateBoardEntities checks its inputs, saves
' the assembly and suspends assembly notifications. It then walks the board component's feature
' tree: it redraws the board outline and depth, redraws or deletes the hole sketches, and deletes
' changed keep-in, keep-out and group features, restarting the walk after each such deletion.
' After the walk it edits the board as a part and calls ModelGeometry for each hole kind and
' changed item still to be modelled. An optional two-letter code limits all of this to one kind of
' item.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports cwOPTDEF
Imports cwUDTDEF
Partial Public Class clsSWFunc

#Region "Update Board Entities"
    ''' <summary>
    ''' objBoardChangesIn carries the items that differ, each with a Changed state. objNewBoard
    ''' carries the whole new board, whose outline and holes are drawn when the existing sketches
    ''' are redrawn. itemToUpdate is either empty, meaning every kind of item, or comma-separated
    ''' text whose first part is a two-letter code such as "RK" or "PH" that limits the work to one
    ''' kind. The result is True only when the board feature was found and the update ran to the
    ''' end.
    ''' </summary>
    Public Function UpdateBoardEntities(ByVal BoardFileName As String, ByVal objBoardChangesIn As clsBoard, ByVal objNewBoard As clsBoard, ByVal itemToUpdate As String) As Boolean
        ' Set once the first board feature has been redrawn. It survives restarts of the walk, so
        ' a later board feature with another name is deleted rather than redrawn.
        Dim BoardOutlineRedrawn As Boolean
        Dim CompFound As Boolean
        Dim BoardComp As SolidWorks.Interop.sldworks.Component2
        Dim CompSketchFeat As SolidWorks.Interop.sldworks.Feature
        Dim nErrors As Integer, nWarnings As Integer
        Dim ParentFeature As SolidWorks.Interop.sldworks.Feature
        ' True when the feature being handled is an Extrusion, Cut or Boss whose parent sketch has
        ' been selected and must be deleted along with it.
        Dim DeleteParentFeature As Boolean
        Dim ComponentType As cwUDTDEF.clsBaseComponent.ComponentType
        ' Set by the non-plated hole case once a non-plated hole feature has been redrawn or
        ' deleted in the current walk. A set flag makes any further feature of that kind be
        ' deleted, and it stops the non-plated holes from being modelled again after the walk.
        Dim NonPlatedHolesChanged As Boolean = False
        ' The plated-hole counterpart of NonPlatedHolesChanged, kept by the SK_PLATEDHOLE case and
        ' read by the plated-hole block after the walk.
        Dim PlatedHolesChanged As Boolean = False
        ' True once any item has been modelled again after the walk; one of the two conditions for
        ' a True result.
        Dim GeometryRemodelled As Boolean = False
        Dim NewFeatureName As String
        Dim ItemName As String
        ' Name of the board feature that was redrawn, so that the same feature is recognised by
        ' name after a restart and left alone.
        Dim BoardFeatName As String = ""
        ' Upper-case names of the features met in the current walk, cleared before each restart.
        ' GetFeatureName receives it when the new features are named, so it reflects the tree as
        ' last walked, including hole features deleted during that walk.
        Dim FeatureNames As List(Of String) = New List(Of String)
        ' Set for any feature of the listed board types met while walking, whether or not that
        ' feature was changed.
        Dim BoardFeatureSeen As Boolean = False
        ' Set only when the board feature itself is met; without it the function returns False
        ' straight after the walk.
        Dim BoardFound As Boolean = False
        ' Alignment returned by GetCurrentAssyAlignment; it chooses the sketch plane and is passed
        ' to every ModelGeometry call.
        Dim currentAlignment As Byte
        Dim sketchRefPlane As String
        Dim objModelDoc As ModelDoc2 = Nothing
        Dim i As Integer
        Dim vPlanePoint As Object
        ' Three coordinates, indexes 0 to 2, reused for each hole position; the third is set to 0
        ' before every use.
        Dim planePoint(2) As Double
        ' swMath builds the points whose hole positions are mapped into the sketch.
        Dim swMath As MathUtility, swMathPt As MathPoint
        Dim swDef As IExtrudeFeatureData2
        Dim j As Integer
        ' Model-to-sketch transform of the open hole sketch, read once per redraw and applied to
        ' every hole position.
        Dim transform As MathTransform
        ' Colour components filled in by GetGeometryColour before each ModelGeometry call and
        ' handed on unchanged.
        Dim r As Byte, g As Byte, b As Byte, t As Byte

        ' Without a change set there is nothing to compare, so the function returns False before
        ' any SolidWorks call.
        If objBoardChangesIn Is Nothing Then
            UpdateBoardEntities = False
            Exit Function
        End If

        ' Pads, traces, vias and filled areas are not updated here. Any of them in the changes, or
        ' traces, vias or filled areas in the new board, make the function return False with the
        ' model untouched.
        If objBoardChangesIn.nPads > 0 Or objBoardChangesIn.nTraces > 0 Or objBoardChangesIn.nVias > 0 Or objBoardChangesIn.nFilledAreas > 0 Or objBoardChangesIn.nPads > 0 Or objNewBoard.nTraces > 0 Or objNewBoard.nVias > 0 Or objNewBoard.nFilledAreas > 0 Then
            UpdateBoardEntities = False
            Exit Function
        End If

        ' Only the hole redraws use this utility, to create the points that are mapped through the
        ' sketch transform.
        swMath = objSWApp.GetMathUtility()

        Dim pos As Integer
        Dim BoardType As Integer
        ' An empty itemToUpdate means all kinds of item. Otherwise it must have at least three
        ' comma-separated parts, the last two whole numbers: "RK,3,1" leaves "RK" in itemToUpdate
        ' with pos 3 and BoardType 1. Fewer parts make the indexing throw, and non-numeric parts
        ' make CInt throw.
        If Not itemToUpdate = "" Then
            Dim sa As String() = Split(itemToUpdate, ",")
            itemToUpdate = sa(0)
            pos = CInt(sa(1))
            BoardType = CInt(sa(2))
        End If

        'Get component
        BoardComp = GetComponentByName(BoardFileName, CompFound)

        ' CompFound is set by GetComponentByName. If the component named by BoardFileName is
        ' absent, control goes straight to the final Else and returns False without saving or
        ' suspending notifications.
        If CompFound Then
            'Update board geometry

            objModelDoc = GetActiveModelDoc2()

            'Check if there is a .sldasm open
            If Not IsNothing(objModelDoc) Then
                ' When the active document is not an assembly, the shared objSWModel is tried
                ' instead; the check below still rejects it unless it is an assembly.
                If (objModelDoc.GetType <> swDocumentTypes_e.swDocASSEMBLY) Then
                    objModelDoc = objSWModel
                End If
            End If

            ' SetAddToDB(True) makes the sketch entities drawn later go straight into the model
            ' without snapping to nearby geometry. The null-conditional call does nothing when no
            ' document exists, and the check that follows then ends the function.
            objModelDoc?.SetAddToDB(True)

            If objModelDoc Is Nothing Then
                UpdateBoardEntities = False
                Exit Function
            End If

            ' The board is edited in the context of an assembly, so a part or drawing document
            ' ends the function here.
            If objModelDoc.GetType <> swDocumentTypes_e.swDocASSEMBLY Then
                UpdateBoardEntities = False
                Exit Function
            End If

            'Determine which plane the sketch should be created on
            'The following function has 3 possible return values
            '0 = Assembly is ambiguously located or in error
            '1 = Assembly is created with the board and substrate touching the origin
            '2 = Assembly is created with the substrate touching the origin and the board on the other side of the substrate
            currentAlignment = GetCurrentAssyAlignment()

            'Return if the assembly is ambiguously located or in error
            If currentAlignment = assyAlignmentUDF.NotDefined Then
                UpdateBoardEntities = False
                Exit Function

            End If

            ' Every return after this point sets SuspendNotifications back to False: the one taken
            ' when no board feature is found and the ones at the end.
            If Not AssyEventHandler Is Nothing Then AssyEventHandler.SuspendNotifications = True

            Dim swAssy As SolidWorks.Interop.sldworks.AssemblyDoc
            ' swAssy is the same document viewed as an AssemblyDoc; it is used only for the save
            ' below.
            swAssy = objModelDoc
            ' Saves the assembly before any feature is deleted. The option skips the
            ' rebuild during the save.
            Dim SaveOK As Boolean = swAssy.Save3(swSaveAsOptions_e.swSaveAsOptions_AvoidRebuildOnSave, nErrors, nWarnings)

            ' objSWBoardModel starts as the assembly and is switched to the board's own part
            ' document once the outline is redrawn. The board deletions go through it, while the
            ' other deletions and all remodelling go through objSWModel.
            objSWBoardModel = objModelDoc

' Restart point for the feature walk. Deleting a feature changes the component's feature tree, so
' the walk begins again from the first feature after every keep-in, keep-out or group deletion.
' Both hole flags are reset on each restart. BoardOutlineRedrawn is not reset, so the board feature
' redrawn before the restart is passed over by its name.
RESTART_FEATURE_WALK:
            NonPlatedHolesChanged = False
            PlatedHolesChanged = False

            ' The walk visits only the board component's features, starting at its first one each
            ' time.
            CompSketchFeat = BoardComp.FirstFeature()

            While Not CompSketchFeat Is Nothing
                ' Every feature's name is recorded, suppressed ones included, before any type
                ' check.
                FeatureNames.Add(CompSketchFeat.Name.ToUpper)

                ' Suppressed features are passed over, so an item whose feature is suppressed is
                ' neither deleted nor redrawn.
                If (CompSketchFeat.IsSuppressed = False) Then

                    ' Only features with these five type names are looked at; features of any
                    ' other type name are skipped.
                    Select Case CompSketchFeat.GetTypeName
                        Case "ProfileFeature", "Extrusion", "Cut", "Boss", "SMBaseFlange"
                            ' The component type is derived from the feature name, which the same
                            ' configured names are then stripped from below.
                            ComponentType = FeatureTypeFromName(CompSketchFeat.Name)
                            ' The item name as the export gives it: the feature's name without the
                            ' configured name, e.g. "Keepout 3" gives "3", and "Keepout" alone itself.
                            ItemName = Replace(CompSketchFeat.Name, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(ComponentType), "", , , CompareMethod.Binary).TrimStart(" "c)
                            ' The Replace above is case-sensitive, so the configured name is only
                            ' stripped when its case matches the feature name exactly.
                            If ItemName = "" Then ItemName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(ComponentType)
                            ' Only these board types are handled. For any other type the feature
                            ' is left unselected and untouched.
                            If ComponentType = clsBaseComponent.ComponentType.SK_BOARD Or ComponentType = clsBaseComponent.ComponentType.SK_NONPLATEDHOLE Or ComponentType = clsBaseComponent.ComponentType.SK_PLATEDHOLE Or ComponentType = clsBaseComponent.ComponentType.SK_COMPONENTGROUP Or ComponentType = clsBaseComponent.ComponentType.SK_COMPONENTKEEPIN Or ComponentType = clsBaseComponent.ComponentType.SK_COMPONENTKEEPOUT Or ComponentType = clsBaseComponent.ComponentType.SK_HOLEKEEPOUT Or ComponentType = clsBaseComponent.ComponentType.SK_OUTLINEKEEPOUT Or ComponentType = clsBaseComponent.ComponentType.SK_ROUTEKEEPIN Or ComponentType = clsBaseComponent.ComponentType.SK_ROUTEKEEPOUT Or ComponentType = clsBaseComponent.ComponentType.SK_SILKSCREENKEEPOUT Or ComponentType = clsBaseComponent.ComponentType.SK_TESTPOINTKEEPOUT Or ComponentType = clsBaseComponent.ComponentType.SK_TRACEKEEPOUT Or ComponentType = clsBaseComponent.ComponentType.SK_VIAKEEPOUT Or ComponentType = clsBaseComponent.ComponentType.SK_SOLDERMASKKEEPOUT Then
                                'Set the feature to the parent sketch then delete both
                                If (CompSketchFeat.GetTypeName = "Extrusion" Or CompSketchFeat.GetTypeName = "Cut" Or CompSketchFeat.GetTypeName = "Boss") Then
                                    ' For an Extrusion, Cut or Boss, the first parent is taken as
                                    ' its sketch and made the only selection. DeleteParentFeature
                                    ' tells the cases below to delete that sketch as well.
                                    ' ParentFeature keeps its last value when this branch is not
                                    ' taken, so it must only be used while DeleteParentFeature is
                                    ' True.
                                    ParentFeature = CType(CompSketchFeat.GetParents(0), Feature)
                                    ParentFeature.Select(False)
                                    DeleteParentFeature = True
                                Else
                                    ' A ProfileFeature or SMBaseFlange has no separate sketch to
                                    ' delete. Select(True) adds it to the current selection, and
                                    ' each case that deletes it first selects it again with
                                    ' Select(False).
                                    CompSketchFeat.Select(True)
                                    DeleteParentFeature = False
                                End If
                                ' Any listed board type counts here, whether or not it is changed
                                ' below, and this alone is enough for a True result later.
                                BoardFeatureSeen = True

                                Select Case ComponentType
                                    Case clsBaseComponent.ComponentType.SK_BOARD
                                        ' BoardFound gates everything after the walk; the redraw
                                        ' below still depends on the change set carrying a board
                                        ' shape.
                                        BoardFound = True

                                        'Board outline changes only
                                        If itemToUpdate = "" Or itemToUpdate = "BD" Then
                                            ' A missing board shape, or one with no extrusions,
                                            ' leaves the board feature as it is.
                                            If Not objBoardChangesIn.Shape Is Nothing Then
                                                If objBoardChangesIn.Shape.nExtrusions > 0 Then
                                                    'Delete board sketch entities recreate with new entities
                                                    If Not BoardOutlineRedrawn = True Then
                                                        ' The outline is replaced in two steps: the old
                                                        ' sketch entities are removed, then
                                                        ' objNewBoard.Shape is drawn with offsets 0, 0,
                                                        ' whereas the hole redraws pass positions mapped
                                                        ' through a transform.
                                                        DeleteActiveBoardSketchEntities()
                                                        DrawSketchElements(objNewBoard.Shape, 0, 0)

                                                        ' InsertSketch(True) leaves the sketch and rebuilds.
                                                        ' From here objSWBoardModel is the board's part
                                                        ' document, and later board deletions use it.
                                                        objSWBoardModel.SketchManager.InsertSketch(True)
                                                        objSWBoardModel = BoardComp.GetModelDoc2

                                                        Try

                                                            ' The depth is set only when the definition is
                                                            ' extrude data. AccessSelections has to come before
                                                            ' ModifyDefinition, and the API takes metres, so a
                                                            ' Height of 1.6 gives a depth of 0.0016. Any
                                                            ' exception in this block is caught and ignored, so
                                                            ' the outline redraw is kept even if the depth
                                                            ' change fails.
                                                            swDef = CompSketchFeat.GetDefinition
                                                            If TypeOf (swDef) Is IExtrudeFeatureData2 Then
                                                                swDef.AccessSelections(GetActiveModelDoc2(), BoardComp)
                                                                swDef.SetDepth(True, objBoardChangesIn.Height / 1000)
                                                                CompSketchFeat.ModifyDefinition(swDef, GetActiveModelDoc2(), BoardComp)
                                                            End If
                                                        Catch
                                                        End Try
                                                        ' Marks the redraw as done and keeps the feature's
                                                        ' name, so a restart neither redraws nor deletes
                                                        ' this same feature.
                                                        BoardOutlineRedrawn = True
                                                        BoardFeatName = CompSketchFeat.Name
                                                    ElseIf Not CompSketchFeat.Name = BoardFeatName Then
                                                        ' A further board feature, not the one redrawn above
                                                        ' and met again after a restart, is deleted. Select(False)
                                                        ' replaces the selection, so only this feature is
                                                        ' deleted, then its sketch on its own.
                                                        CompSketchFeat.Select(False)
                                                        objSWBoardModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWBoardModel.EditDelete()
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                    Case clsBaseComponent.ComponentType.SK_KEEPOUT_TECH

                                    Case clsBaseComponent.ComponentType.SK_CUTOUT

                                    Case clsBaseComponent.ComponentType.SK_ROUTEKEEPIN
                                        'Board Route KeepIns only
                                        If itemToUpdate = "" Or itemToUpdate = "RI" Then
                                            ' Example: with route keep-ins "1" and "2" both
                                            ' changed, the first walk meets "1", deletes it and
                                            ' restarts; the second walk deletes "2" and restarts;
                                            ' the third walk finds neither and runs on to the end
                                            ' of the tree.
                                            If objBoardChangesIn.nRouteKeepIns > 0 Then
                                                For j = 0 To objBoardChangesIn.nRouteKeepIns - 1
                                                    ' The item's name must equal the feature's item
                                                    ' name in whole, so item "1" does not match the
                                                    ' feature of item "10". Only items not marked
                                                    ' NOT_CHANGED are deleted, as only those are
                                                    ' modelled again after the walk.
                                                    If ItemName = objBoardChangesIn.RouteKeepIns(j).Name And Not objBoardChangesIn.RouteKeepIns(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        ' The feature is selected on its own and deleted,
                                                        ' then its parent sketch if it has one.
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        ' Rebuilds before the restart, so the next walk
                                                        ' starts from the tree as it stands after the
                                                        ' deletion.
                                                        objSWModel.EditRebuild3()
                                                        ' Cleared because the restarted walk adds every
                                                        ' remaining name again; without it names would be
                                                        ' listed twice.
                                                        FeatureNames.Clear()
                                                        ' The GoTo leaves the For loop at once, so at most
                                                        ' one feature is deleted per walk.
                                                        GoTo RESTART_FEATURE_WALK
                                                    End If
                                                Next
                                            End If
                                        End If

                                    Case clsBaseComponent.ComponentType.SK_COMPONENTKEEPIN
                                        'Board Component KeepIns only
                                        If itemToUpdate = "" Or itemToUpdate = "CI" Then
                                            If objBoardChangesIn.nCompKeepIns > 0 Then
                                                ' Matches go by item name only. The changed items
                                                ' are modelled again after the walk by the component
                                                ' keep-in loop, from objBoardChangesIn.CompKeepIns.
                                                For j = 0 To objBoardChangesIn.nCompKeepIns - 1
                                                    If ItemName = objBoardChangesIn.CompKeepIns(j).Name And Not objBoardChangesIn.CompKeepIns(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        objSWModel.EditRebuild3()
                                                        FeatureNames.Clear()
                                                        GoTo RESTART_FEATURE_WALK
                                                    End If
                                                Next
                                            End If
                                        End If

                                    Case clsBaseComponent.ComponentType.SK_ROUTEKEEPOUT
                                        'Board Route KeepOuts only
                                        If itemToUpdate = "" Or itemToUpdate = "RK" Then
                                            If objBoardChangesIn.nRouteKeepOuts > 0 Then
                                                For j = 0 To objBoardChangesIn.nRouteKeepOuts - 1
                                                    ' Unchanged route keep-outs keep their features, and
                                                    ' the route keep-out loop after the walk skips them
                                                    ' too, so they are neither deleted nor added a
                                                    ' second time.
                                                    If ItemName = objBoardChangesIn.RouteKeepOuts(j).Name And Not objBoardChangesIn.RouteKeepOuts(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        objSWModel.EditRebuild3()
                                                        FeatureNames.Clear()
                                                        GoTo RESTART_FEATURE_WALK
                                                    End If
                                                Next
                                            End If
                                        End If


                                    Case clsBaseComponent.ComponentType.SK_COMPONENTKEEPOUT
                                        'Board Component KeepOuts only
                                        If itemToUpdate = "" Or itemToUpdate = "CK" Then
                                            If objBoardChangesIn.nCompKeepOuts > 0 Then
                                                For j = 0 To objBoardChangesIn.nCompKeepOuts - 1
                                                    ' An item that has no feature yet finds no match
                                                    ' here and is simply modelled after the walk.
                                                    If ItemName = objBoardChangesIn.CompKeepOuts(j).Name And Not objBoardChangesIn.CompKeepOuts(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        objSWModel.EditRebuild3()
                                                        FeatureNames.Clear()
                                                        GoTo RESTART_FEATURE_WALK
                                                    End If
                                                Next
                                            End If
                                        End If


                                    Case clsBaseComponent.ComponentType.SK_VIAKEEPOUT
                                        'VIA KEEPOUTS
                                        If itemToUpdate = "" Or itemToUpdate = "VK" Then
                                            If objBoardChangesIn.nViaKeepOuts > 0 Then
                                                For j = 0 To objBoardChangesIn.nViaKeepOuts - 1
                                                    ' Each changed via keep-out with a feature costs one
                                                    ' full walk plus a rebuild, so n such items give n
                                                    ' restarts before the walk can finish.
                                                    If ItemName = objBoardChangesIn.ViaKeepOuts(j).Name And Not objBoardChangesIn.ViaKeepOuts(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        objSWModel.EditRebuild3()
                                                        FeatureNames.Clear()
                                                        GoTo RESTART_FEATURE_WALK
                                                    End If
                                                Next
                                            End If
                                        End If


                                    Case clsBaseComponent.ComponentType.SK_TRACEKEEPOUT
                                        'TRACE KEEPOUTS
                                        If itemToUpdate = "" Or itemToUpdate = "TK" Then
                                            If objBoardChangesIn.nTraceKeepOuts > 0 Then
                                                For j = 0 To objBoardChangesIn.nTraceKeepOuts - 1
                                                    ' ItemName was worked out for this feature before
                                                    ' the type switch, so it is the same for every j;
                                                    ' only the item side of the comparison changes.
                                                    If ItemName = objBoardChangesIn.TraceKeepOuts(j).Name And Not objBoardChangesIn.TraceKeepOuts(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        objSWModel.EditRebuild3()
                                                        FeatureNames.Clear()
                                                        GoTo RESTART_FEATURE_WALK
                                                    End If
                                                Next
                                            End If
                                        End If


                                    Case clsBaseComponent.ComponentType.SK_TESTPOINTKEEPOUT
                                        'TEST POINT KEEPOUTS
                                        If itemToUpdate = "" Or itemToUpdate = "PK" Then
                                            If objBoardChangesIn.nTestPKeepOuts > 0 Then
                                                For j = 0 To objBoardChangesIn.nTestPKeepOuts - 1
                                                    ' The code for test point keep-outs is "PK", which
                                                    ' is distinct from the plated hole code "PH".
                                                    If ItemName = objBoardChangesIn.TestPKeepOuts(j).Name And Not objBoardChangesIn.TestPKeepOuts(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        objSWModel.EditRebuild3()
                                                        FeatureNames.Clear()
                                                        GoTo RESTART_FEATURE_WALK
                                                    End If
                                                Next
                                            End If
                                        End If


                                    Case clsBaseComponent.ComponentType.SK_SILKSCREENKEEPOUT
                                        'SILK KEEPOUTS
                                        If itemToUpdate = "" Or itemToUpdate = "SK" Then
                                            If objBoardChangesIn.nSilkKeepOuts > 0 Then
                                                For j = 0 To objBoardChangesIn.nSilkKeepOuts - 1
                                                    ' Silkscreen keep-outs follow the same
                                                    ' delete-and-restart rule under the code "SK".
                                                    If ItemName = objBoardChangesIn.SilkKeepOuts(j).Name And Not objBoardChangesIn.SilkKeepOuts(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        objSWModel.EditRebuild3()
                                                        FeatureNames.Clear()
                                                        GoTo RESTART_FEATURE_WALK
                                                    End If
                                                Next
                                            End If
                                        End If


                                    Case clsBaseComponent.ComponentType.SK_HOLEKEEPOUT
                                        'HOLE KEEPOUTS
                                        If itemToUpdate = "" Or itemToUpdate = "HK" Then
                                            If objBoardChangesIn.nHoleKeepOuts > 0 Then
                                                For j = 0 To objBoardChangesIn.nHoleKeepOuts - 1
                                                    ' Hole keep-out changes only touch hole keep-out
                                                    ' features; the plated and non-plated hole features
                                                    ' are handled by their own cases.
                                                    If ItemName = objBoardChangesIn.HoleKeepOuts(j).Name And Not objBoardChangesIn.HoleKeepOuts(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        objSWModel.EditRebuild3()
                                                        FeatureNames.Clear()
                                                        GoTo RESTART_FEATURE_WALK
                                                    End If
                                                Next
                                            End If
                                        End If

                                    Case clsBaseComponent.ComponentType.SK_OUTLINEKEEPOUT
                                        'OutlineKeepOuts
                                        If itemToUpdate = "" Or itemToUpdate = "OO" Then
                                            ' Outline keep-outs are counted by nOtherOutlines and
                                            ' stored in OtherOutlines, under the code "OO".
                                            If objBoardChangesIn.nOtherOutlines > 0 Then
                                                For j = 0 To objBoardChangesIn.nOtherOutlines - 1
                                                    If ItemName = objBoardChangesIn.OtherOutlines(j).Name And Not objBoardChangesIn.OtherOutlines(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        objSWModel.EditRebuild3()
                                                        FeatureNames.Clear()
                                                        GoTo RESTART_FEATURE_WALK
                                                    End If
                                                Next
                                            End If
                                        End If


                                    Case clsBaseComponent.ComponentType.SK_COMPLEXDRILLINFO
                                        'ComplexDrillInfo

                                    Case clsBaseComponent.ComponentType.SKETCH
                                        'Sketch
                                    Case clsBaseComponent.ComponentType.SK_ARCLINE

                                    Case clsBaseComponent.ComponentType.SK_NONPLATEDHOLE
                                        If itemToUpdate = "" Or itemToUpdate = "NH" Then
                                            If objBoardChangesIn.nNonPlatedHoles > 0 Then
                                                ' All non-plated holes share one feature. It is
                                                ' deleted with its sketch when the new board has no
                                                ' non-plated holes, when every hole is filtered out,
                                                ' or when a non-plated hole feature was already
                                                ' handled in this walk. The flag is then set so the
                                                ' holes are not modelled again, and Exit Select
                                                ' moves on to the next feature without a restart.
                                                If objNewBoard.nNonPlatedHoles = 0 Or objNewBoard.AreAllHolesFilteredOut(False) Or NonPlatedHolesChanged Then
                                                    'delete all the holes
                                                    CompSketchFeat.Select(False)
                                                    objSWModel.EditDelete()
                                                    If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                        ParentFeature.Select(False)
                                                        objSWModel.EditDelete()
                                                    End If
                                                    NonPlatedHolesChanged = True
                                                    Exit Select
                                                End If
                                                'First delete the existing outlines
                                                DeleteActiveSketchEntities()

                                                ' Otherwise the existing sketch is emptied and
                                                ' redrawn from objNewBoard with every hole not
                                                ' filtered out. The transform is read from the
                                                ' active sketch, so a sketch must be open for
                                                ' editing at this point.
                                                transform = objSWModel.GetActiveSketch2().ModelToSketchTransform

                                                For i = 0 To objNewBoard.nNonPlatedHoles - 1
                                                    If (objNewBoard.NonPlatedHoles(i).IsFilteredOut = False) Then
                                                        ' Hole positions are taken as model coordinates with
                                                        ' z at 0. Each point is mapped through the
                                                        ' transform, and DrawSketchElements places the
                                                        ' hole's shape at the resulting sketch x and y.
                                                        planePoint(0) = objNewBoard.NonPlatedHoles(i).Xpos
                                                        planePoint(1) = objNewBoard.NonPlatedHoles(i).Ypos
                                                        planePoint(2) = 0

                                                        swMathPt = swMath.CreatePoint(planePoint)
                                                        vPlanePoint = swMathPt.ArrayData

                                                        'get the array of data for where on the assembly this point is
                                                        vPlanePoint = swMathPt.MultiplyTransform(transform).ArrayData

                                                        DrawSketchElements(objNewBoard.NonPlatedHoles(i).Shape, vPlanePoint(0), vPlanePoint(1))
                                                    End If
                                                Next

                                                ' Closes the sketch with a rebuild; the flag set
                                                ' next makes any second non-plated hole feature in
                                                ' this walk be deleted and skips the post-walk
                                                ' modelling of non-plated holes.
                                                objSWModel.SketchManager.InsertSketch(True)

                                                NonPlatedHolesChanged = True

                                            End If
                                        End If
                                    Case clsBaseComponent.ComponentType.SK_PLATEDHOLE
                                        If itemToUpdate = "" Or itemToUpdate = "PH" Then
                                            If objBoardChangesIn.nPlatedHoles > 0 Then
                                                ' Same rule as the non-plated holes, tracked by
                                                ' PlatedHolesChanged instead of NonPlatedHolesChanged.
                                                If objNewBoard.nPlatedHoles = 0 Or objNewBoard.AreAllHolesFilteredOut(True) Or PlatedHolesChanged Then
                                                    'delete all the holes
                                                    CompSketchFeat.Select(False)
                                                    objSWModel.EditDelete()
                                                    If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                        ParentFeature.Select(False)
                                                        objSWModel.EditDelete()
                                                    End If
                                                    PlatedHolesChanged = True
                                                    Exit Select
                                                End If
                                                'First delete the existing outlines
                                                DeleteActiveSketchEntities()

                                                ' The redraw uses the new board's plated holes,
                                                ' while the modelling after the walk, used only when
                                                ' no plated hole feature was handled, uses
                                                ' objBoardChangesIn.PlatedHoles.
                                                transform = objSWModel.GetActiveSketch2().ModelToSketchTransform

                                                For i = 0 To objNewBoard.nPlatedHoles - 1
                                                    If (objNewBoard.PlatedHoles(i).IsFilteredOut = False) Then

                                                        planePoint(0) = objNewBoard.PlatedHoles(i).Xpos
                                                        planePoint(1) = objNewBoard.PlatedHoles(i).Ypos
                                                        planePoint(2) = 0
                                                        swMathPt = swMath.CreatePoint(planePoint)
                                                        vPlanePoint = swMathPt.ArrayData

                                                        'get the array of data for where on the assembly this point is
                                                        vPlanePoint = swMathPt.MultiplyTransform(transform).ArrayData

                                                        DrawSketchElements(objNewBoard.PlatedHoles(i).Shape, vPlanePoint(0), vPlanePoint(1))
                                                    End If
                                                Next

                                                ' Closes the plated-hole sketch with a rebuild; the
                                                ' flag set next keeps the post-walk block from
                                                ' modelling plated holes again.
                                                objSWModel.SketchManager.InsertSketch(True)

                                                PlatedHolesChanged = True
                                            End If
                                        End If
                                    Case clsBaseComponent.ComponentType.SK_SHAPE_MATCH_COMPONENT

                                    Case clsBaseComponent.ComponentType.SK_COMPONENTOUTLINE

                                    Case clsBaseComponent.ComponentType.SK_COMPONENTGROUP
                                        'Component Groups
                                        If itemToUpdate = "" Or itemToUpdate = "CG" Then
                                            If objBoardChangesIn.nCompGroups > 0 Then
                                                For j = 0 To objBoardChangesIn.nCompGroups - 1
                                                    ' A changed group's feature is deleted here and
                                                    ' restarts the walk, and the group is modelled again
                                                    ' after the walk under the code "CG".
                                                    If ItemName = objBoardChangesIn.CompGroups(j).Name And Not objBoardChangesIn.CompGroups(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        objSWModel.EditRebuild3()
                                                        FeatureNames.Clear()
                                                        GoTo RESTART_FEATURE_WALK

                                                    End If
                                                Next
                                            End If
                                        End If

                                    Case clsBaseComponent.ComponentType.SK_SIMULATION_FEATURES

                                    Case clsBaseComponent.ComponentType.SK_SPLIT

                                    Case clsBaseComponent.ComponentType.SK_OVERALLDEPTH

                                    Case clsBaseComponent.ComponentType.SK_SOLDERMASKKEEPOUT
                                        'SOLDERMASK KEEPOUTS
                                        If itemToUpdate = "" Or itemToUpdate = "SM" Then
                                            If objBoardChangesIn.nSoldermaskKeepOuts > 0 Then
                                                For j = 0 To objBoardChangesIn.nSoldermaskKeepOuts - 1
                                                    ' After any match the walk restarts like the other
                                                    ' types; a walk with no match anywhere runs to the
                                                    ' end of the tree.
                                                    If ItemName = objBoardChangesIn.SoldermaskKeepOuts(j).Name And Not objBoardChangesIn.SoldermaskKeepOuts(j).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                                                        CompSketchFeat.Select(False)
                                                        objSWModel.EditDelete()
                                                        If DeleteParentFeature = True And Not ParentFeature Is Nothing Then
                                                            ParentFeature.Select(False)
                                                            objSWModel.EditDelete()
                                                        End If
                                                        objSWModel.EditRebuild3()
                                                        FeatureNames.Clear()
                                                        GoTo RESTART_FEATURE_WALK
                                                    End If
                                                Next
                                            End If
                                        End If
                                End Select
                            End If
                    End Select
                End If
                ' Moves to the next feature in tree order; the loop ends when none is left.
                CompSketchFeat = CompSketchFeat.GetNextFeature
            End While

            ' Returns from any part or sketch editing to assembly editing before the results are
            ' checked.
            objSWModel.EditAssembly()

            ' Without a board feature nothing is modelled; notifications are restored before this
            ' early return.
            If Not BoardFound Then
                UpdateBoardEntities = False : If AssyEventHandler IsNot Nothing Then AssyEventHandler.SuspendNotifications = False
                Exit Function
            End If

            Dim PlaneChanged As Integer
            ' Passed to every EditPart2 call below.
            PlaneChanged = 1

            ' The sketch plane is looked up on the board part for the current alignment. When none
            ' is found, SetSketchPlaneName sets the shared SketchPlaneName instead. Either way the
            ' name is qualified as plane@component@assembly title, the form used to select an
            ' entity inside an assembly component.
            sketchRefPlane = GetSketchPlaneNameForPart(currentAlignment, BoardComp)
            Dim stSketchPlane As String = ""

            If sketchRefPlane = "" Then
                SetSketchPlaneName(currentAlignment)
                stSketchPlane = SketchPlaneName & "@" & BoardComp.Name2 & "@" & RemoveSuffix(objSWModel.GetTitle)
            Else
                stSketchPlane = sketchRefPlane & "@" & BoardComp.Name2 & "@" & RemoveSuffix(objSWModel.GetTitle)
            End If

            ' Plated holes are modelled as a new feature only when the changes have plated holes
            ' and the walk neither redrew nor deleted a plated hole feature, as when the board had
            ' none before. If the new board has no plated holes, the walk deleted the feature and
            ' set the flag, so nothing is modelled here.
            If (objBoardChangesIn.nPlatedHoles > 0 And Not PlatedHolesChanged) AndAlso (itemToUpdate = "" Or itemToUpdate = "PH") Then


                ' Each modelling block follows the same order: select the board component, edit it
                ' as a part, clear the selection, name the new feature, fetch its colour, model
                ' the geometry on stSketchPlane, then return to assembly editing so the next block
                ' again starts from the assembly.
                BoardComp.Select(False)
                objSWModel.EditPart2(True, True, PlaneChanged)

                objSWModel.ClearSelection2(True)
                ' Hole features get an empty item name, as one feature holds all holes of a kind;
                ' GetFeatureName is given FeatureNames from the last walk.
                NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_PLATEDHOLE, FeatureNames, "")
                clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_PLATEDHOLE, r, g, b, t)
                ' The whole PlatedHoles collection is passed, so all plated holes go into one
                ' feature.
                ModelGeometry(objBoardChangesIn.PlatedHoles, currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                objSWModel.EditAssembly()

                ' GeometryRemodelled records that geometry was modelled again, which makes the function
                ' return True.
                GeometryRemodelled = True
            End If

            ' Same rule as plated holes, using NonPlatedHolesChanged as the non-plated flag.
            If (objBoardChangesIn.nNonPlatedHoles > 0 And Not NonPlatedHolesChanged) AndAlso (itemToUpdate = "" Or itemToUpdate = "NH") Then
                ' Same order as the plated-hole block, with the non-plated hole type for the name
                ' and colour.
                BoardComp.Select(False)
                objSWModel.EditPart2(True, True, PlaneChanged)
                objSWModel.ClearSelection2(True)

                NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_NONPLATEDHOLE, FeatureNames, "")
                clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_NONPLATEDHOLE, r, g, b, t)
                ModelGeometry(objBoardChangesIn.NonPlatedHoles, currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                objSWModel.EditAssembly()

                GeometryRemodelled = True
            End If

            'ROUTEKEEPIN
            For i = 0 To objBoardChangesIn.nRouteKeepIns - 1
                ' Every route keep-in not marked NOT_CHANGED is modelled as its own feature,
                ' including items that had no feature before. Its old feature was deleted during
                ' the walk when its name matched, so the item is not present twice. The code check
                ' sits inside the loop, so with another code every iteration is skipped.
                If (itemToUpdate = "" Or itemToUpdate = "RI") Then
                    If Not objBoardChangesIn.RouteKeepIns(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)
                        ' The item's Name is passed to GetFeatureName together with FeatureNames,
                        ' unlike the hole blocks, which pass an empty name.
                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_ROUTEKEEPIN, FeatureNames, objBoardChangesIn.RouteKeepIns(i).Name)
                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_ROUTEKEEPIN, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.RouteKeepIns(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            'COMPONENT GROUPS
            For i = 0 To objBoardChangesIn.nCompGroups - 1
                ' Component groups are modelled one per changed group, each entering and leaving
                ' part editing on its own.
                If (itemToUpdate = "" Or itemToUpdate = "CG") Then
                    If Not objBoardChangesIn.CompGroups(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)
                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_COMPONENTGROUP, FeatureNames, objBoardChangesIn.CompGroups(i).Name)
                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_COMPONENTGROUP, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.CompGroups(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            'COMPONENT KEEPINS
            For i = 0 To objBoardChangesIn.nCompKeepIns - 1
                ' Component keep-ins come from objBoardChangesIn, not objNewBoard, so only items
                ' present in the change set are modelled.
                If (itemToUpdate = "" Or itemToUpdate = "CI") Then
                    If Not objBoardChangesIn.CompKeepIns(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)

                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_COMPONENTKEEPIN, FeatureNames, objBoardChangesIn.CompKeepIns(i).Name)
                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_COMPONENTKEEPIN, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.CompKeepIns(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            'COMPONENT KEEPOUTS
            For i = 0 To objBoardChangesIn.nCompKeepOuts - 1
                ' r, g, b and t are overwritten by each GetGeometryColour call, so every feature
                ' gets the colour for its own type.
                If (itemToUpdate = "" Or itemToUpdate = "CK") Then
                    If Not objBoardChangesIn.CompKeepOuts(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)
                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_COMPONENTKEEPOUT, FeatureNames, objBoardChangesIn.CompKeepOuts(i).Name)
                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_COMPONENTKEEPOUT, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.CompKeepOuts(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            'HOLE KEEPOUTS
            For i = 0 To objBoardChangesIn.nHoleKeepOuts - 1
                ' The hole keep-out loop, like the others, runs even when nHoleKeepOuts is 0, in
                ' which case it makes no iterations.
                If (itemToUpdate = "" Or itemToUpdate = "HK") Then
                    If Not objBoardChangesIn.HoleKeepOuts(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)
                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_HOLEKEEPOUT, FeatureNames, objBoardChangesIn.HoleKeepOuts(i).Name)
                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_HOLEKEEPOUT, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.HoleKeepOuts(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            'OUTLINE KEEPOUTS
            For i = 0 To objBoardChangesIn.nOtherOutlines - 1
                ' Outline keep-outs are modelled from OtherOutlines, the same collection the walk
                ' matched against.
                If (itemToUpdate = "" Or itemToUpdate = "OO") Then
                    If Not objBoardChangesIn.OtherOutlines(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)

                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_OUTLINEKEEPOUT, FeatureNames, objBoardChangesIn.OtherOutlines(i).Name)
                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_OUTLINEKEEPOUT, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.OtherOutlines(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            'ROUTE KEEPOUTS
            For i = 0 To objBoardChangesIn.nRouteKeepOuts - 1
                ' The order of these loops sets the order in which the new features are added to
                ' the tree.
                If (itemToUpdate = "" Or itemToUpdate = "RK") Then
                    If Not objBoardChangesIn.RouteKeepOuts(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)
                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_ROUTEKEEPOUT, FeatureNames, objBoardChangesIn.RouteKeepOuts(i).Name)
                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_ROUTEKEEPOUT, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.RouteKeepOuts(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            'SILKSCREEN KEEPOUTS
            For i = 0 To objBoardChangesIn.nSilkKeepOuts - 1
                ' With itemToUpdate "SK" only silkscreen keep-outs are deleted during the walk and
                ' modelled here.
                If (itemToUpdate = "" Or itemToUpdate = "SK") Then
                    If Not objBoardChangesIn.SilkKeepOuts(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)
                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_SILKSCREENKEEPOUT, FeatureNames, objBoardChangesIn.SilkKeepOuts(i).Name)
                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_SILKSCREENKEEPOUT, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.SilkKeepOuts(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            'TESTPOINT KEEPOUTS
            For i = 0 To objBoardChangesIn.nTestPKeepOuts - 1
                ' Changed test point keep-outs are modelled under the code "PK".
                If (itemToUpdate = "" Or itemToUpdate = "PK") Then
                    If Not objBoardChangesIn.TestPKeepOuts(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)
                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_TESTPOINTKEEPOUT, FeatureNames, objBoardChangesIn.TestPKeepOuts(i).Name)

                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_TESTPOINTKEEPOUT, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.TestPKeepOuts(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            'TRACE KEEPOUTS
            For i = 0 To objBoardChangesIn.nTraceKeepOuts - 1
                ' Changed trace keep-outs are modelled under the code "TK".
                If (itemToUpdate = "" Or itemToUpdate = "TK") Then
                    If Not objBoardChangesIn.TraceKeepOuts(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)
                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_TRACEKEEPOUT, FeatureNames, objBoardChangesIn.TraceKeepOuts(i).Name)

                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_TRACEKEEPOUT, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.TraceKeepOuts(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            'VIA KEEPOUTS
            For i = 0 To objBoardChangesIn.nViaKeepOuts - 1
                ' Changed via keep-outs are modelled under the code "VK".
                If (itemToUpdate = "" Or itemToUpdate = "VK") Then
                    If Not objBoardChangesIn.ViaKeepOuts(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)
                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_VIAKEEPOUT, FeatureNames, objBoardChangesIn.ViaKeepOuts(i).Name)
                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_VIAKEEPOUT, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.ViaKeepOuts(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            'SOLDERMASK KEEPOUTS
            For i = 0 To objBoardChangesIn.nSoldermaskKeepOuts - 1
                ' The last modelling loop; with itemToUpdate "SM" only soldermask keep-outs are
                ' deleted during the walk and modelled here.
                If (itemToUpdate = "" Or itemToUpdate = "SM") Then
                    If Not objBoardChangesIn.SoldermaskKeepOuts(i).Changed = clsInstance.InstanceChanged.NOT_CHANGED Then
                        BoardComp.Select(False)
                        objSWModel.EditPart2(True, True, PlaneChanged)
                        objSWModel.ClearSelection2(True)
                        NewFeatureName = GetFeatureName(clsBaseComponent.ComponentType.SK_SOLDERMASKKEEPOUT, FeatureNames, objBoardChangesIn.SoldermaskKeepOuts(i).Name)
                        clsOptions.Instance.GetGeometryColour(False, clsBaseComponent.ComponentType.SK_SOLDERMASKKEEPOUT, r, g, b, t)
                        ModelGeometry(objBoardChangesIn.SoldermaskKeepOuts(i), currentAlignment, NewFeatureName, r, g, b, t, stSketchPlane)
                        objSWModel.EditAssembly()

                        GeometryRemodelled = True
                    End If
                End If
            Next

            ' Notifications are restored only after all modelling is done.
            If Not AssyEventHandler Is Nothing Then AssyEventHandler.SuspendNotifications = False

            ' Returns True when something was modelled again or any listed board feature was met
            ' in the walk.
            If GeometryRemodelled Or BoardFeatureSeen Then
                UpdateBoardEntities = True
                Exit Function
            Else
                UpdateBoardEntities = False
                Exit Function
            End If
        Else
            ' The board component was not found, so nothing was saved or changed.
            UpdateBoardEntities = False
            Exit Function
        End If
    End Function

#End Region

End Class
