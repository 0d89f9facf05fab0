' Builds copper geometry for a SolidWorks board model by turning trace line segments into
' thickened solid bodies, and pad or part extrusions into profile bodies, then adding or cutting
' them against a base body. AddTracesToBody walks the trace list, checks the build stage before
' each trace through GetBuildStage, and calls AddTraceToBody, which builds one sheet per segment,
' merges and thickens the sheets, and adds the vias. AddExtrusionsToBody puts add extrusions ahead
' of cuts with OrderExtrusions, merges them into one tool body and applies it through
' doBooleanOnBodies. The useTracesDecal flag is shared by both trace methods and switches them to
' a vias-only path. GetBodyHeight and the two comparison functions are standalone helpers for
' bounding-box height and geometry equality.
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.SWRoutingLib
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Partial Public Class clsSWFunc

    ''' <summary>
    ''' Returns baseBody, or Nothing when adding a thickened trace to it fails. Reports partial
    ''' failure through bSuccess and reports whether any copper was added through traceAdded.
    ''' zHeight is left holding the height of the last extrusion processed.
    ''' </summary>
    Private Function AddTraceToBody(baseBody As Body, _
                                    trace As cwUDTDEF.clsTrace, _
                                    layerNoMax As Integer, _
                                    layerNoMin As Integer, _
                                    offsetFromBoard As Double, _
                                    ByRef bSuccess As Boolean, _
                                    thickenEachSegment As Boolean, _
                                    feedbackfunc As ShowFeedback, _
                                    ByRef traceAdded As Boolean, _
                                    onlyTopAndBottom As Boolean, _
                                    ByRef zHeight As Double, _
                                    ByRef swModeler As SolidWorks.Interop.sldworks.Modeler, _
                                    ByRef swMathUtility As SolidWorks.Interop.sldworks.MathUtility) _
        As Object

        Dim segmentSheet As Body2 = Nothing
        Dim traceBody As Body2 = Nothing
        Dim thickenedBody As Body2 = Nothing
        Dim extrusions As cwUDTDEF.clsExtrusion()
        Dim boolstatus As Integer = 0
        Dim relativeZOffset As Double = 0
        Dim bodies As Body2() = Nothing
        Dim bodyCount As Integer = 0
        Dim thickenedBodies As Body2()

        ' Outputs are reset on every call because AddTracesToBody reuses the same variables for
        ' each trace.
        bSuccess = True
        traceAdded = False
        'decals
        If useTracesDecal Then
            ' In decal mode only the vias are built. The trace segments themselves are not
            ' modelled, and the body returned by AddViasToBody is not used.
            AddViasToBody(baseBody, trace, layerNoMax, layerNoMin, _
                          offsetFromBoard, feedbackfunc, onlyTopAndBottom, swModeler, swMathUtility)
            Return baseBody
        End If

        ' Top traces take extrusions from the layer just above layerNoMax, and bottom traces take
        ' them from the layer just below layerNoMin.
        If trace.Shape.OnTop Then
            extrusions = GetExtrusionsByLayerNo(trace.Shape.Extrusions, layerNoMax + 1, True, False)
        Else
            extrusions = GetExtrusionsByLayerNo(trace.Shape.Extrusions, layerNoMin - 1, True, False)
        End If

        If extrusions Is Nothing Then Return baseBody

        For Each ext In extrusions

            bodyCount = 0
            bodies = Nothing
            traceBody = Nothing

            ' The offset shifts the start only on top, but it is subtracted from the height on
            ' both sides. For example, on top with zMin 1.6, zMax 1.635 and offset 0.01, the
            ' segment starts at 1.61 and is 0.025 high.
            relativeZOffset = ext.zMin

            If trace.Shape.OnTop Then relativeZOffset += offsetFromBoard

            zHeight = ext.zMax - ext.zMin - offsetFromBoard

            ' A zero width would give a zero thickening, so the extrusion is skipped.
            If ext.LineWidth = 0 Then Continue For

            If Not ext.LineSegments Is Nothing Then

                ' The cleaned segments replace the originals, and the count is updated so the two
                ' stay consistent.
                ext.LineSegments = CleanLineSegments2(ext.LineSegments)

                ext.nLineSegments = ext.LineSegments.Length

                'each linesegment converted to a sheetbody
                'then a thicken is done on the combined sheetbodies
                'this allows for lines having direction changes to have
                'no gaps or be overlapping (which causes merge problems)
                'generally it is faster to convert multiple sheet bodies into one
                'then convert as one
                'but combining the sheet bodies causes non self intersecting body 
                'errors.
                'this method works
                Dim segIdx As Integer = 0
                For Each seg In ext.LineSegments
                    segmentSheet = GetSurfaceSegment(seg, cwOPTDEF.clsOptions.Instance.Orientation, _
                                        relativeZOffset, zHeight, swModeler, swMathUtility)


                    If Not segmentSheet Is Nothing Then

                        ' Copies of every sheet are kept so that ThickenTrace can thicken them one
                        ' by one if thickening the merged sheet fails.
                        ReDim Preserve bodies(bodyCount)
                        bodies(bodyCount) = segmentSheet.Copy
                        bodyCount += 1

                        If traceBody Is Nothing Then

                            ' traceBody is never assigned in per-segment mode, so every sheet
                            ' takes this branch and is thickened and added to the base on its own.
                            If thickenEachSegment Then
                                If Not ext.variableLineWidth Then
                                    ' Thickening in both directions by half the width divided by
                                    ' 1000 gives a total thickness of width/1000. For example, a
                                    ' width of 0.25 gives 0.000125 per side.
                                    thickenedBody = swModeler.ThickenSheet(segmentSheet, _
                                                                           ext.LineWidth/2000, swThickenDirection_e.swThickenDirection_Both)
                                Else
                                    ' Variable-width traces read the width of the current segment
                                    ' by its position, segIdx, in the cleaned segment list.
                                    thickenedBody = swModeler.ThickenSheet(segmentSheet, _
                                                                           ext.LineWidths(segIdx)/2000, swThickenDirection_e.swThickenDirection_Both)
                                End If
                                If Not thickenedBody Is Nothing Then
                                    thickenedBody = AddViasToBody(thickenedBody, trace, layerNoMax, layerNoMin, _
                                                           offsetFromBoard, feedbackfunc, onlyTopAndBottom, swModeler, swMathUtility)
                                    ' A failed add to the base abandons the whole trace and
                                    ' returns Nothing, so the caller sees both Nothing and
                                    ' bSuccess False.
                                    If baseBody.Operations2(swBodyOperationType_e.SWBODYADD, thickenedBody, boolstatus) _
                                        Is Nothing _
                                    Then
                                        bSuccess = False
                                        Return Nothing
                                    Else
                                        traceAdded = True
                                    End If
                                Else
                                    bSuccess = False
                                End If
                            Else
                                ' In merged mode the first valid sheet becomes the seed, and later
                                ' sheets are unioned into it.
                                traceBody = segmentSheet
                            End If
                        Else
                            Try
                                ' If a union fails or throws, that sheet is left out of traceBody,
                                ' but its copy is still in bodies for the fallback.
                                Dim added As Object = traceBody.Operations2(swBodyOperationType_e.SWBODYADD, segmentSheet, boolstatus)
                                If Not added Is Nothing Then traceBody = added(0)
                            Catch ex As Exception
                            End Try
                        End If
                    Else
                        Try
                            ' A missing sheet counts as a failure only when the segment has length
                            ' at 4 decimals. A length of 0.00004 rounds to 0 and is ignored.
                            If Math.Round(seg.Length, 4) <> 0 Then bSuccess = False
                        Catch ex As Exception
                            MsgBox(ex.ToString)
                        End Try
                    End If
                    segIdx += 1
                Next

            End If

            If Not traceBody Is Nothing Then

                ' The merged sheet is thickened once, so direction changes between segments
                ' neither leave gaps nor overlap.
                thickenedBody = swModeler.ThickenSheet(traceBody, ext.LineWidth/2000, swThickenDirection_e.swThickenDirection_Both)
                If Not thickenedBody Is Nothing Then
                    thickenedBody = AddViasToBody(thickenedBody, trace, layerNoMax, layerNoMin, _
                                           offsetFromBoard, feedbackfunc, onlyTopAndBottom, swModeler, swMathUtility)
                    If baseBody.Operations2(swBodyOperationType_e.SWBODYADD, thickenedBody, boolstatus) _
                                                            Is Nothing _
                    Then
                        bSuccess = False
                        Return Nothing
                    Else
                        traceAdded = True
                    End If
                Else
                    ' Fallback: the individual sheet copies are thickened separately. Unlike the
                    ' other paths, a failed add here only clears bSuccess and does not stop the
                    ' loop.
                    thickenedBodies = ThickenTrace(bodies, ext.LineWidth/2000, swModeler)
                    If Not thickenedBodies Is Nothing Then

                        For Each tb In thickenedBodies
                            tb = AddViasToBody(tb, trace, layerNoMax, layerNoMin, _
                                               offsetFromBoard, feedbackfunc, onlyTopAndBottom, swModeler, swMathUtility)
                            If baseBody.Operations2(swBodyOperationType_e.SWBODYADD, tb, boolstatus) Is Nothing Then bSuccess = False

                        Next
                    Else
                        ' Last fallback: the whole trace is rebuilt with per-segment thickening.
                        ' That mode never sets traceBody, so this recursion cannot repeat, and its
                        ' return value is ignored.
                        AddTraceToBody(baseBody, trace, layerNoMax, layerNoMin, offsetFromBoard, _
                                       bSuccess, True, feedbackfunc, traceAdded, onlyTopAndBottom, zHeight, swModeler, swMathUtility)
                    End If
                End If
            End If
        Next

        Return baseBody

    End Function

    ''' <summary>
    ''' Adds every trace that is not filtered out into baseBody and reports progress and result
    ''' messages. iRet ends up as the build stage read before the last processed trace, or keeps the
    ''' caller's value if no trace was processed.
    ''' </summary>
    Private Function AddTracesToBody(ByVal objRevisions As cwUDTDEF.clsECADRevisions, _
                                     baseBody As Body, _
                                     traces As cwUDTDEF.clsTrace(), _
                                     layerNoMax As Integer, _
                                     layerNoMin As Integer, _
                                     offsetFromBoard As Double, _
                                     ByRef iRet As Integer, _
                                     feedbackfunc As ShowFeedback, _
                                     progbarfunc As ProgressBarValue, _
                                     onlyTopAndBottom As Boolean, _
                                     ByRef zHeight As Double, _
                                     copperLayerNo As Integer, _
                                     ByRef swModeler As SolidWorks.Interop.sldworks.Modeler, _
                                     ByRef swMathUtility As SolidWorks.Interop.sldworks.MathUtility) _
        As Body2

        Dim idx As Integer
        Dim traceCount As Integer
        Dim addedTraceCount As Integer = 0
        Dim selectedPartNames() As String = Nothing
        ' An untouched copy of the base is kept so the loop can start again from the original
        ' geometry.
        Dim untouchedBase As Body2 = baseBody.Copy()
        Dim traceAdded As Boolean = False
        Dim bSuccess As Boolean
        Dim bTraceAdded As Boolean
        'decals
        If Not traces Is Nothing Then
RestartTraces:
            idx = 0
            traceCount = traces.Length


            If useTracesDecal Then
                feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(2121, _
                    copperLayerNo.ToString), 0)
            Else
                feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(10, _
                    traces.Length, False), 0)            'message 10 trace pads
            End If

            For Each trace In traces
                'these will always be pads we need to exclude if export to PCAD option selected
                If Not selectedPartNames Is Nothing Then
                    If Array.IndexOf(selectedPartNames, idx.ToString) <> -1 Then
                        idx += 1
                        Continue For
                    End If
                End If

                ' Filtered traces advance neither idx nor the progress bar, so the progress value
                ' can stay below traceCount.
                If Not trace.IsFilteredOut Then

                    ' The stage is read before each trace, so a cancel stops the loop before the
                    ' next trace is built and leaves the cancel stage in iRet.
                    iRet = GetBuildStage(objRevisions)
                    If iRet <> cwUDTDEF.clsECADRevisions.eBuildStage.eBuildOK Then Exit For
                    ' The first extrusion's variableLineWidth selects per-segment thickening,
                    ' because only that path reads the per-segment widths.
                    AddTraceToBody(baseBody, trace, layerNoMax, layerNoMax, offsetFromBoard, _
                                   bSuccess, trace.Shape.Extrusions(0).variableLineWidth, feedbackfunc, bTraceAdded, _
                                   onlyTopAndBottom, zHeight, swModeler, swMathUtility)

                    If bTraceAdded Then addedTraceCount += 1

                    ' A failed trace is reported by its index and name, and the loop continues
                    ' with the next trace.
                    If Not bSuccess Then
                        feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(1544, _
                            idx.ToString, trace.Name), 0)
                    End If
                    idx += 1
                    progbarfunc.Invoke(idx, traceCount)
                End If
            Next
            'export to PCAD check
            If Not selectedPartNames Is Nothing And Not traceAdded Then
                If Marshal.IsComObject(baseBody) Then Marshal.ReleaseComObject(baseBody)
                baseBody = untouchedBase
                traceAdded = True
                idx = 0
                GoTo RestartTraces
            End If

            ' Chooses the final message from the stage that ended the loop. Only the user-cancel
            ' case resets BuildStage to OK; the debugging cancel leaves it unchanged.
            Select Case iRet
                Case cwUDTDEF.clsECADRevisions.eBuildStage.eBuildOK
                    If useTracesDecal Then
                        feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(2122, _
                            copperLayerNo.ToString, False), 22)
                    Else
                        feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(11, _
                            addedTraceCount.ToString, False), 22)
                    End If
                Case cwUDTDEF.clsECADRevisions.eBuildStage.eBuildCancelledByUser
                    feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(13, _
                        False), 0)            'message 13 process cancelled
                    objRevisions.BuildStage = cwUDTDEF.clsECADRevisions.eBuildStage.eBuildOK
                Case cwUDTDEF.clsECADRevisions.eBuildStage.eBuildCancelledDubugging
                    feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(38, _
                        False), 0)            'message 38 cancelled by user (debugging)
            End Select

        End If

        Return baseBody
    End Function

    ''' <summary>
    ''' Stable partition: add extrusions first, then every other type, each group keeping its input
    ''' order. For example, [cut A, add B, cutToLayer C, add D] becomes [B, D, A, C]. An empty input
    ''' array also returns Nothing.
    ''' </summary>
    Private Function OrderExtrusions(extrusions As cwUDTDEF.clsExtrusion()) _
        As cwUDTDEF.clsExtrusion()

        Dim extOut As cwUDTDEF.clsExtrusion() = Nothing
        Dim cnt As Integer = 0
        If extrusions Is Nothing Then Return Nothing
        For Each ext In extrusions
            If ext.ExtrudeType = cwUDTDEF.clsExtrusion.enmExtrudeType.enmAdd Then 'first the add extrusions
                ReDim Preserve extOut(cnt)
                extOut(cnt) = ext
                cnt += 1
            End If
        Next

        For Each ext In extrusions
            If ext.ExtrudeType <> cwUDTDEF.clsExtrusion.enmExtrudeType.enmAdd Then 'then the cut/holes
                ReDim Preserve extOut(cnt)
                extOut(cnt) = ext
                cnt += 1
            End If
        Next

        Return extOut

    End Function


    ''' <summary>
    ''' Merges the extrusions into one tool body and adds it to, or cuts it from, baseBody. success
    ''' becomes False only when no tool body is produced or an exception occurs. When an add to the
    ''' base fails, the tool body is returned through disjointBody while success stays True. The
    ''' first result body replaces baseBody.
    ''' </summary>
    Private Function AddExtrusionsToBody(ByRef baseBody As Body, _
                                         extrusions As cwUDTDEF.clsExtrusion(), _
                                         xpos As Double, _
                                         ypos As Double, _
                                         offsetFromBoard As Double, _
                                         isBase As Boolean, _
                                         onTop As Boolean,
                                         ByRef success As Boolean, _
                                         ByRef ZHeight As Double, _
                                         ByRef ZOffset As Double, _
                                         ByRef disjointBody As Body2, _
                                         cutHoles As Boolean, _
                                         ByRef swModeler As SolidWorks.Interop.sldworks.Modeler, _
                                         ByRef swMathUtility As SolidWorks.Interop.sldworks.MathUtility) _
        As Object

        'returns false fails
        '.. if no baseBody defined
        '.. if disjoint othersize we cannot create anything and must exit
        'cutHoles true cut is performed if false only add is performed

        'You cannot cut all of a body away this will throw an exception

        Dim ProfileBody As Body2
        Dim totalBody As Body2 = Nothing
        Dim totalAddBody As Body2 = Nothing
        Dim lastExt As cwUDTDEF.clsExtrusion = Nothing
        Dim swBoolOption As Integer
        Dim modifiedExtrusion As cwUDTDEF.clsExtrusion
        Dim boolStatus As Integer = Nothing
        Dim nExtCount As Integer = 0

        Dim swBoolOperationErr As Integer
        Dim retObjs As Object = Nothing
        success = True
        ' Ordering makes the add bodies exist before any cut is applied to them.
        extrusions = OrderExtrusions(extrusions)
        disjointBody = Nothing
        Dim opType As swBodyOperationType_e

        Try
            If Not extrusions Is Nothing Then

                'create a total body from every last added extrusion definition
                For Each ext In extrusions

                    ' When cutHoles is False, only add extrusions are merged.
                    If ext.ExtrudeType <> cwUDTDEF.clsExtrusion.enmExtrudeType.enmAdd And Not cutHoles Then Continue For 'only want add holes at this stage

                    retObjs = Nothing
                    ' After the first extrusion, a cut-to-layer becomes a plain cut limited to the
                    ' previous extrusion's layer and definition z limits. The extrusion is copied
                    ' first so the caller's object is left unchanged.
                    If Not lastExt Is Nothing Then
                        modifiedExtrusion = ext.Copy()
                        If modifiedExtrusion.ExtrudeType = cwUDTDEF.clsExtrusion.enmExtrudeType.enmCutToLayer Then
                            modifiedExtrusion.ExtrudeType = cwUDTDEF.clsExtrusion.enmExtrudeType.enmCut

                            modifiedExtrusion.zMaxLayer = lastExt.zMaxLayer
                            modifiedExtrusion.zMinLayer = lastExt.zMinLayer

                            modifiedExtrusion.zMaxDef = lastExt.zMaxDef
                            modifiedExtrusion.zMinDef = lastExt.zMinDef
                        End If
                    Else
                        ' The first extrusion is used as is, so a cut-to-layer in first position
                        ' keeps its type.
                        modifiedExtrusion = ext
                    End If
                    nExtCount = nExtCount + 1

                    ProfileBody = GetProfileBody(modifiedExtrusion, xpos, ypos, offsetFromBoard, isBase, onTop, ZHeight, ZOffset, swModeler, swMathUtility)

                    If Not totalAddBody Is Nothing And Not ProfileBody Is Nothing Then

                        If modifiedExtrusion.ExtrudeType = cwUDTDEF.clsExtrusion.enmExtrudeType.enmAdd Then
                            retObjs = doBooleanOnBodies(swBodyOperationType_e.SWBODYADD, totalAddBody, ProfileBody, swBoolOperationErr)
                        Else
                            Try
                                ' A cut that throws is ignored, so totalAddBody keeps its previous
                                ' value.
                                retObjs = doBooleanOnBodies(swBodyOperationType_e.SWBODYCUT, totalAddBody, ProfileBody, swBoolOperationErr)
                            Catch ex As Exception
                            End Try
                        End If

                    ElseIf Not ProfileBody Is Nothing AndAlso retObjs Is Nothing Then
                        ' retObjs is cleared at the start of each pass, so this branch wraps the
                        ' first profile, or any profile met while no tool body exists yet.
                        retObjs = New Object(0) {}
                        retObjs(0) = ProfileBody
                    End If

                    If Not retObjs Is Nothing Then totalAddBody = retObjs(0)

                    ' Keeps the previous tool body when a boolean returned nothing, and takes the
                    ' profile when no tool body exists yet.
                    If totalAddBody Is Nothing Then totalAddBody = ProfileBody 'this will only be first ext

                    lastExt = modifiedExtrusion

                Next
            End If

            'and add it or cut from the totalBody
            If Not totalAddBody Is Nothing Then
                If Not baseBody Is Nothing Then
                    ' A single non-add extrusion is cut from the base. Every other case is added
                    ' to it.
                    If extrusions.Length = 1 And extrusions(0).ExtrudeType <> cwUDTDEF.clsExtrusion.enmExtrudeType.enmAdd Then
                        retObjs = doBooleanOnBodies(swBodyOperationType_e.SWBODYCUT, baseBody, totalAddBody, swBoolOperationErr)
                    Else
                        retObjs = doBooleanOnBodies(swBodyOperationType_e.SWBODYADD, baseBody, totalAddBody, swBoolOperationErr)
                        ' The tool body is returned separately when it could not be joined to the
                        ' base. The caller decides what to do with it.
                        If retObjs Is Nothing Then disjointBody = totalAddBody
                    End If
                Else
                    ' With no base, the merged tool becomes the base.
                    baseBody = totalAddBody
                End If
            Else
                success = False
            End If
        Catch ex As Exception
            success = False
        End Try

        ' Only the first result body becomes the new base. Any others are returned to the caller
        ' in retObjs.
        If Not retObjs Is Nothing Then baseBody = retObjs(0)

        Return retObjs
    End Function

    ''' <summary>
    ''' MatchedBoolean is used when both bodies have a face, seeded with the first face of each.
    ''' Otherwise it falls back to Operations2. Returns the result body array, or Nothing on
    ''' failure.
    ''' </summary>
    Private Function doBooleanOnBodies(ByRef operationType As swBodyOperationType_e, _
                                       ByRef baseBody As Body, _
                                       ByRef toolBody As Body, _
                                       ByRef iErr As Integer) As Object

        Dim baseFace As Object 'sw sheet body already exists
        Dim toolFace As Object 'current sw model body

        baseFace = baseBody.GetFirstFace()
        toolFace = toolBody.GetFirstFace()

        If Not baseFace Is Nothing And Not toolFace Is Nothing Then
            Return (baseBody.MatchedBoolean(operationType, toolBody, 0, baseFace, toolFace, iErr))
        Else
            Return (baseBody.Operations2(operationType, toolBody, iErr))
        End If

    End Function

    ''' <summary>
    ''' Pending window messages are processed first, so changes that UI event handlers make to
    ''' BuildStage are seen on this read.
    ''' </summary>
    Private Function GetBuildStage(ByVal objRevisions As cwUDTDEF.clsECADRevisions) As Integer
        System.Windows.Forms.Application.DoEvents()
        Return objRevisions.BuildStage
    End Function

    ''' <summary>
    ''' GetBodyBox returns xmin, ymin, zmin, xmax, ymax, zmax. Orientation 1 measures z, 2 measures
    ''' y and 3 measures x. Any other orientation, or a null body, gives 0.
    ''' </summary>
    Public Function GetBodyHeight(ByVal body As Body2, orientation As Byte) As Double

        Dim dimensions As Object
        If body Is Nothing Then Return 0
        dimensions = body.GetBodyBox()
        Select Case orientation
            Case 1
                Return Math.Abs(dimensions(5) - dimensions(2))
            Case 2
                Return Math.Abs(dimensions(4) - dimensions(1))
            Case 3
                Return Math.Abs(dimensions(3) - dimensions(0))
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares the arrays position by position, so the same extrusions in a different order count
    ''' as different.
    ''' </summary>
    Private Function CompareExtrusionGeometryArrays(extArr1 As cwUDTDEF.clsExtrusion(), _
                                                    extArr2 As cwUDTDEF.clsExtrusion()) As Boolean

        If Not extArr1 Is Nothing And Not extArr2 Is Nothing Then
            If extArr1 Is Nothing Or extArr2 Is Nothing Then Return False
            If extArr1.Length <> extArr2.Length Then Return False
            For idx = 0 To extArr1.Length - 1
                If Not CompareExtrusionGeometries(extArr1(idx), extArr2(idx)) Then Return False
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Compares the extrusion type and each segment's endpoints and IncludeAngle with exact
    ''' floating-point equality. Widths and z limits are not compared. Two extrusions with no
    ''' segments are equal when their types match.
    ''' </summary>
    Private Function CompareExtrusionGeometries(ext1 As cwUDTDEF.clsExtrusion, _
                                                ext2 As cwUDTDEF.clsExtrusion) As Boolean

        Dim boolOut As Boolean = True

        If Not ext1 Is Nothing And Not ext2 Is Nothing Then
            If ext1 Is Nothing Or ext2 Is Nothing Then Return False
            If ext1.ExtrudeType <> ext2.ExtrudeType Then Return False
            If ext1.LineSegments Is Nothing And ext2.LineSegments Is Nothing Then Return True
            If ext1.LineSegments Is Nothing Or ext2.LineSegments Is Nothing Then Return False
            If ext1.LineSegments.Length <> ext2.LineSegments.Length Then Return False
            For idx = 0 To ext1.LineSegments.Length - 1
                If ext1.LineSegments(idx).x1 <> ext2.LineSegments(idx).x1 Or _
                   ext1.LineSegments(idx).x2 <> ext2.LineSegments(idx).x2 Or _
                   ext1.LineSegments(idx).y1 <> ext2.LineSegments(idx).y1 Or _
                   ext1.LineSegments(idx).y2 <> ext2.LineSegments(idx).y2 Or _
                   ext1.LineSegments(idx).IncludeAngle <> ext2.LineSegments(idx).IncludeAngle _
                Then Return False
            Next
        End If
        Return boolOut
    End Function

End Class
