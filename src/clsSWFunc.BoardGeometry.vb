Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports cwUDTDEF

Partial Public Class clsSWFunc

    ''' <summary>
    ''' Walks the feature tree of a part, or of one assembly component, and returns one record per
    ''' board extrusion, board cut and cut-out plane, plus one merged board outline when merging is
    ''' on. It returns Nothing when nothing matches. Any exception ends the walk, moves the rollback
    ''' bar back to the end and returns Nothing. ZMin and ZMax are left holding the last height range
    ''' that was read.
    ''' </summary>
    Private Function GetGeometriesForBoardEntities(ByRef objCurrentComponent As Component2, ByRef swFeat As Feature, _
                                                   ByVal IsAssy As Boolean, ByVal Lightweight As Boolean, _
                                                   ByRef ZMin As Double, ByRef ZMax As Double, _
                                                   ByRef UserDefinedOffset As Byte) As clsBaseComponent()

        Dim outlineLineSegments() As clsLineSegment = Nothing

        'Variable for preserving the current state
        Dim prevFeature As Feature
        Dim objFeatMgr As FeatureManager

        Dim ExtrusionLineSegList As New Dictionary(Of String, clsLineSegment())
        Dim CutLineSegList As New Dictionary(Of String, clsLineSegment())
        Dim ExtrusionReferences As New Dictionary(Of String, Double())

        Dim ExtrusionLineSegs() As clsLineSegment
        Dim ExtrusionLineSegListStart As Integer
        Dim ExtrusionLineSegListEnd As Integer

        Dim ComponentName As String

        Dim swParentFeat As Feature
        Dim swSketch As Sketch

        Dim compType As clsBaseComponent.ComponentType

        Dim dblCurrentX As Double
        Dim dblCurrentY As Double
        Dim dblBoardZMin As Double
        Dim dblBoardZMax As Double

        Dim objComponents() As clsBaseComponent = Nothing
        Dim intComponent As Integer = 0

        ' this is the number of significant figures to keep for the x and y positions of the component
        Dim intPositionPrecision As Integer = 6

        Try
            If GetActiveModelDoc2() IsNot Nothing Then
                objFeatMgr = GetActiveModelDoc2.FeatureManager
            End If

            UserDefinedOffset = 0

            If IsAssy Then

                'Set the current feature to the first feature in the Assy component
                swFeat = objCurrentComponent.FirstFeature()

                ComponentName = StripSuffix(objCurrentComponent.Name, "-", "")
            Else
                'Set the current feature to the first feature in the Part Document
                swFeat = objSWModel.FirstFeature()

                ComponentName = objSWModel.GetTitle
            End If

            'Strip off loop identifier if present
            If ComponentName.Contains("/") Then StripSuffix(ComponentName, "/", ComponentName)

            ' Features are visited in tree order. Fillets and chamfers can only adjust segments
            ' from extrusions that came before them, so this order must be kept.
            Do Until swFeat Is Nothing

                swFeat.GetTypeName()

                If swFeat.IsSuppressed() = False Then

                    Select Case swFeat.GetTypeName()

                        Case "Boss", "SMBaseFlange", "ProfileFeature", "Extrusion"

                            If FeatureTypeFromName(swFeat.Name) = clsBaseComponent.ComponentType.Board Then

                                Dim dblZValues(1) As Double

                                compType = FeatureTypeFromName(swFeat.Name)

                                'Define the physical geometry
                                GetZRange(objCurrentComponent, swFeat, compType, IsAssy, ZMax, ZMin, 0, currentBoardAlignment)
                                ' The board pass widens the board's Z span here, as the component pass does, so that
                                ' ExportAssembly can take the board centre before the components.
                                If ZMin < BoardZMin Or BoardZMax = BoardZMin Then BoardZMin = ZMin
                                If ZMax > BoardZMax Then BoardZMax = ZMax

                                dblZValues(0) = ZMax
                                dblZValues(1) = ZMin
                                ' Dictionary.Add throws on a feature name that is already present,
                                ' and the outer Catch then ends the whole walk. Index 0 holds ZMax
                                ' and index 1 holds ZMin; the loops after the walk read them back
                                ' in that order.
                                ExtrusionReferences.Add(swFeat.Name, dblZValues)

                                'Get the sketch that defines the extrusion
                                swParentFeat = swFeat.GetParents()(0)

                                ' The first parent is normally the sketch. If it cannot give a
                                ' sketch, the feature's own specific feature is used instead.
                                Try
                                    swSketch = swParentFeat.GetSpecificFeature2()
                                Catch ex As Exception
                                    swSketch = swFeat.GetSpecificFeature2()
                                End Try

                                If swSketch Is Nothing Then swSketch = swFeat.GetSpecificFeature2()

                                ExtrusionLineSegs = GetLineSegmentsFromSketch(swSketch, objCurrentComponent, IsAssy)
                                If ExtrusionLineSegs Is Nothing Then Exit Select

                                ' Running segment count for the merged outline. Example: a first
                                ' extrusion of 8 segments gives End 8 and Start 0, so 8 slots are
                                ' copied from index 0. A second extrusion of 4 gives End 12 and
                                ' Start 8, so 4 slots are copied from index 8.
                                If Not IsNothing(ExtrusionLineSegs) Then ExtrusionLineSegListEnd += ExtrusionLineSegs.Length

                                If Not IsNothing(outlineLineSegments) Then ExtrusionLineSegListStart = ExtrusionLineSegListEnd - ExtrusionLineSegs.Length

                                'Store the geometry for combination with chamfers/fillets if enabled in the options
                                If CombinedBoardExtrusionsToSingle Then

                                    ' The merged board spans the height ranges of its extrusions.
                                    If outlineLineSegments Is Nothing Or ZMin < dblBoardZMin Then dblBoardZMin = ZMin
                                    If outlineLineSegments Is Nothing Or ZMax > dblBoardZMax Then dblBoardZMax = ZMax
                                    ReDim Preserve outlineLineSegments(ExtrusionLineSegListEnd - 1)
                                    ExtrusionLineSegs.CopyTo(outlineLineSegments, ExtrusionLineSegListStart)

                                ElseIf Not ExtrusionLineSegList.ContainsKey(swFeat.Name) And ExtrusionLineSegs.Length > 0 Then
                                    'Else store the line segments in a list so that they are assigned in the next step (possibly fillets, chamfers or another extrusion etc.)
                                    ExtrusionLineSegList.Add(swFeat.Name, ExtrusionLineSegs)

                                End If

                            End If

                        Case "Fillet", "Chamfer"

                            If FeatureTypeFromName(swFeat.Name) = clsBaseComponent.ComponentType.Board Then

                                'Roll back the model temporarily for selecting the fillet line segments that will be removed from the outline
                                'and holes replaced with larger fillted ones.
                                If objFeatMgr IsNot Nothing Then objFeatMgr.EditRollback(swMoveRollbackBarTo_e.swMoveRollbackBarTo_AfterFeature, swFeat.Name)

                                ' The rollback above stays in effect while later features are
                                ' read. Only the call after the loop moves the bar back to after
                                ' the last visited feature.
                                If CombinedBoardExtrusionsToSingle Then
                                    ' In merged mode the fillet or chamfer edits the single
                                    ' combined outline. Otherwise it is applied to the
                                    ' per-extrusion lists gathered so far.
                                    outlineLineSegments = AdjustChamferOrFilletLineSegsToSketch(outlineLineSegments, swFeat, objCurrentComponent, IsAssy)
                                Else
                                    InsertToExtrusionLineSegList(swFeat, ExtrusionLineSegList, objCurrentComponent, IsAssy)
                                End If

                            End If

                        Case "RefPlane"

                            compType = FeatureTypeFromName(swFeat.Name)

                            ' Only planes named as cut-outs or peripheral cut-outs create a
                            ' record, and they create it at once rather than after the walk.
                            If compType = clsBaseComponent.ComponentType.cutOut Or compType = clsBaseComponent.ComponentType.PeripheralCutOut Then

                                'Redimension (using preserve) the array of components to make space for a new component
                                ReDim Preserve objComponents(intComponent)

                                objComponents(intComponent) = New clsBaseComponent

                                objComponents(intComponent).Type = compType
                                objComponents(intComponent).Shape.Source = clsBaseGeometry.SourceType.FromSolidWorks

                                'Define the physical geometry
                                GetZRange(objCurrentComponent, swFeat, compType, IsAssy, ZMax, ZMin, 0, 0)

                                'In some cases the z heights will evaluate to negatives due to the component being defined
                                'as a new part becuase the component (rigid)/sub-assy (flex), rotation will cause the
                                'solidworks component position measure to be in a different plane than the projected board.
                                If ZMax < 0 Then ZMax = 1 - ZMax
                                ' A negative height is mapped to one minus its value, so -0.5
                                ' becomes 1.5. This keeps both values positive.
                                If ZMin < 0 Then ZMin = 1 - ZMin

                                'Add the standard height set as standoff
                                objComponents(intComponent).Shape.AddExtrusion()
                                ' This height entry is keyed by the plane name. The other records
                                ' use the component name.
                                objComponents(intComponent).Shape.AddZHeightData(swFeat.Name, ZMin, ZMax)

                                'Set the ID and Name properties
                                If objCurrentComponent Is Nothing Then
                                    objComponents(intComponent).ID = objSWModel.GetTitle()
                                Else
                                    objComponents(intComponent).ID = objCurrentComponent.GetPathName()
                                End If

                                objComponents(intComponent).Name = swFeat.Name

                                intComponent += 1

                            End If

                        ' Board cuts go into CutLineSegList. Each one becomes a separate
                        ' record carrying its own height range.
                        Case "Cut"

                            If FeatureTypeFromName(swFeat.Name) = clsBaseComponent.ComponentType.Board Then

                                Dim dblCutZValues(1) As Double

                                compType = FeatureTypeFromName(swFeat.Name)

                                GetZRange(objCurrentComponent, swFeat, compType, IsAssy, ZMax, ZMin, 0, 0)

                                dblCutZValues(0) = ZMax
                                dblCutZValues(1) = ZMin
                                ExtrusionReferences.Add(swFeat.Name, dblCutZValues)

                                'Get the sketch that defines the cut
                                swParentFeat = swFeat.GetParents()(0)
                                swSketch = swParentFeat.GetSpecificFeature2()

                                Dim CutLineSegs() As clsLineSegment = GetLineSegmentsFromSketch(swSketch, objCurrentComponent, IsAssy)
                                If CutLineSegs Is Nothing Then Exit Select

                                If Not CutLineSegList.ContainsKey(swFeat.Name) And CutLineSegs.Length > 0 Then
                                    CutLineSegList.Add(swFeat.Name, CutLineSegs)
                                End If

                            End If

                    End Select

                End If

                ' Remembers the last visited feature so the rollback bar can be returned to just
                ' after it.
                prevFeature = swFeat

                swFeat = swFeat.GetNextFeature

            Loop

            'Return to state before highlighting and printing
            If objFeatMgr IsNot Nothing Then objFeatMgr.EditRollback(swMoveRollbackBarTo_e.swMoveRollbackBarTo_AfterFeature, prevFeature.Name)

            ' replace the extrusion line segments with fillet/chamfer adjusted segments if the line segment list is not empty
            If ExtrusionLineSegList IsNot Nothing Then

                ' One record is made per extrusion that was kept separate. Only the non-merged
                ' mode fills this dictionary.
                For Each kvPair As KeyValuePair(Of String, clsLineSegment()) In ExtrusionLineSegList

                    ReDim Preserve objComponents(intComponent)

                    Dim dblValue() As Double = New Double(1) {}
                    compType = FeatureTypeFromName(kvPair.Key)

                    ExtrusionLineSegs = kvPair.Value

                    Try
                        ' If the key is missing, TryGetValue sets dblValue to Nothing. ZMax and
                        ' ZMin then keep whatever values they last held.
                        ExtrusionReferences.TryGetValue(kvPair.Key, dblValue)
                        If dblValue IsNot Nothing Then ZMax = dblValue(0) : ZMin = dblValue(1)
                    Catch ex As Exception

                    End Try

                    objComponents(intComponent) = New clsBaseComponent

                    objComponents(intComponent).Type = compType
                    objComponents(intComponent).Shape.Source = clsBaseGeometry.SourceType.FromSolidWorks

                    'Add the data to the array
                    objComponents(intComponent).Shape.AddAndSortLineSegments(ExtrusionLineSegs, False, True)
                    objComponents(intComponent).Shape.AddZHeightData(ComponentName, ZMin, ZMax)

                    'Calculate the rotation for the current model document %%SW
                    Dim dblRotation As Double = ModeltoAssyRotation2(objCurrentComponent)

                    If objCurrentComponent Is Nothing Then
                        objComponents(intComponent).ID = objSWModel.GetTitle()
                    Else
                        objComponents(intComponent).ID = objCurrentComponent.GetPathName()
                    End If

                    objComponents(intComponent).Name = ComponentName

                    'Always round the assembly component locations to 6 decimal places(um) to avoid errors with slightly different positions
                    ' in an array of components.
                    objComponents(intComponent).Shape.Xpos = Math.Round(dblCurrentX, intPositionPrecision)
                    objComponents(intComponent).Shape.Ypos = Math.Round(dblCurrentY, intPositionPrecision)
                    ' Rotation is rounded to the same 6 decimals as the position, so 12.3456789
                    ' becomes 12.345679.
                    objComponents(intComponent).Shape.Rotation = Math.Round(dblRotation, intPositionPrecision)

                    objComponents(intComponent).Name = ComponentName

                    intComponent += 1

                Next

            End If

            ' Add any line sgments from cuts to the component array
            If CutLineSegList IsNot Nothing Then

                For Each kvPair As KeyValuePair(Of String, clsLineSegment()) In CutLineSegList

                    ReDim Preserve objComponents(intComponent)

                    Dim dblValue() As Double = New Double(1) {}
                    compType = FeatureTypeFromName(kvPair.Key)

                    Try
                        ' Cut keys were added to ExtrusionReferences during the walk, so each cut
                        ' gets its own height range here.
                        ExtrusionReferences.TryGetValue(kvPair.Key, dblValue)
                        If dblValue IsNot Nothing Then ZMax = dblValue(0) : ZMin = dblValue(1)
                    Catch ex As Exception

                    End Try

                    objComponents(intComponent) = New clsBaseComponent

                    objComponents(intComponent).Type = compType
                    objComponents(intComponent).Shape.Source = clsBaseGeometry.SourceType.FromSolidWorks

                    'Add the data to the array
                    objComponents(intComponent).Shape.AddAndSortLineSegments(kvPair.Value, False, False)
                    objComponents(intComponent).Shape.AddZHeightData(ComponentName, ZMin, ZMax)

                    'Calculate the rotation for the current model document %%SW
                    Dim dblRotation As Double = ModeltoAssyRotation2(objCurrentComponent)

                    If objCurrentComponent Is Nothing Then
                        objComponents(intComponent).ID = objSWModel.GetTitle()
                    Else
                        objComponents(intComponent).ID = objCurrentComponent.GetPathName()
                    End If

                    objComponents(intComponent).Name = ComponentName

                    'Always round the assembly component locations to 6 decimal places(um) to avoid errors with slightly different positions
                    ' in an array of components.
                    objComponents(intComponent).Shape.Xpos = Math.Round(dblCurrentX, intPositionPrecision)
                    objComponents(intComponent).Shape.Ypos = Math.Round(dblCurrentY, intPositionPrecision)
                    objComponents(intComponent).Shape.Rotation = Math.Round(dblRotation, intPositionPrecision)

                    objComponents(intComponent).Name = ComponentName

                    intComponent += 1
                Next
            End If

            ' Only merged mode fills this array. The merged board is added last as a single Board
            ' record, with the height range of its board extrusions.
            If outlineLineSegments IsNot Nothing Then

                ReDim Preserve objComponents(intComponent)

                objComponents(intComponent) = New clsBaseComponent

                objComponents(intComponent).Type = clsBaseComponent.ComponentType.Board
                objComponents(intComponent).Shape.Source = clsBaseGeometry.SourceType.FromSolidWorks

                'Add the data to the array
                objComponents(intComponent).Shape.AddAndSortLineSegments(outlineLineSegments, False, True)
                objComponents(intComponent).Shape.AddZHeightData(ComponentName, dblBoardZMin, dblBoardZMax)

                'Calculate the rotation for the current model document %%SW
                Dim dblRotation As Double = ModeltoAssyRotation2(objCurrentComponent)

                If objCurrentComponent Is Nothing Then
                    objComponents(intComponent).ID = objSWModel.GetTitle()
                Else
                    objComponents(intComponent).ID = objCurrentComponent.GetPathName()
                End If

                objComponents(intComponent).Name = ComponentName

                'Always round the assembly component locations to 6 decimal places(um) to avoid errors with slightly different positions
                ' in an array of components.
                objComponents(intComponent).Shape.Xpos = Math.Round(dblCurrentX, intPositionPrecision)
                objComponents(intComponent).Shape.Ypos = Math.Round(dblCurrentY, intPositionPrecision)
                objComponents(intComponent).Shape.Rotation = Math.Round(dblRotation, intPositionPrecision)

                objComponents(intComponent).Name = ComponentName

                intComponent += 1

            End If
        Catch
            ' The walk failed: the bar goes back to the end (1) and no part records are given.
            If objFeatMgr IsNot Nothing Then objFeatMgr.EditRollback(1, "")
            objComponents = Nothing
        End Try


        ' Nothing when no record was created.
        Return objComponents

    End Function

    ''' <summary>
    ''' Splits outline loops into edge segments and circular holes. A circular loop that is not the
    ''' outer outline goes to objHoles as one entry per curve; every other curve goes into the
    ''' returned array. When isBoard is False there is no outer outline, so every circular loop
    ''' counts as a hole.
    ''' </summary>
    Private Function GetLineSegmentsFromOutlines(ByVal outLines As OutlineHashtable, ByVal isBoard As Boolean, _
                                                 ByVal Orientation As Byte, objComponent As Component2, _
                                                 Optional ByRef objHoles() As clsLineSegment = Nothing) As clsLineSegment()

        Dim outlinePerimeter As clsOutline = Nothing
        Dim swCurve As Curve
        Dim outLinesegmentArray() As clsLineSegment = Nothing

        Dim i As Integer
        Dim j As Integer

        Dim curveData As clsOutlineCurve
        Dim outerOutline As clsOutline = Nothing
        Dim objOutlineLine As clsLineSegment

        Try

            If isBoard Then

                ' SetOuter must run before OuterOutline is read.
                outLines.SetOuter()
                outerOutline = outLines.OuterOutline

            End If

            For Each outlinePerimeter In outLines.Values

                For Each curveData In outlinePerimeter.Curves.Values

                    ' The check compares object references, not shapes.
                    If Not outlinePerimeter Is outerOutline And outlinePerimeter.IsCircle Then

                        ' objHoles is filled from index 0, so entries already in a passed-in array
                        ' are overwritten rather than added to. Hole entries are stored even when
                        ' the conversion returns Nothing.
                        ReDim Preserve objHoles(j)

                        swCurve = curveData.swCurve
                        objHoles(j) = LineSegmentFromSwCurve(swCurve, Orientation)

                        j += 1

                    Else
                        swCurve = curveData.swCurve
                        objOutlineLine = LineSegmentFromSwCurve(swCurve, Orientation)

                        ' Curves that do not convert to a segment are dropped from the outline.
                        If Not objOutlineLine Is Nothing Then

                            ReDim Preserve outLinesegmentArray(i)
                            outLinesegmentArray(i) = objOutlineLine
                            i += 1

                        End If

                    End If

                Next

            Next

            ' Nothing when no non-hole segment was found.
            Return outLinesegmentArray

        Catch
            ' On any exception the segments are discarded, but objHoles may already hold some
            ' entries.
            Return Nothing

        End Try

    End Function

End Class
