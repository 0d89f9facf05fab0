Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports cwUDTDEF
Imports cwOPTDEF
Imports cwLanguage

Partial Public Class clsSWFunc


    ''' <summary>
    ''' Adds one geometry entry for the component, or for the board when it is the part document. A
    ''' board may add a second Hole entry. Returns True only when outline segments or, in
    ''' lightweight mode, a Z height range were found.
    ''' </summary>
    Private Function GetGeometryFromComponentsSilhouette(ByRef objGeometries() As clsBaseComponent, ByRef objCurrentComponent As Component2, ByVal CptOrientation As Byte, ByVal IsAssy As Boolean, ByVal IsBoard As Boolean, ByVal Lightweight As Boolean) As Boolean

        Dim objComponentLineSegs() As clsLineSegment = Nothing
        Dim objHoleLineSegs() As clsLineSegment = Nothing

        Dim objBoardBody As Body2 = Nothing

        Dim dLargestBodyBox() As Double = Nothing 'Used to do 2D hole templates

        Dim ComponentType As clsBaseComponent.ComponentType
        Dim ComponentName As String = ""
        Dim AddHolesForBoard As Boolean
        Dim ShapeFound As Boolean = False

        Dim ZMax As Double
        Dim ZMin As Double
        Dim CptX As Double
        Dim CptY As Double

        ' For example, 12.3456789 rounds to 12.345679.
        Dim xyDecimals As Integer = 6 'used to round sketch coordinates to "xyDecimals" decimal place. Allows tolerance and to make sort (GenerateArcs) control more effective.

        Try
            ' The Nothing guard stops two Nothing references from matching the board field. A
            ' single-part document with no board component falls to the part-board branch.
            If objCurrentComponent Is objBoardComponent And Not objCurrentComponent Is Nothing Then
                ComponentType = clsBaseComponent.ComponentType.Board
                dLargestBodyBox = GetLargestBodyCoordinatesManually(objCurrentComponent)
                'check if Board has features with hole ccad data
                If objBoardComponent.FeatureByName(clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Hole).ToUpper) Is Nothing AndAlso _
                    objBoardComponent.FeatureByName(clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Cutout).ToUpper) Is Nothing Then
                    AddHolesForBoard = True
                End If
            ElseIf IsAssy = False Then
                'Using Part based Board's new "meeting pt" board alignment insertion style, it is possible to have a board which is not the
                'assy level Board component. In this case handle the board as a part but dLargestBodyBox will now be required:
                ComponentType = clsBaseComponent.ComponentType.Board
                dLargestBodyBox = GetLargestBodyCoordinatesManually(objCurrentComponent)
                'check if Board has features with hole ccad data
                If objSWModel.FeatureByName(clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Hole).ToUpper) Is Nothing AndAlso _
                objSWModel.FeatureByName(clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Cutout).ToUpper) Is Nothing Then
                    AddHolesForBoard = True
                End If
            Else
                ComponentType = clsBaseComponent.ComponentType.Mechanical
            End If

            Dim Upperbound As Integer
            If objGeometries Is Nothing Then
                Upperbound = 0
            Else
                ' This appends one slot. For example, an array with UBound 2 grows to index 3, and
                ' Nothing starts at index 0. The new entry stays in the array even when the
                ' function later returns False.
                Upperbound = UBound(objGeometries) + 1
            End If
            ReDim Preserve objGeometries(Upperbound)
            objGeometries(Upperbound) = New clsBaseComponent
            objGeometries(Upperbound).Type = ComponentType
            objGeometries(Upperbound).Shape.Source = clsBaseGeometry.SourceType.Sketch
            ' A Nothing component means the board is the open part document, so the title stands
            ' in for both name and ID.
            If objCurrentComponent Is Nothing Then
                'although this will come in here as the board only if it's in single part form,
                'this can now be a part level Board component which must be using the orientation in CptOrientation
                ComponentName = StripSuffix(objSWModel.GetTitle, ".sldprt", "")
                objGeometries(Upperbound).ID = objSWModel.GetTitle
            Else
                ComponentName = StripSuffix(objCurrentComponent.Name, "-", "")
                objGeometries(Upperbound).ID = objCurrentComponent.GetPathName
            End If
            objGeometries(Upperbound).Name = ComponentName


            If IsBoard = True Then
                currentBoardAlignment = CptOrientation
                GetZRange2(objCurrentComponent, ComponentType, IsAssy, ZMax, ZMin, dLargestBodyBox, currentBoardAlignment)
            Else
                GetZRange2(objCurrentComponent, ComponentType, IsAssy, ZMax, ZMin, dLargestBodyBox, 0)
            End If
            Dim ModeltoAssyAng As Double 'This angle returned is an accumulative one related to its library orientation definitions

            ' A part-level board that is not the assembly board takes this branch and is read as
            ' an ordinary component.
            If objCurrentComponent IsNot objBoardComponent Then
                If Not Lightweight Then
                    objComponentLineSegs = GetLineSegmentsFromComponent(GetComponentOrientation(objCurrentComponent, True), objCurrentComponent, Nothing, Nothing)
                End If
            Else
                ' objHoleLineSegs is passed only here. If it stays Nothing, no Hole geometry is
                ' added below.
                objComponentLineSegs = GetLineSegmentsFromComponent(GetComponentOrientation(objCurrentComponent, False), objCurrentComponent, objBoardBody, objHoleLineSegs)
            End If

            ' In lightweight mode no segments are read, so success means a non-zero Z height
            ' range. Otherwise it means at least one outline segment.
            If Lightweight Then
                If ZMax <> ZMin Then
                    ShapeFound = True
                End If
            Else
                If Not objComponentLineSegs Is Nothing Then
                    If objComponentLineSegs.Length > 0 Then
                        ShapeFound = True
                    End If
                End If
            End If


            If Lightweight Then
                objGeometries(Upperbound).Shape.AddExtrusion()
            Else
                objGeometries(Upperbound).Shape.AddAndSortLineSegments(objComponentLineSegs, False, True)
            End If

            objGeometries(Upperbound).Shape.AddZHeightData(ComponentName, ZMin, ZMax)
            ' In lightweight mode CptX, CptY and ModeltoAssyAng stay 0, so a hole entry added
            ' below is also placed at 0 with no rotation.
            If Not Lightweight Then
                'is assy which uses a pure component, or part which uses the old dynamic board sketch insertion
                ModeltoAssyAng = ModeltoAssyRotation2(objCurrentComponent)

                ModeltoGlobalCoords2(objCurrentComponent, CptX, CptY, 0, True)
                objGeometries(Upperbound).Shape.Xpos = Math.Round(CptX, xyDecimals)
                objGeometries(Upperbound).Shape.Ypos = Math.Round(CptY, xyDecimals)
                objGeometries(Upperbound).Shape.Rotation = Math.Round(ModeltoAssyAng, xyDecimals)
            End If
            ' Kept in fields so that later components can use the board's Z height range.
            If ComponentType = clsBaseComponent.ComponentType.Board Then
                'save the Board Z Height Range, to be passed to other geometries (to enable dynamic part height if possible)
                BoardZMin = ZMin
                BoardZMax = ZMax

                ' The board's rotation is built into its extrusion data and Rotation is reset to
                ' 0. Afterwards the angle exists only in the segments.
                If Not objGeometries(Upperbound).Shape.Rotation = 0.0 Then
                    objGeometries(Upperbound).Shape.RotateExtrusions(objGeometries(Upperbound).Shape.Rotation)
                    objGeometries(Upperbound).Shape.Rotation = 0.0
                End If

                ' Hole geometry is made from the board's own hole segments only when the board has
                ' neither a Hole nor a Cutout named feature.
                If AddHolesForBoard And Not objHoleLineSegs Is Nothing Then
                    Upperbound = Upperbound + 1
                    ReDim Preserve objGeometries(Upperbound)
                    objGeometries(Upperbound) = New clsBaseComponent
                    objGeometries(Upperbound).Type = clsBaseComponent.ComponentType.Hole
                    objGeometries(Upperbound).Shape.Source = clsBaseGeometry.SourceType.Sketch
                    objGeometries(Upperbound).Shape.AddAndSortLineSegments(objHoleLineSegs, False, False)
                    objGeometries(Upperbound).Shape.AddZHeightData(ComponentName, ZMin, ZMax)   'Sketches don't have z data so the boards height is required for explosion of Non Filled 2D geoms

                    If objCurrentComponent Is Nothing Then
                        objGeometries(Upperbound).ID = objSWModel.GetTitle
                    Else
                        objGeometries(Upperbound).ID = ComponentName
                    End If
                    objGeometries(Upperbound).Name = clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.Hole).ToUpper
                    objGeometries(Upperbound).Shape.Xpos = Math.Round(CptX, xyDecimals)
                    objGeometries(Upperbound).Shape.Ypos = Math.Round(CptY, xyDecimals)
                    objGeometries(Upperbound).Shape.Rotation = Math.Round(ModeltoAssyAng, xyDecimals)

                    If Not objGeometries(Upperbound).Shape.Rotation = 0.0 Then
                        objGeometries(Upperbound).Shape.RotateExtrusions(objGeometries(Upperbound).Shape.Rotation)
                        objGeometries(Upperbound).Shape.Rotation = 0.0
                    End If


                End If
            End If

            ' ShapeFound means any shape data was found, not just holes. False gives message 609,
            ' and any exception gives message 610.
            If ShapeFound Then
                Return True
            Else
                RaiseEvent SendFeedback(clsLanguage.langStr(609, ComponentName), 0)
                Return False
            End If

        Catch ex As Exception

            RaiseEvent SendFeedback(clsLanguage.langStr(610, ComponentName), 0)
            Return False

        End Try

    End Function
    Private Function GetLineSegmentsForCutFeatures(ByRef objCurrentComponent As Component2, ByRef swFeat As Feature, ByVal IsAssy As Boolean, ByVal Lightweight As Boolean, ByRef ZMin As Double, ByRef ZMax As Double, ByRef UserDefinedOffset As Byte) As clsLineSegment()

        Dim CutFeatLineSegs() As clsLineSegment = Nothing
        Dim tmpCTFeatLineSegs() As clsLineSegment = Nothing
        Dim ObjCurSketch As Sketch
        Dim ComponentName As String

        Dim NewSize As Integer
        Dim StartIndex As Integer


        Try
            ' This is always returned as 0.
            UserDefinedOffset = 0

            If IsAssy Then
                swFeat = objCurrentComponent.FirstFeature
                ComponentName = StripSuffix(objCurrentComponent.Name, "-", "")

            Else
                'NOTE: FULLY OPTIONAL CUT THROUGH OPERATIONS.
                swFeat = objSWModel.FirstFeature
                ComponentName = objSWModel.GetTitle

            End If

            If ComponentName.Contains("/") Then StripSuffix(ComponentName, "/", ComponentName)

            While Not swFeat Is Nothing
                Dim strFeatType = swFeat.GetTypeName
                If Not swFeat.IsSuppressed Then

                    ' Only unsuppressed cuts whose name maps to a Board type are collected. Each
                    ' takes its sketch from its first parent.
                    If swFeat.GetTypeName = "Cut" Then
                        'get the parent and check it's a CT operation
                        If FeatureTypeFromName(swFeat.Name) = clsBaseComponent.ComponentType.Board Then
                            Dim ComponentType As clsBaseComponent.ComponentType
                            ComponentType = FeatureTypeFromName(swFeat.Name)
                            GetZRange(objCurrentComponent, swFeat, ComponentType, IsAssy, ZMax, ZMin, 0, 0)
                            ObjCurSketch = CType(swFeat.GetParents(0), Feature).GetSpecificFeature2
                            tmpCTFeatLineSegs = GetLineSegmentsFromSketch(ObjCurSketch, objCurrentComponent, IsAssy)

                            ' Each matching cut is appended after the ones before it. NewSize is
                            ' the running total, and StartIndex is where the new block begins (0
                            ' for the first). For example, 4 segments and then 3 give NewSize 4 at
                            ' StartIndex 0, then NewSize 7 at StartIndex 4. A sketch that yields
                            ' Nothing adds nothing, and the walk goes on.
                            If Not IsNothing(tmpCTFeatLineSegs) Then
                                NewSize += tmpCTFeatLineSegs.Length

                                If Not IsNothing(CutFeatLineSegs) Then
                                    StartIndex = NewSize - tmpCTFeatLineSegs.Length
                                End If

                                ReDim Preserve CutFeatLineSegs(NewSize - 1)


                                tmpCTFeatLineSegs.CopyTo(CutFeatLineSegs, StartIndex)
                            End If


                        End If
                    End If
                End If
                swFeat = swFeat.GetNextFeature
            End While


        Catch
        End Try

        ' Nothing when no matching cut is found. Errors end the walk quietly.
        Return CutFeatLineSegs

    End Function

    Private Sub UnsuppressFeatures(ByRef objCurrentComponent As Component2, ByRef swFeat As Feature, ByRef FeaturesList As List(Of String))
        Dim ComponentName As String
        Dim BoardExtrusionFound As Boolean = False

        Try
            If Not GetActiveModelDoc2() Is Nothing Then
                Dim swFeatMgr As FeatureManager = GetActiveModelDoc2().FeatureManager
            End If
            swFeat = objSWModel.FirstFeature
            ComponentName = objSWModel.GetTitle
            If ComponentName.Contains("/") Then StripSuffix(ComponentName, "/", ComponentName)

            While Not swFeat Is Nothing
                Dim strFeatType = swFeat.GetTypeName2
                Select Case strFeatType
                    Case "Extrusion", "Boss"
                        ' This flag is never cleared, so every feature after the first board
                        ' extrusion is eligible to be unsuppressed.
                        If FeatureTypeFromName(swFeat.Name) = clsBaseComponent.ComponentType.Board Then BoardExtrusionFound = True
                End Select
                If swFeat.IsSuppressed And BoardExtrusionFound Then
                    ' Only features that GetSilhouetteLineSegmentsForBoardOutline suppressed and
                    ' recorded are restored. Features the user suppressed stay suppressed.
                    If FeaturesList.Contains(swFeat.Name) Then

                        swFeat.SetSuppression(1)
                    End If

                End If
                swFeat = swFeat.GetNextFeature

            End While


        Catch
        End Try

    End Sub

    Private Sub InsertChildFeaturesToList(ByRef swFeat As Feature, ByRef FeaturesList As List(Of String))

        Dim childFeature As Feature
        Dim FeatChildren

        Try

            FeatChildren = swFeat.GetChildren

            For intChild As Integer = 0 To swFeat.IGetChildCount - 1

                childFeature = FeatChildren(intChild)

                ' A child already suppressed (by the user, or with a feature recorded before) is
                ' not recorded here, so the restore leaves the user's ones suppressed.
                If childFeature.IsSuppressed Then Continue For

                Select Case childFeature.GetTypeName

                    Case "Cut", "HoleWzd", "Fillet", "Chamfer"
                        ' This goes depth first, so a child's own cut, hole, fillet or chamfer
                        ' descendants are listed before the child itself. A feature reached by
                        ' more than one parent can appear more than once.
                        InsertChildFeaturesToList(childFeature, FeaturesList)

                End Select

                FeaturesList.Insert(FeaturesList.Count, childFeature.Name)

            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Suppresses non-board features after the first board extrusion so the outline comes from the
    ''' bare board silhouette. The caller must pass FeaturesList to UnsuppressFeatures afterwards.
    ''' </summary>
    Private Function GetSilhouetteLineSegmentsForBoardOutline(ByRef objCurrentComponent As Component2, ByRef swFeat As Feature, ByRef FeaturesList As List(Of String), _
                                                Optional ByRef numberOfExtrusions As Integer = 0, _
                                                Optional ByRef extrusionBoundsList As List(Of Double) = Nothing) As clsLineSegment()

        Dim ComponentName As String
        Dim BoardExtrusionFound As Boolean = False
        Dim objBoardLineSegs As clsLineSegment() = Nothing

        Try

            If Not GetActiveModelDoc2() Is Nothing Then
                Dim swFeatMgr As FeatureManager = GetActiveModelDoc2().FeatureManager
            End If
            swFeat = objSWModel.FirstFeature
            ComponentName = objSWModel.GetTitle
            If ComponentName.Contains("/") Then StripSuffix(ComponentName, "/", ComponentName)

            While Not swFeat Is Nothing
                Dim strFeatType = swFeat.GetTypeName2
                Dim componentType As clsBaseComponent.ComponentType = FeatureTypeFromName(swFeat.Name)

                Select Case strFeatType
                    Case "Extrusion", "Boss"
                        If FeatureTypeFromName(swFeat.Name) = clsBaseComponent.ComponentType.Board Then
                            BoardExtrusionFound = True
                            Dim objBox As Object = Nothing
                            swFeat.GetBox(objBox)

                            ' GetBox returns the feature box in metres, and indices 2 and 5 are
                            ' its Z min and max. They are stored in mm, two entries per board
                            ' extrusion. For example, 0.0016 becomes 1.6. extrusionBoundsList must
                            ' not be Nothing once a board extrusion is found, or the Catch returns
                            ' Nothing and anything already suppressed stays suppressed.
                            extrusionBoundsList.Add(objBox(2) * 1000)
                            extrusionBoundsList.Add(objBox(5) * 1000)

                            ' This count is added to, never reset, so the caller's starting value
                            ' carries through.
                            numberOfExtrusions = numberOfExtrusions + 1
                        End If

                End Select

                ' Nothing is suppressed until a board extrusion has been met in tree order,
                ' because BoardExtrusionFound stays True once set. Features named as Board, Hole or
                ' Cutout are kept, so only the board's own outline shape stays in the silhouette.
                ' Every feature suppressed here is recorded, with its children that were not
                ' already suppressed, so that UnsuppressFeatures can restore exactly those names.
                If Not swFeat.IsSuppressed And BoardExtrusionFound Then
                    Select Case swFeat.GetTypeName

                        Case "Chamfer", "Fillet", "Extrusion", "Boss", "SMBaseFlange", "Cut", "RevCut"

                            If Not FeatureTypeFromName(swFeat.Name) = clsBaseComponent.ComponentType.Board And _
                                Not FeatureTypeFromName(swFeat.Name) = clsBaseComponent.ComponentType.Hole And _
                                Not FeatureTypeFromName(swFeat.Name) = clsBaseComponent.ComponentType.Cutout Then

                                ' The children are recorded first, while the ones the user
                                ' suppressed can still be told apart.
                                If swFeat.IGetChildCount > 0 Then InsertChildFeaturesToList(swFeat, FeaturesList)

                                swFeat.SetSuppression(swFeatureSuppressionAction_e.swSuppressFeature)
                                FeaturesList.Insert(FeaturesList.Count, swFeat.Name)

                            End If

                    End Select
                End If
                swFeat = swFeat.GetNextFeature
            End While


            If BoardExtrusionFound Then
                objBoardLineSegs = GetLineSegmentsFromComponent(GetComponentOrientation(objCurrentComponent, True), objCurrentComponent, Nothing, Nothing)

            End If

        Catch
        End Try

        Return objBoardLineSegs

    End Function

    ''' <summary>
    ''' Replaces a stored board extrusion's segments with ones adjusted for this unsuppressed
    ''' chamfer or fillet. There is no Try here, so errors reach the caller.
    ''' </summary>
    Private Sub InsertToExtrusionLineSegList(ByRef swFeat As Feature, ByRef objExtrusionLineSegList As Dictionary(Of String, clsLineSegment()), ByRef objCurrentComponent As Component2, ByVal IsAssy As Boolean)
        Dim swFeatParent As Feature
        Dim ParentFeats

        Dim swFeatType As clsBaseComponent.ComponentType
        Dim ParentCount As Integer
        Dim objLineSegs() As clsLineSegment = Nothing

        If Not swFeat.IsSuppressed Then
            'collect the original feature line segs and store them in a hash
            Select Case swFeat.GetTypeName
                Case "Chamfer", "Fillet"

                    ParentCount = swFeat.IGetParentCount
                    ParentFeats = swFeat.GetParents

                    'CHECK FOR THE PARENT BEING A "source" BOSS/EXTRUSION, AND GET THE ORIGINAL CHAMFERED/FILLETED SHAPE LINESEGS.
                    For intFeatureParentCount As Integer = 0 To ParentCount - 1

                        swFeatParent = ParentFeats(intFeatureParentCount)
                        swFeatType = FeatureTypeFromName(swFeatParent.GetTypeName2)

                        'get the original line segments for this feature even if it's a repeated object instance
                        If FeatureTypeFromName(swFeatParent.Name) = clsBaseComponent.ComponentType.Board Then

                            ' Only parents already stored are adjusted. Each call reads the
                            ' current entry, so several chamfers or fillets on one extrusion
                            ' adjust it in turn, and Remove then Add replaces it.
                            If objExtrusionLineSegList.ContainsKey(swFeatParent.Name) Then

                                objLineSegs = Nothing
                                objExtrusionLineSegList.TryGetValue(swFeatParent.Name, objLineSegs)

                                ' begin check and adjust chamfer feature for cases it's already been subtracted off the extrusion without its own line segments.
                                objLineSegs = AdjustChamferOrFilletLineSegsToSketch(objLineSegs, swFeat, objCurrentComponent, IsAssy)

                                objExtrusionLineSegList.Remove(swFeatParent.Name)
                                objExtrusionLineSegList.Add(swFeatParent.Name, objLineSegs)
                            End If
                        End If
                    Next

            End Select
        End If

    End Sub

End Class
