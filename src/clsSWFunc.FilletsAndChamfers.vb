' Turns SolidWorks geometry into flat lists of clsLineSegment, scaled by 1000, and edits those
' lists for fillet and chamfer features. AdjustChamferOrFilletLineSegsToSketch reads a fillet or
' chamfer feature one face at a time. For each face it gets start, end and center points through
' GetFilletOrChamferCenterAndEndPoints and hands them to EliminateAndAddLineSegsToSketch. That
' method trims the segments meeting at the corner back to those points and appends one arc or
' line. The 2D helpers compare values after rounding to fixed decimals, and ConvertTo3DPlanePoint
' rewrites its array in place.
Imports System.Drawing

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Imports cwUDTDEF
Imports swCADFunc.clsSWFunc

Partial Public Class clsSWFunc

    ''' <summary>
    ''' Builds one full-circle segment per table pattern instance, centred at a reference point plus
    ''' that instance's table offset. With UseCentroid off, the reference is the seed center passed
    ''' in CoordsCenter. With it on, the reference is CompPosition, left at its default zeros,
    ''' mapped through CorSysTransform. CoordsCenter is overwritten in the loop, so on return it
    ''' holds the last instance's center. With no instances the loop never runs and Nothing is
    ''' returned.
    ''' </summary>
    Private Function GetLineSegmentsForTableDrivenPatternInstances(ByRef objGeometries() As clsBaseComponent, _
                                                 ByRef objComponent As Component2, _
                                                 ByRef tableDrivenPattern As TablePatternFeatureData, _
                                                 ByRef CorSysTransform As MathTransform, _
                                                 ByRef CoordsStart() As Double, _
                                                 ByRef CoordsEnd() As Double, _
                                                 ByRef CoordsCenter() As Double, _
                                                 ByRef Diameter As Double) As clsLineSegment()
        Dim objSWMathUtility As MathUtility
        Dim objLineSegmentPts() As clsLineSegment

        Dim TablePoints As Object
        Dim CompPosition(2) As Double

        Dim nInstances As Integer
        Dim PtCtr As Integer

        Dim nCtr As Integer
        Dim k As Integer

        Dim TempMathPoint As MathPoint

        Dim refCoords(2) As Double
        Dim refX As Double
        Dim refY As Double
        Dim refZ As Double


        'Initialise
        objSWMathUtility = objSWApp.GetMathUtility

        'Retrieves the position data of the currentpattern instance.
        TablePoints = tableDrivenPattern.PointArray
        nInstances = tableDrivenPattern.GetPointCount
        ' The point array is read as three coordinates per instance, so a count of 12 gives 4
        ' instances, with the quotient converted back to Integer by CInt.
        nInstances = CInt(nInstances / 3)

        If tableDrivenPattern.UseCentroid = False Then

            refX = CoordsCenter(0)
            refY = CoordsCenter(1)
            refZ = CoordsCenter(2)

        Else

            TempMathPoint = objSWMathUtility.CreatePoint(CompPosition)
            TempMathPoint = TempMathPoint.MultiplyTransform(CorSysTransform)

            refX = TempMathPoint.ArrayData(0)
            refY = TempMathPoint.ArrayData(1)
            refZ = TempMathPoint.ArrayData(2)

        End If

        ' Scaled by 1000 so the reference is in the same units as the table offsets, which are
        ' scaled the same way below.
        refX *= 1000
        refY *= 1000
        refZ *= 1000

        'Convert from 3D coordinates to 2D coordinates
        refCoords(0) = refX
        refCoords(1) = refY
        refCoords(2) = refZ

        ' Only the reference point goes through the plane conversion; the table offsets added in
        ' the loop are used as they are. The results are read back from refCoords.
        ConvertTo3DPlanePoint(refCoords)

        refX = refCoords(0)
        refY = refCoords(1)
        refZ = refCoords(2)

        For nCtr = 0 To nInstances - 1

            'Retrieves the x, y, z location of the current table pattern instance data.
            CoordsCenter(0) = TablePoints(PtCtr + 0)
            CoordsCenter(1) = TablePoints(PtCtr + 1)
            CoordsCenter(2) = TablePoints(PtCtr + 2)

            CoordsCenter(0) *= 1000
            CoordsCenter(1) *= 1000
            CoordsCenter(2) *= 1000

            'Offset circle center with reference table pattern element
            CoordsCenter(0) = refX + CoordsCenter(0)
            CoordsCenter(1) = refY + CoordsCenter(1)
            CoordsCenter(2) = refZ + CoordsCenter(2)

            'Populate slot line - 1 for 1 pattern instance
            Dim objLineSegment As New clsLineSegment
            ' The array grows by one slot per instance, and k always equals nCtr here, so segment
            ' n belongs to table row n.
            ReDim Preserve objLineSegmentPts(k)
            objLineSegmentPts(k) = objLineSegment
            objLineSegment.x1 = CoordsCenter(0)
            objLineSegment.y1 = CoordsCenter(1)
            objLineSegment.Diameter = Diameter
            ' A circle is stored as its center in x1, y1 with Diameter and a 360 degree include
            ' angle; x2, y2 carry nothing and z is dropped.
            objLineSegment.x2 = 0
            objLineSegment.y2 = 0
            objLineSegment.IncludeAngle = 360
            objLineSegment.segType = clsLineSegment.enumsegType.Circle

            PtCtr = PtCtr + 3
            k = k + 1

        Next nCtr

        GetLineSegmentsForTableDrivenPatternInstances = objLineSegmentPts

    End Function

    ''' <summary>
    ''' Answers the wizard's slot query through the ByRef flag rather than a return value, leaving
    ''' the test to IsSeedSlotFeature.
    ''' </summary>
    Private Sub IsSelectedObjectIsSlot(ByVal SelObj As Object, ByRef bSlot As Boolean) Handles objExpWizard.IsSelectedObjectIsSlot
        bSlot = IsSeedSlotFeature(SelObj)
    End Sub

    ''' <summary>
    ''' Goes through every edge and overwrites centerPt and radius for each circular one, so the
    ''' outputs describe the last circular edge in the collection. If no edge is circular they are
    ''' left as passed in. The center is converted to the plane before it is scaled by 1000.
    ''' </summary>
    Public Function GetCircleParamsFromEdges(ByRef swEdges As Object, ByRef centerPt As Point, _
                                     ByRef radius As Double)
        Dim swEdge As Edge
        Dim swCurve As Curve
        Dim circleParam
        Dim Dp As Integer = 4
        Dim centreCoords(2) As Double

        For Each swEdge In swEdges
            swCurve = swEdge.IGetCurve()
            If (swCurve.IsCircle()) Then
                circleParam = swCurve.CircleParams
                If Not (circleParam Is Nothing) Then
                    ' Indices 0 to 2 of the circle parameters are read as the center and index 6
                    ' as the radius.
                    centreCoords(0) = circleParam(0)
                    centreCoords(1) = circleParam(1)
                    centreCoords(2) = circleParam(2)

                    radius = circleParam(6) 'set radius of the circle

                    'convert centreCoords to 2D,
                    ConvertTo3DPlanePoint(centreCoords)
                    centerPt.X = centreCoords(0) * 1000
                    centerPt.Y = centreCoords(1) * 1000
                    centerPt.X = Math.Round(centerPt.X, Dp)
                    centerPt.Y = Math.Round(centerPt.Y, Dp)

                    radius = radius * 1000
                    radius = Math.Round(radius, Dp)
                End If
            End If

        Next

    End Function

    ''' <summary>
    ''' Rounds both values to NoDp decimals and compares their absolute values, so sign is ignored
    ''' and -2.5 matches 2.5. For example, v1 = 5.00004 and v2 = 5 with NoDp = 4 both round to 5,
    ''' the difference is 0 and the result is True for any non-negative tolerance.
    ''' </summary>
    Public Function CompareValues(ByRef v1 As Double, ByRef v2 As Double, _
                           ByRef Tolerance As Double, ByRef NoDp As Integer)
        Dim diff As Double

        diff = Math.Abs((Math.Abs(Math.Round(v1, NoDp))) - (Math.Abs(Math.Round(v2, NoDp))))
        diff = Math.Round(diff, NoDp)

        CompareValues = (diff <= Tolerance)

    End Function

    ''' <summary>
    ''' Rounds each coordinate and each difference to NoDp decimals and requires both axes to be
    ''' within Tolerance, so the accepted region is a square, not a circle. For example, (1.23456,
    ''' 2) and (1.2346, 2) round to the same X at 4 decimals and count as the same point.
    ''' </summary>
    Public Function IsTwoPointsSame(ByRef Pt1X As Double, ByRef Pt1Y As Double, _
                         ByRef Pt2X As Double, ByRef Pt2Y As Double, _
                         ByRef Tolerance As Double, ByRef NoDp As Integer)
        Dim DiffX As Double
        Dim DiffY As Double
        Dim AbsDiffX As Double
        Dim AbsDiffY As Double

        DiffX = Math.Round((Math.Round(Pt1X, NoDp) - Math.Round(Pt2X, NoDp)), NoDp)
        DiffY = Math.Round((Math.Round(Pt1Y, NoDp) - Math.Round(Pt2Y, NoDp)), NoDp)

        AbsDiffX = Math.Abs(DiffX)
        AbsDiffY = Math.Abs(DiffY)

        If (AbsDiffX <= Tolerance) And (AbsDiffY <= Tolerance) Then
            IsTwoPointsSame = True
        Else
            IsTwoPointsSame = False
        End If

    End Function

    ''' <summary>
    ''' A point is on the arc when its distance from the center matches radius within 0.01 at 4
    ''' decimals. Its angle must also lie strictly inside the sweep running counter-clockwise from
    ''' RangeBound1 to RangeBound2. A point exactly at a bound angle gives False, and so does any
    ''' point when both bounds share one angle.
    ''' </summary>
    Public Function IsPointOnCurve(ByRef Pt As PointF, ByRef centerPt As PointF, ByRef RangeBound1 As PointF, _
                                     ByRef RangeBound2 As PointF, ByRef radius As Double) As Boolean
        Dim dist As Double
        Dim bWithinBounds As Boolean = False
        Dim arcAngle1 As Double
        Dim arcAngle2 As Double
        Dim angle As Double

        dist = PointDistance(Pt, centerPt)
        Select Case CompareValues(dist, radius, 0.01, 4)
            Case True
                arcAngle1 = CalculateAngle(centerPt, RangeBound1)
                arcAngle2 = CalculateAngle(centerPt, RangeBound2)
                angle = CalculateAngle(centerPt, Pt)

                ' For example, bounds at 0.5 and 1.5 radians accept a point at 1.0. Bounds at 5.5
                ' and 0.5 take the wrapping branch below and accept 6.0 or 0.2.
                If arcAngle1 < arcAngle2 Then
                    If (arcAngle1 < angle) And (angle < arcAngle2) Then
                        bWithinBounds = True
                    End If
                ElseIf arcAngle1 > arcAngle2 Then
                    ' The arc crosses the zero direction, so it holds the angles above the first
                    ' bound and those below the second.
                    If (arcAngle1 < angle) Or (angle < arcAngle2) Then
                        bWithinBounds = True
                    End If
                End If

        End Select

        IsPointOnCurve = bWithinBounds
    End Function

    ''' <summary>
    ''' Trims the sketch segments that meet at a fillet or chamfer corner and appends the new corner
    ''' segment. The first pass moves the nearer end of any arc holding startPt or endPt onto that
    ''' point. It also copies the straight segments holding those points into objNewSegment1 and
    ''' objNewSegment2, whose intersection is taken as the corner. The second pass moves the corner
    ''' end of each qualifying segment to startPt or endPt. Edits are made in place and the ByRef
    ''' array is enlarged, so the caller sees both.
    ''' </summary>
    Public Function EliminateAndAddLineSegsToSketch(ByRef objSketchLineSegments As clsLineSegment(), ByRef startPt As Point, _
                                    ByRef endPt As Point, ByRef centerPt As Point, ByRef radius As Double, ByRef bFillet As Boolean) As clsLineSegment()
        Dim bStartPtOnLine As Boolean = False
        Dim bEndPtOnLine As Boolean = False
        Dim bPointOnLine As Boolean = False
        Dim i As Integer = 0
        Dim objLineSegmentPts() As clsLineSegment
        Dim iFillet As Integer = 0
        Dim roundOff As Integer = 4
        Dim objNewSegment1 As New clsLineSegment
        Dim objNewSegment2 As New clsLineSegment
        Dim intsectPt As New PointF
        Dim objFilletLine As New clsLineSegment
        Dim x1, y1, dist1, dist2, radCurve As Double
        Dim pt1, pt2, pt3, pt4, ptCurveCenter, pt5, pt6 As PointF
        Dim tempY, tempX As Double
        Dim bAtSegmentStart As Object
        Dim dTolerance As Double = 0.00001

        ReDim Preserve objLineSegmentPts(iFillet)
        ' The array holds a reference to objFilletLine, so the fields set on it later, in the
        ' loops and the fillet step, are what gets appended at the end.
        objLineSegmentPts(iFillet) = objFilletLine
        For i = 0 To UBound(objSketchLineSegments)
            Select Case objSketchLineSegments(i).segType
                Case clsLineSegment.enumsegType.ArcCurve
                    radCurve = 0
                    pt1 = New PointF(objSketchLineSegments(i).x1, objSketchLineSegments(i).y1)
                    pt2 = New PointF(objSketchLineSegments(i).x2, objSketchLineSegments(i).y2)
                    ' A zero Diameter means the arc's center has not been stored yet. It is
                    ' computed, rounded to 2 decimals and written back with the diameter, so later
                    ' calls take the other branch.
                    If objSketchLineSegments(i).Diameter = 0 Then
                        objSketchLineSegments(i).GetCentre(x1, y1)
                        ptCurveCenter = New PointF(Math.Round(x1, 2), Math.Round(y1, 2))
                        radCurve = PointDistance(pt1, ptCurveCenter)
                        objSketchLineSegments(i).Diameter = radCurve * 2
                        objSketchLineSegments(i).CenterX = ptCurveCenter.X
                        objSketchLineSegments(i).CenterY = ptCurveCenter.Y
                    Else
                        ptCurveCenter.X = objSketchLineSegments(i).CenterX
                        ptCurveCenter.Y = objSketchLineSegments(i).CenterY
                        radCurve = objSketchLineSegments(i).Diameter / 2
                    End If

                    ' The corner points arrive as Integer Point values and are widened to PointF
                    ' for the angle and distance helpers.
                    pt5 = New PointF(startPt.X, startPt.Y)
                    pt6 = New PointF(endPt.X, endPt.Y)

                    bStartPtOnLine = IsPointOnCurve(pt5, ptCurveCenter, pt1, pt2, radCurve)
                    bEndPtOnLine = IsPointOnCurve(pt6, ptCurveCenter, pt1, pt2, radCurve)

                    ' The same fillet line values are written on every iteration, so the line
                    ' always runs from startPt to endPt around centerPt.
                    objFilletLine.x1 = startPt.X
                    objFilletLine.y1 = startPt.Y
                    objFilletLine.x2 = endPt.X
                    objFilletLine.y2 = endPt.Y
                    objFilletLine.CenterX = centerPt.X
                    objFilletLine.CenterY = centerPt.Y

                    ' The arc end nearer to startPt is the one cut back, and objNewSegment1
                    ' becomes the straight span from startPt to that end.
                    If bStartPtOnLine = True Then
                        dist1 = PointDistance(pt5, pt1)
                        dist2 = PointDistance(pt5, pt2)
                        If dist1 < dist2 Then
                            pt3 = pt1
                        Else
                            pt3 = pt2
                        End If
                        objNewSegment1.x1 = startPt.X
                        objNewSegment1.y1 = startPt.Y
                        objNewSegment1.x2 = pt3.X
                        objNewSegment1.y2 = pt3.Y
                        tempX = pt3.X
                        tempY = pt3.Y
                        ' IsTwoPointsSame takes ByRef Doubles, so the Single coordinates go
                        ' through Double temporaries that are copied back. The check decides
                        ' whether the nearer end is the arc's x1, y1 or its x2, y2.
                        bAtSegmentStart = IsTwoPointsSame(tempX, tempY, _
                                                    objSketchLineSegments(i).x1, objSketchLineSegments(i).y1, 0.01, 4)

                        pt3.Y = tempY
                        pt3.X = tempX
                        If bAtSegmentStart = True Then
                            objSketchLineSegments(i).x1 = startPt.X
                            objSketchLineSegments(i).y1 = startPt.Y
                        Else
                            objSketchLineSegments(i).x2 = startPt.X
                            objSketchLineSegments(i).y2 = startPt.Y
                        End If
                    ElseIf bEndPtOnLine = True Then
                        dist1 = PointDistance(pt6, pt1)
                        dist2 = PointDistance(pt6, pt2)
                        If dist1 < dist2 Then
                            pt4 = pt1
                        Else
                            pt4 = pt2
                        End If
                        objNewSegment2.x1 = endPt.X
                        objNewSegment2.y1 = endPt.Y
                        objNewSegment2.x2 = pt4.X
                        objNewSegment2.y2 = pt4.Y
                        tempX = pt4.X
                        tempY = pt4.Y
                        bAtSegmentStart = IsTwoPointsSame(tempX, tempY, _
                                                    objSketchLineSegments(i).x1, objSketchLineSegments(i).y1, 0.01, 4)
                        pt4.Y = tempY
                        pt4.X = tempX
                        If bAtSegmentStart = True Then
                            objSketchLineSegments(i).x1 = endPt.X
                            objSketchLineSegments(i).y1 = endPt.Y
                        Else
                            objSketchLineSegments(i).x2 = endPt.X
                            objSketchLineSegments(i).y2 = endPt.Y
                        End If
                    End If

                Case Else
                    ' A straight segment is kept whole as the first or second corner leg; if
                    ' several lines hold the same point, the last one in the array wins.
                    bStartPtOnLine = objSketchLineSegments(i).IsPointOnLine(startPt.X, startPt.Y)
                    bEndPtOnLine = objSketchLineSegments(i).IsPointOnLine(endPt.X, endPt.Y)
                    objFilletLine.x1 = startPt.X
                    objFilletLine.y1 = startPt.Y
                    objFilletLine.x2 = endPt.X
                    objFilletLine.y2 = endPt.Y
                    objFilletLine.CenterX = centerPt.X
                    objFilletLine.CenterY = centerPt.Y

                    If bStartPtOnLine = True Then
                        objNewSegment1.x1 = objSketchLineSegments(i).x1
                        objNewSegment1.y1 = objSketchLineSegments(i).y1
                        objNewSegment1.x2 = objSketchLineSegments(i).x2
                        objNewSegment1.y2 = objSketchLineSegments(i).y2
                    ElseIf bEndPtOnLine = True Then
                        objNewSegment2.x1 = objSketchLineSegments(i).x1
                        objNewSegment2.y1 = objSketchLineSegments(i).y1
                        objNewSegment2.x2 = objSketchLineSegments(i).x2
                        objNewSegment2.y2 = objSketchLineSegments(i).y2
                    End If
            End Select
        Next i

        'intersect the first two line segs and get the intersection point
        objNewSegment1.Intersect(objNewSegment2, intsectPt)
        For i = 0 To UBound(objSketchLineSegments)
            'check either start, end pt of selected line segment is on the current line
            If objSketchLineSegments(i).segType = clsLineSegment.enumsegType.ArcCurve Then
                bStartPtOnLine = objSketchLineSegments(i).IsPointOnCurve(startPt.X, startPt.Y)
                bEndPtOnLine = objSketchLineSegments(i).IsPointOnCurve(endPt.X, endPt.Y)
                bPointOnLine = True
            Else
                bStartPtOnLine = objSketchLineSegments(i).IsPointOnLine(startPt.X, startPt.Y)
                bEndPtOnLine = objSketchLineSegments(i).IsPointOnLine(endPt.X, endPt.Y)
                bPointOnLine = objSketchLineSegments(i).IsPointOnLine(intsectPt.X, intsectPt.Y)
            End If

            If bPointOnLine And bStartPtOnLine Then
                Dim dist3 As Double = Math.Abs(intsectPt.X - _
                                                objSketchLineSegments(i).x1)
                Dim dist4 As Double = Math.Abs(intsectPt.Y - _
                                                objSketchLineSegments(i).y1)
                Dim dist5 As Double = Math.Abs(intsectPt.X - _
                                                objSketchLineSegments(i).x2)
                Dim dist6 As Double = Math.Abs(intsectPt.Y - _
                                               objSketchLineSegments(i).y2)


                ' Each distance is rounded to 4 decimals before comparing with 0.00001, so an end
                ' counts as the corner only when it rounds to that point. For example, with the
                ' corner at (10, 0), a line from (10, 0) to (0, 0) and startPt at (8, 0), x1, y1
                ' match and the line becomes (8, 0) to (0, 0).
                dist3 = Math.Round(dist3, roundOff)
                dist4 = Math.Round(dist4, roundOff)
                dist5 = Math.Round(dist5, roundOff)
                dist6 = Math.Round(dist6, roundOff)


                If dist3 <= dTolerance And dist4 <= dTolerance Then
                    objSketchLineSegments(i).x1 = startPt.X
                    objSketchLineSegments(i).y1 = startPt.Y
                Else
                    objSketchLineSegments(i).x2 = startPt.X
                    objSketchLineSegments(i).y2 = startPt.Y
                End If
            ElseIf bPointOnLine And bEndPtOnLine Then
                Dim dist3 As Double = Math.Abs(intsectPt.X - _
                                                objSketchLineSegments(i).x1)
                Dim dist4 As Double = Math.Abs(intsectPt.Y - _
                                                objSketchLineSegments(i).y1)
                Dim dist5 As Double = Math.Abs(intsectPt.X - _
                                                objSketchLineSegments(i).x2)
                Dim dist6 As Double = Math.Abs(intsectPt.Y - _
                                                objSketchLineSegments(i).y2)
                dist3 = Math.Round(dist3, roundOff)
                dist4 = Math.Round(dist4, roundOff)
                dist5 = Math.Round(dist5, roundOff)
                dist6 = Math.Round(dist6, roundOff)

                If dist3 <= dTolerance And dist4 <= dTolerance Then
                    objSketchLineSegments(i).x1 = endPt.X
                    objSketchLineSegments(i).y1 = endPt.Y
                Else
                    objSketchLineSegments(i).x2 = endPt.X
                    objSketchLineSegments(i).y2 = endPt.Y
                End If
            End If
        Next i
        'Add fillet line
        If bFillet = True Then
            ' A fillet becomes an arc of the given radius. When the first include angle exceeds
            ' 180, the value from the call with False is used instead.
            objFilletLine.segType = clsLineSegment.enumsegType.ArcCurve
            Dim includeangle As Double = objFilletLine.CalcIncludeAngle(objFilletLine.CenterX, objFilletLine.CenterY, True)
            If includeangle > 180 Then
                includeangle = objFilletLine.CalcIncludeAngle(objFilletLine.CenterX, objFilletLine.CenterY, False)
            End If
            objFilletLine.IncludeAngle = includeangle
            objFilletLine.Diameter = radius * 2
            iFillet = iFillet + 1
        Else
            ' A chamfer becomes a straight line from startPt to endPt with no include angle.
            objFilletLine.segType = clsLineSegment.enumsegType.Line
            objFilletLine.IncludeAngle = 0
            iFillet = iFillet + 1
        End If
        ' After the loop, i is one past the last index, so this adds exactly one slot for the
        ' corner segment. For example, 4 segments at indices 0 to 3 leave i = 4 and give a
        ' 5-element array.
        ReDim Preserve objSketchLineSegments(i)
        objLineSegmentPts.CopyTo(objSketchLineSegments, i)
        EliminateAndAddLineSegsToSketch = objSketchLineSegments
    End Function

    ''' <summary>
    ''' Finds the center of a circle of radius Radius through chord ends P1 and P2, starting from P0
    ''' along the chord direction turned by atan(Height / HalfChordLen). A negative Radius turns the
    ''' other way and Direction = 2 swaps the ends, each putting the center on the opposite side.
    ''' For example, P0 = (0, 0), Q1 = (2, 0) and Radius = sqrt(2) give HalfChordLen 1, Height 1, a
    ''' 45 degree offset and a center of (1, 1). Radius = -sqrt(2) gives (1, -1).
    ''' </summary>
    Private Function GetArcCenter(ByRef P1 As PointF, ByRef P2 As PointF, ByRef Radius As Double, ByRef Direction As Integer, _
                                    ByRef CenterX As Double, ByRef CenterY As Double)
        Dim NormalAngle As Double
        Dim tanAngA As Double
        Dim HalfChordLen As Double
        Dim Height As Double
        Dim OffsetAngle As Double
        Dim Q1 As PointF
        Dim P0 As PointF
        Dim P5 As PointF

        '-----------------------------------------------------------
        ' Given an arc's start and end coordinates (P1 and P2),
        ' radius (Radius) and arc-center direction (Direction; 2 swaps
        ' the start and end of the chord), this determines
        ' the arc's center (CenterX and CenterY)
        '-----------------------------------------------------------

        If Direction = 2 Then 'such that the center of the arc will be positive V.
            P0 = New PointF(P2.X, P2.Y)
            Q1 = New PointF(P1.X, P1.Y)
        Else
            P0 = New PointF(P1.X, P1.Y)
            Q1 = New PointF(P2.X, P2.Y)
        End If

        NormalAngle = CalculateAngle(P0, Q1)

        'Use the Pythagorean theorem to make a triangle from the center (0,0)
        'to the left end of the chord (P1) to the point (HalfChordLen, 0).
        HalfChordLen = PointDistance(P0, Q1) / 2

        'Solve for the side of the triangle opposite the center
        Height = Math.Abs(Radius)
        ' Abs keeps the root real when the radius is shorter than half the chord, though the
        ' height is then not a true triangle side.
        Height = Math.Sqrt(Math.Abs(Radius ^ 2 - HalfChordLen ^ 2))

        'Solve for the angle where Tan(angle) = Height / HalfChordLen.

        'Get unrotated offset   
        If HalfChordLen = 0.0 Then
            ' Coincident ends would divide by zero, so a right angle is used and the center lies
            ' perpendicular to the zero direction.
            tanAngA = Math.PI / 2
        Else
            tanAngA = Math.Atan(Height / HalfChordLen)
        End If

        If Radius < 0.0 Then
            OffsetAngle = NormalAngle - tanAngA
        Else
            OffsetAngle = NormalAngle + tanAngA
        End If

        P5 = New PointF(CSng(P0.X + Math.Abs(Radius) * Math.Cos(OffsetAngle)), _
            CSng(P0.Y + Math.Abs(Radius) * Math.Sin(OffsetAngle)))

        CenterX = P5.X
        ' The center is returned through CenterX and CenterY at the Single precision of PointF.
        CenterY = P5.Y
    End Function

    ''' <summary>
    ''' Returns the direction from P1 to P2 in radians, counter-clockwise from the positive X axis,
    ''' from 0 up to but not including 2 pi. Vertical and horizontal cases are handled first so the
    ''' slope never divides by zero, and equal points give 0.
    ''' </summary>
    Private Function CalculateAngle(ByRef P1 As PointF, ByRef P2 As PointF) As Double
        Dim ReturnVal As Double

        If P1 = P2 Then
            ReturnVal = 0
        Else
            If P1.X = P2.X Then 'the line is vertical, perpendicular to the X axis
                ReturnVal = Math.PI / 2
                If P1.Y > P2.Y Then
                    ReturnVal = ReturnVal + Math.PI
                End If
            ElseIf P1.Y = P2.Y Then 'the line is horizontal, perpendicular to the Y axis
                ReturnVal = 0
                If P1.X > P2.X Then
                    ReturnVal = ReturnVal + Math.PI
                End If
            Else 'basic trig 
                ' Atan of the absolute slope gives a first-quadrant angle, which the branches
                ' below reflect into the right quadrant. For example, (0, 0) to (-1, 1) gives pi/4
                ' and then pi - pi/4 = 3pi/4.
                ReturnVal = Math.Atan(Math.Abs((P2.Y - P1.Y) / (P2.X - P1.X)))
                If (P1.X > P2.X) And (P1.Y < P2.Y) Then
                    ReturnVal = Math.PI - ReturnVal
                ElseIf (P1.X > P2.X) And (P1.Y > P2.Y) Then
                    ReturnVal = ReturnVal + Math.PI
                ElseIf (P1.X < P2.X) And (P1.Y > P2.Y) Then
                    ReturnVal = 2 * Math.PI - ReturnVal
                End If
            End If
        End If
        CalculateAngle = ReturnVal

    End Function

    Public Function PointDistance(ByRef P1 As PointF, ByRef P2 As PointF) As Double
        'Returns the distance between the two input points.

        PointDistance = Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
    End Function

    ''' <summary>
    ''' For a fillet or chamfer feature, runs EliminateAndAddLineSegsToSketch once per face, so each
    ''' face trims the segments and adds one corner segment. Other feature types return the input
    ''' unchanged. Any exception inside the Try is swallowed and the function then returns Nothing,
    ''' though the ByRef array may already have been replaced.
    ''' </summary>
    Private Function AdjustChamferOrFilletLineSegsToSketch(ByRef objSketchLineSegments() As clsLineSegment, _
                                                           ByRef ObjFeature As Feature, _
                                                           ByRef objComponent As Component2, _
                                                           ByVal InAssy As Boolean) As clsLineSegment()
        Dim objNewLineSegs() As clsLineSegment
        Dim objFeatDef As Object
        Dim arrObjFaces As Object
        Dim objFace As Face2
        Dim arrObjEdges As Object
        Dim radius As Double
        Dim pStart As Point
        Dim pEnd As Point
        Dim center As Point

        'Initialise
        ReDim objNewLineSegs(objSketchLineSegments.Length - 1)
        objSketchLineSegments.CopyTo(objNewLineSegs, 0)

        Try

            objFeatDef = ObjFeature.GetDefinition()

            If TypeOf objFeatDef Is ISimpleFilletFeatureData2 Then
                'Get only the smallest fillet radius
                radius = CType(objFeatDef, ISimpleFilletFeatureData2).DefaultRadius

                ' The radius is scaled by 1000 to match the segment coordinates.
                radius *= 1000

                'Retrieve the selected edges which represents the seed of the series
                arrObjFaces = ObjFeature.GetFaces()

                For Each objFace In arrObjFaces
                    arrObjEdges = objFace.GetEdges()
                    pStart = New Point(0, 0)
                    pEnd = New Point(0, 0)
                    center = New Point(0, 0)

                    GetFilletOrChamferCenterAndEndPoints(arrObjEdges, pStart, pEnd, center)

                    ' objNewLineSegs is passed ByRef and enlarged by the call, so each face works
                    ' on the array left by the previous one and the corner segments accumulate.
                    objSketchLineSegments = EliminateAndAddLineSegsToSketch(objNewLineSegs, pStart, pEnd, center, radius, True)
                Next

            ElseIf TypeOf objFeatDef Is IChamferFeatureData2 Then
                'Retrieve the selected edges which represents the seed of the series
                arrObjFaces = ObjFeature.GetFaces()

                For Each objFace In arrObjFaces
                    arrObjEdges = objFace.GetEdges()
                    pStart = New Point(0, 0)
                    pEnd = New Point(0, 0)
                    center = New Point(0, 0)

                    GetFilletOrChamferCenterAndEndPoints(arrObjEdges, pStart, pEnd, center)

                    objSketchLineSegments = EliminateAndAddLineSegsToSketch(objNewLineSegs, pStart, pEnd, center, radius, False)
                Next

            End If

            AdjustChamferOrFilletLineSegsToSketch = objSketchLineSegments

        Catch
        End Try

    End Function

End Class
