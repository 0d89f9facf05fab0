' Private helpers that turn lists of 2D line and arc segments into SolidWorks sheet and solid
' bodies, and that tidy those lists. CleanLineSegments, CleanLineSegments2 and FilterLineSegments
' merge or drop segments by editing the kept segment objects in place, so the caller's input array
' sees the changed end points. GetSurfaceSegment turns one segment into a trimmed sheet body, and
' ThickenTrace unites and thickens such sheets into solids. AddViasToBody applies via extrusions,
' chosen by GetExtrusionsByLayerNo, to a body. The Modeler and MathUtility are passed in by each
' caller rather than held as state.
Imports cwOPTDEF.clsOptions
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports swCADFunc.clsSWAttFunc
Imports swCADFunc.clsSWDMFunc
Imports cwUDTDEF
Imports swCADFunc.clsSWFunc
Imports cwLanguage.clsLanguage
Imports cwConst
Imports cwEDMDUDT
Imports SWRouting

Partial Public Class clsSWFunc

#Region "Private Functions"
    ''' <summary>
    ''' Builds a sheet body for one segment: a base curve is swept along normalVector, then trimmed
    ''' to a four-sided loop that runs from start to end and is raised by normalVector. Returns
    ''' Nothing for a segment whose end equals its start in x and y, or when building a trim curve
    ''' throws.
    ''' </summary>
    Private Function GetSurfaceSegment(ByVal lineSegment As clsLineSegment, ByVal Orientation As Byte, ByVal zOffset As Double, ByVal height As Double, ByRef swModeler As Modeler, ByRef swMath As MathUtility) As Body2
        Dim startPoint() As Double = New Double(2) {}
        Dim endPoint() As Double = New Double(2) {}
        Dim centerPoint() As Double = New Double(2) {}
        Dim axisVector() As Double = New Double(2) {}
        Dim normalVector() As Double = New Double(2) {}
        Dim edgePoint() As Double = New Double(2) {}

        Dim startMP As MathPoint
        Dim endMP As MathPoint

        ''Check for zero length
        If lineSegment.x1 = lineSegment.x2 And lineSegment.y1 = lineSegment.y2 Then
            Return Nothing
        End If

        ' GetPointsFromLineSegment fills the five arrays allocated above; everything below reads
        ' them.
        GetPointsFromLineSegment(lineSegment, Orientation, zOffset, height, startPoint, centerPoint, endPoint, normalVector, axisVector, 0.0, 0.0)
        startMP = swMath.CreatePoint(startPoint)
        endMP = swMath.CreatePoint(endPoint)
        ' linevector runs from start to end, so it gives both the straight base edge and, scaled
        ' by -1, the top edge running back.
        Dim linevector As MathVector = endMP.Subtract(startMP)

        Dim lineCurve As Curve
        Dim planeSurface As Surface
        Dim resultBody As Body2
        If lineSegment.segType = clsLineSegment.enumsegType.segTypeLine Then
            lineCurve = swModeler.CreateLine(startPoint, linevector.ArrayData)
            planeSurface = swModeler.CreateSweptSurface(lineCurve, normalVector)
        ElseIf lineSegment.segType = clsLineSegment.enumsegType.segTypeArc Then
            ' The radius is half of Diameter divided by 1000, and the same endPoint is passed as
            ' both arc ends.
            lineCurve = swModeler.CreateArc(centerPoint, normalVector, lineSegment.Diameter / 2000, endPoint, endPoint)
            If Not lineCurve Is Nothing Then
                planeSurface = swModeler.CreateSweptSurface(lineCurve, normalVector)
            Else
                ' Failed to create arc surface...
                edgePoint = GetEdgePt(centerPoint, lineSegment.Diameter / 2000, Orientation)
                lineCurve = swModeler.CreateArc(centerPoint, normalVector, lineSegment.Diameter / 2000, edgePoint, edgePoint)
                If lineCurve Is Nothing Then
                    ' Create line instead
                    lineCurve = swModeler.CreateLine(startPoint, linevector.ArrayData)
                Else
                    Dim closestStart As Object
                    Dim closestEnd As Object
                    ' Start and end are projected onto the retried arc, so the trim loop touches
                    ' the curve. The MathPoints are rebuilt because the raised points below are
                    ' computed from startMP and endMP.
                    closestStart = lineCurve.GetClosestPointOn(startPoint(0), startPoint(1), startPoint(2))
                    closestEnd = lineCurve.GetClosestPointOn(endPoint(0), endPoint(1), endPoint(2))
                    startPoint(0) = closestStart(0)
                    startPoint(1) = closestStart(1)
                    startPoint(2) = closestStart(2)
                    endPoint(0) = closestEnd(0)
                    endPoint(1) = closestEnd(1)
                    endPoint(2) = closestEnd(2)
                    startMP = swMath.CreatePoint(startPoint)
                    endMP = swMath.CreatePoint(endPoint)
                End If
                planeSurface = swModeler.CreateSweptSurface(lineCurve, normalVector)
            End If
        Else
            ' Any other segment type gets a planar surface through centerPoint. trimCurves then
            ' stays Nothing, and Nothing is what reaches CreateTrimmedSheet4.
            planeSurface = swModeler.CreatePlanarSurface2(centerPoint, normalVector, axisVector)
        End If

        'Trim Surface
        Dim normalMVector As MathVector = swMath.CreateVector(normalVector)
        ' Calculate offset of start and end points by line height for normal direction
        Dim raisedEndPt() As Double = CType(CType(endMP.AddVector(normalMVector), MathPoint).ArrayData, Double())
        ' Calculate offset of start and end points by line height for normal direction (on other side)
        Dim raisedStartPt() As Double = CType(CType(startMP.AddVector(normalMVector), MathPoint).ArrayData, Double())
        'Create lines for trimming using LineTracks
        Dim trimCurves() As Curve = Nothing
        ' The four edges form a closed loop in order: start to end, end up to raisedEnd, raisedEnd
        ' back to raisedStart, and raisedStart down to start. For example, start (0,0,0), end
        ' (1,0,0) and normal (0,0,0.2) give the corners (0,0,0), (1,0,0), (1,0,0.2) and (0,0,0.2).
        Try
            If lineSegment.segType = clsLineSegment.enumsegType.segTypeLine Or lineSegment.segType = clsLineSegment.enumsegType.segTypeArc Then
                ReDim trimCurves(3)
                trimCurves(0) = swModeler.CreateLine(startPoint, linevector.ArrayData)
                trimCurves(0) = trimCurves(0).CreateTrimmedCurve2(startPoint(0), startPoint(1), startPoint(2), endPoint(0), endPoint(1), endPoint(2))
                trimCurves(1) = swModeler.CreateLine(endPoint, normalMVector.ArrayData)
                trimCurves(1) = trimCurves(1).CreateTrimmedCurve2(endPoint(0), endPoint(1), endPoint(2), raisedEndPt(0), raisedEndPt(1), raisedEndPt(2))

                trimCurves(2) = swModeler.CreateLine(raisedEndPt, linevector.Scale(-1).ArrayData)
                trimCurves(2) = trimCurves(2).CreateTrimmedCurve2(raisedEndPt(0), raisedEndPt(1), raisedEndPt(2), raisedStartPt(0), raisedStartPt(1), raisedStartPt(2))

                trimCurves(3) = swModeler.CreateLine(raisedStartPt, normalMVector.Scale(-1).ArrayData)
                trimCurves(3) = trimCurves(3).CreateTrimmedCurve2(raisedStartPt(0), raisedStartPt(1), raisedStartPt(2), startPoint(0), startPoint(1), startPoint(2))

            End If
            ' Create trimmed surface
        Catch ex As Exception
            ' Any exception while building the trim curves returns Nothing. CreateTrimmedSheet4
            ' itself is outside the Try.
            Return Nothing
        End Try
        resultBody = planeSurface.CreateTrimmedSheet4(trimCurves, False)
        Return resultBody


    End Function
    ''' <summary>
    ''' Picks the extrusions that concern a layer. Non-exact mode keeps those whose
    ''' zMinLayer..zMaxLayer range covers layerNo; exact mode keeps those that start or end on it.
    ''' For example, range 2..5 matches layer 3 only in non-exact mode, while layer 5 matches in
    ''' both.
    ''' </summary>
    Private Function GetExtrusionsByLayerNo(ByVal extrusionsIn() As clsExtrusion, ByVal layerNo As Integer, Optional ByVal getExact As Boolean = False, Optional ByVal onlyHoles As Boolean = False) As clsExtrusion()
        Dim extrusionOut() As clsExtrusion = Nothing
        Dim counter As Integer = 0
        Dim matchCount As Integer
        matchCount = 0
        If extrusionsIn Is Nothing Then Return Nothing

        For ctr As Integer = 0 To extrusionsIn.Length - 1
            ' With onlyHoles set, solid extrusions are never considered.
            If onlyHoles AndAlso extrusionsIn(ctr).ExtrudeType = clsExtrusion.enmExtrudeType.SolidExtrude Then Continue For

            ' Thickness-defined and through extrusions match every layer. They do not count toward
            ' matchCount, so if nothing else matches, Nothing is returned.
            If extrusionsIn(ctr).zMaxDef = clsExtrusion.enmZdefinition.ZdefinitionThickness Or extrusionsIn(ctr).ExtrudeType = clsExtrusion.enmExtrudeType.Through Then
                ReDim Preserve extrusionOut(counter)
                extrusionOut(counter) = extrusionsIn(ctr)
                counter = counter + 1
            ElseIf (Not getExact And extrusionsIn(ctr).zMinLayer <= layerNo And extrusionsIn(ctr).zMaxLayer >= layerNo) _
                Or
                (getExact And (extrusionsIn(ctr).zMaxLayer = layerNo Or extrusionsIn(ctr).zMinLayer = layerNo)) Then
                ReDim Preserve extrusionOut(counter)
                extrusionOut(counter) = extrusionsIn(ctr)
                counter = counter + 1
                matchCount = matchCount + 1
            End If
        Next
        ' With onlyHoles set, the array is returned even if it holds only thickness-defined or
        ' through entries; it is Nothing when nothing was added.
        If onlyHoles Then
            Return extrusionOut
        End If
        ' Without onlyHoles, a list holding only the always-included entries is discarded.
        If matchCount = 0 Then
            Return Nothing
        End If
        Return extrusionOut
    End Function

    ''' <summary>
    ''' For each via of the trace, looks at the layer just outside the trace: one above layerNoMax
    ''' when the trace shape is on top, otherwise one below layerNoMin, using exact layer matching.
    ''' Matching openings that have line segments go to AddExtrusionsToBody. Returns the first body
    ''' of the latest non-Nothing result, or a copy of baseBody when there is none.
    ''' </summary>
    Private Function AddViasToBody(ByVal baseBody As Body2, ByVal tc As clsTrace, ByVal layerNoMax As Integer, ByVal layerNoMin As Integer, ByVal offset As Double, ByVal feedbackfunc As ShowFeedback, ByVal onlyTopAndBottom As Boolean, ByRef swModeler As Modeler, ByRef swMathUtility As MathUtility) As Body2
        Dim colBodies As Object = Nothing
        Dim vias() As clsVia = tc.Vias()
        Dim openingAdded As Boolean = False
        Dim openings() As clsExtrusion

        Dim resultBody As Body2
        ' The copy is what is returned when no opening applies; otherwise it is released below.
        resultBody = baseBody.Copy
        If Not vias Is Nothing Then
            For Each via As clsVia In vias
                If via.IsFilteredOut Then Continue For  'clv21142, filter out
                If tc.Shape.OnTop Then
                    openings = GetExtrusionsByLayerNo(via.Shape.Extrusions, layerNoMax + 1, True)
                Else
                    openings = GetExtrusionsByLayerNo(via.Shape.Extrusions, layerNoMin - 1, True)
                End If
                If openings Is Nothing Then Continue For

                For Each opening As clsExtrusion In openings
                    ' When onlyTopAndBottom is False, only solid extrusions are used; when it is
                    ' True, every opening type is used.
                    If opening.ExtrudeType <> clsExtrusion.enmExtrudeType.SolidExtrude And Not onlyTopAndBottom Then Continue For
                    If opening.LineSegments IsNot Nothing Then
                        ' The If keeps the previous colBodies whenever AddExtrusionsToBody returns
                        ' Nothing.
                        colBodies = If(AddExtrusionsToBody(baseBody, New clsExtrusion() {opening}, via.Xpos, via.Ypos, offset, False, tc.Shape.OnTop, openingAdded, 0.0, 0.0, Nothing, False, swModeler, swMathUtility), colBodies)
                        If Not openingAdded Then
                            ' Message 1547 names the via and the trace when openingAdded is False
                            ' after the call.
                            feedbackfunc(langStr(1547, via.Name, tc.Name), 0)
                        Else
                            ' With teardrops off, an added opening ends the remaining openings of
                            ' this via only. The outer loop continues with the next via.
                            If Not cwOPTDEF.clsOptions.Instance.PADSCreateTeardrops Then Exit For
                        End If

                    End If
                Next
            Next
        End If


        If colBodies Is Nothing Then Return resultBody

        ' The unused copy is released as a COM object before the extrusion result is returned.
        If System.Runtime.InteropServices.Marshal.IsComObject(resultBody) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(resultBody)
        Return colBodies(0)

    End Function
    ''' <summary>
    ''' Drops segments shorter than minLength and moves the end of the previous kept segment to the
    ''' dropped one's end, so the path stays joined. For example, lengths 5, 0.2 and 4 with
    ''' minLength 1 give two segments, the first ending where the 0.2 one ended. Short segments
    ''' before the first kept one are simply lost. Nothing input, or all segments short, gives
    ''' Nothing.
    ''' </summary>
    Private Function FilterLineSegments(ByVal lsegs() As clsLineSegment, ByVal minLength As Double) As clsLineSegment()
        Dim lsegsFilt() As clsLineSegment = Nothing
        Dim ctr As Integer = 0


        If lsegs Is Nothing Then
            Return Nothing
        End If

        For Each lseg As clsLineSegment In lsegs
            If lseg.Length < minLength Then
                If ctr > 0 Then
                    ' This changes the kept object itself, which is also an element of the
                    ' caller's array.
                    lsegsFilt(ctr - 1).x2 = lseg.x2
                    lsegsFilt(ctr - 1).y2 = lseg.y2
                End If
            Else
                ReDim Preserve lsegsFilt(ctr)
                lsegsFilt(ctr) = lseg
                ctr = ctr + 1
            End If
        Next
        Return lsegsFilt
    End Function

    ''' <summary>
    ''' Unites the sheet bodies one by one and thickens the running union in both directions each
    ''' time. While thickening succeeds, the newest solid replaces the previous one. On failure, the
    ''' last good solid is saved and a new run starts from the current sheet alone. Returns one
    ''' solid per run, or Nothing when the input is Nothing or nothing thickens.
    ''' </summary>
    Private Function ThickenTrace(ByVal thinBodies() As Body2, ByVal width As Double, ByRef swModeler As Modeler) As Body2()
        Dim tBody As Body2 = Nothing
        Dim combinedBody As Body2 = Nothing
        Dim thinBody As Body2 = Nothing
        Dim outBodies() As Body2 = Nothing
        Dim ctrOut As Integer = 0
        Dim errorCode As Integer = 0


        If Not thinBodies Is Nothing Then
            For Each tb As Body2 In thinBodies
                If thinBody Is Nothing Then
                    thinBody = tb.Copy
                Else
                    ' If the union returns Nothing, thinBody is unchanged and this pass thickens
                    ' it without tb.
                    Dim added As Object = thinBody.Operations2(swBodyOperationType_e.SWBODYADD, tb.Copy, errorCode)
                    If Not added Is Nothing Then thinBody = added(0)
                End If

                tBody = swModeler.ThickenSheet(thinBody, width, swThickenDirection_e.swThickenDirection_Both)
                If Not tBody Is Nothing Then
                    combinedBody = tBody
                Else
                    If Not combinedBody Is Nothing Then
                        ReDim Preserve outBodies(ctrOut)
                        outBodies(ctrOut) = combinedBody
                        ctrOut = ctrOut + 1
                    End If
                    ' Restart: tb is thickened alone. On success it becomes the start of a new
                    ' run; on failure thinBody is cleared, so the next sheet starts over as a
                    ' fresh copy.
                    combinedBody = swModeler.ThickenSheet(tb, width, swThickenDirection_e.swThickenDirection_Both)
                    If Not combinedBody Is Nothing Then
                        thinBody = tb
                    Else
                        thinBody = Nothing
                    End If
                End If
            Next
            ' The last run's solid is appended. The IndexOf check keeps the same body from
            ' appearing twice.
            If Not combinedBody Is Nothing Then
                If outBodies Is Nothing Then
                    ReDim Preserve outBodies(ctrOut)
                    outBodies(ctrOut) = combinedBody
                    ctrOut = ctrOut + 1
                Else
                    If Array.IndexOf(outBodies, combinedBody) = -1 Then
                        ReDim Preserve outBodies(ctrOut)
                        outBodies(ctrOut) = combinedBody
                        ctrOut = ctrOut + 1
                    End If
                End If
            End If
        End If

        Return outBodies
    End Function

    ''' <summary>
    ''' Merges runs of consecutive line segments whose AbsAngle values are equal when rounded to six
    ''' decimals. The first segment of a run takes the end of each later one. Only direction is
    ''' compared; the code does not check that the end points meet. Arcs and other types are kept as
    ''' they are and break a run. For example, lines at 0°, 0° and 90° give two segments.
    ''' </summary>
    Private Function CleanLineSegments(ByVal lsArr() As clsLineSegment) As clsLineSegment()
        Dim outArr() As clsLineSegment = Nothing
        Dim ctr As Integer = 0
        Dim lastSegment As clsLineSegment = Nothing
        Dim bAdd As Boolean = False

        If lsArr IsNot Nothing Then

            ReDim outArr(lsArr.Length - 1)

            For Each segment As clsLineSegment In lsArr
                bAdd = False
                If lastSegment Is Nothing Then
                    bAdd = True
                Else
                    If lastSegment.segType = clsLineSegment.enumsegType.segTypeLine And segment.segType = clsLineSegment.enumsegType.segTypeLine Then
                        If Math.Round(lastSegment.AbsAngle, 6) = Math.Round(segment.AbsAngle, 6) Then
                            ' The merge writes into the first segment of the run, which is an
                            ' object from the input array.
                            lastSegment.x2 = segment.x2
                            lastSegment.y2 = segment.y2
                            bAdd = False
                        Else
                            bAdd = True
                        End If
                    Else
                        bAdd = True
                    End If
                End If
                If bAdd Then
                    outArr(ctr) = segment
                    lastSegment = segment
                    ctr = ctr + 1
                End If
            Next
        End If

        ' Shrinks the array to the number of segments kept. With Nothing input, Array.Resize
        ' creates an empty array, so the result is never Nothing.
        Array.Resize(outArr, ctr)
        Return outArr
    End Function

    ''' <summary>
    ''' Works like CleanLineSegments, but also snaps within snapDist. Pairs of nearly vertical or
    ''' nearly horizontal lines that meet within tolerance collapse into one segment spanning their
    ''' extent. A segment that touches the previous one at no end point pulls the previous segment's
    ''' end to its own start.
    ''' </summary>
    Private Function CleanLineSegments2(ByVal lsArr() As clsLineSegment) As clsLineSegment()
        Dim outArr() As clsLineSegment = Nothing
        Dim ctr As Integer = 0
        Dim lastSegment As clsLineSegment = Nothing
        Dim bAdd As Boolean = False
        Dim yBound As Double
        Dim xBound As Double
        Dim snapDist As Double = 0.005

        If lsArr IsNot Nothing Then

            'Snap and combine line segments
            For Each segment As clsLineSegment In lsArr
                bAdd = False
                If lastSegment Is Nothing Then
                    bAdd = True
                Else
                    If lastSegment.segType = clsLineSegment.enumsegType.segTypeLine And segment.segType = clsLineSegment.enumsegType.segTypeLine Then
                        If Math.Round(lastSegment.AbsAngle, 6) = Math.Round(segment.AbsAngle, 6) Then
                            lastSegment.x2 = segment.x2
                            lastSegment.y2 = segment.y2
                            bAdd = False
                        ElseIf Math.Round(lastSegment.AbsAngle, 6) = Math.Round(segment.AbsAngle, 6) _
                        Or (Math.Abs(lastSegment.x1 - lastSegment.x2) < snapDist And Math.Abs(segment.x1 - segment.x2) < snapDist And Math.Abs(lastSegment.x2 - segment.x1) < snapDist) Then
                            yBound = lastSegment.y1
                            If yBound > lastSegment.y2 Then yBound = lastSegment.y2
                            If yBound > segment.y1 Then yBound = segment.y1
                            If yBound > segment.y2 Then yBound = segment.y2
                            ' lastSegment now spans from the lowest to the highest of the four y
                            ' values, always ordered upward. Its x values are left unchanged.
                            lastSegment.y1 = yBound
                            yBound = lastSegment.y1
                            If yBound < lastSegment.y2 Then yBound = lastSegment.y2
                            If yBound < segment.y1 Then yBound = segment.y1
                            If yBound < segment.y2 Then yBound = segment.y2
                            lastSegment.y2 = yBound
                            bAdd = False
                        ElseIf Math.Round(lastSegment.AbsAngle, 6) = Math.Round(segment.AbsAngle, 6) _
                        Or (Math.Abs(lastSegment.y1 - lastSegment.y2) < snapDist And Math.Abs(segment.y1 - segment.y2) < snapDist And Math.Abs(lastSegment.y2 - segment.y1) < snapDist) Then
                            xBound = lastSegment.x1
                            If xBound > lastSegment.x2 Then xBound = lastSegment.x2
                            If xBound > segment.x1 Then xBound = segment.x1
                            If xBound > segment.x2 Then xBound = segment.x2
                            lastSegment.x1 = xBound
                            xBound = lastSegment.x1
                            If xBound < lastSegment.x2 Then xBound = lastSegment.x2
                            If xBound < segment.x1 Then xBound = segment.x1
                            If xBound < segment.x2 Then xBound = segment.x2
                            lastSegment.x2 = xBound
                            bAdd = False
                        ElseIf (Math.Abs(lastSegment.x1 - segment.x1) > snapDist Or Math.Abs(lastSegment.y1 - segment.y1) > snapDist) _
                        And (Math.Abs(lastSegment.x1 - segment.x2) > snapDist Or Math.Abs(lastSegment.y1 - segment.y2) > snapDist) _
                        And (Math.Abs(lastSegment.x2 - segment.x1) > snapDist Or Math.Abs(lastSegment.y2 - segment.y1) > snapDist) _
                        And (Math.Abs(lastSegment.x2 - segment.x2) > snapDist Or Math.Abs(lastSegment.y2 - segment.y2) > snapDist) Then
                            lastSegment.x2 = segment.x1
                            lastSegment.y2 = segment.y1
                            bAdd = True
                        Else
                            bAdd = True
                        End If
                    Else
                        bAdd = True
                    End If
                End If
                If bAdd Then
                    ' The array is grown one slot ahead of ctr, and the final Resize trims the
                    ' spare slot. Nothing input gives an empty array.
                    ctr = ctr + 1
                    ReDim Preserve outArr(ctr)
                    outArr(ctr - 1) = segment
                    lastSegment = segment
                End If
            Next
        End If

        Array.Resize(outArr, ctr)
        Return outArr
    End Function

#End Region

End Class
