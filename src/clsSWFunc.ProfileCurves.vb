' Turns closed board outlines into SolidWorks solid bodies, and also manages a properties form and
' wraps two application commands. GetProfileBody calls GetTrimCurves, which walks each segment of
' the shape. For each segment, GetPointsFromLineSegment maps its 2D coordinates into metres in one
' of three orientations. GetTrimCurves builds a planar surface from the first usable segment and
' one trimmed curve per segment. GetProfileBody then trims that surface into a sheet and thickens
' it. The surface, height and Z offset pass between these methods by reference, so GetTrimCurves
' must run before the sheet is built.
Imports System.Math
Imports SolidWorks.Interop.sldworks
Imports SolidWorksTools
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.SWRoutingLib
Imports cwCAD
Imports cwOPTDEF
Imports cwUDTDEF
Imports cwLanguage

Partial Public Class clsSWFunc

    ''' <summary>
    ''' When ShowForm is True, an open form is restored and brought to front; otherwise a new form
    ''' is created and shown. With ShowForm False no form is ever created, so only a form that is
    ''' already open receives the revisions.
    ''' </summary>
    Public Sub ShowProperties(ByRef objRevisions As clsECADRevisions, ShowForm As Boolean)
        'Create a new instance of the properties form
        If ShowForm = True Then
            If IsNothing(objSWProperties) = False Then
                If objSWProperties.IsDisposed = False Then
                    objSWProperties.WindowState = FormWindowState.Normal
                    objSWProperties.BringToFront()
                Else
                    objSWProperties = New frmSWProperties
                    objSWProperties.Show()
                End If
            Else
                objSWProperties = New frmSWProperties
                objSWProperties.Show()
            End If
        End If

        'Show the properties form
        If IsNothing(objSWProperties) = False Then
            If objSWProperties.IsDisposed = False Then
                objSWProperties.ShowProperties(objRevisions)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The form reference is kept after Close, so ShowProperties later finds it disposed and opens
    ''' a new form instead of reusing it.
    ''' </summary>
    Public Sub ClosePropertiesForm()
        If IsNothing(objSWProperties) = False Then
            If objSWProperties.IsDisposed = False Then
                objSWProperties.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 1 and fills strSelPath only when the command yields a non-empty string. An empty
    ''' result keeps the default -1 with strSelPath empty. Any exception, such as a Nothing result
    ''' reaching ToString, also returns -1.
    ''' </summary>
    Public Function OpenFolderBrowserDialog(strInitPath As String, ByRef strSelPath As String) As Integer
        OpenFolderBrowserDialog = -1
        strSelPath = ""
        Try
            ' The command takes four parameters: Nothing, the initial path, an empty string and
            ' False.
            Dim myParams(3) As Object
            myParams(0) = Nothing
            myParams(1) = strInitPath
            myParams(2) = ""
            myParams(3) = False
            Dim strPath As String = objSWApp.Command(60043, myParams).ToString
            ' Length is used as a Boolean here, so any non-zero length counts as a selection.
            If strPath.Length Then
                strSelPath = strPath
                Return 1
            End If
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the command result converted to Integer, or -1 if the call or the conversion throws.
    ''' </summary>
    Public Function BuildModelAsPart(filePathIn As String) As Integer
        BuildModelAsPart = -1
        Try
            Dim myParams(0) As Object
            myParams(0) = filePathIn
            Return CInt(objSWApp.Command(70121, myParams))
        Catch
            Return -1
        End Try
    End Function

    'This will generate an array of trimcurves for
    'boards with closed profiles
    Private Function GetTrimCurves(shape As clsExtrusion, xPos As Double, yPos As Double, isBase As Boolean, ontop As Boolean, offset As Double, _
                                   ByVal curveArray As Curve(), ByRef swSurface As Surface, ByRef height As Double, ByRef ZOffset As Double, _
                                   ByRef swModeler As Modeler, ByRef swMath As MathUtility) As Curve()

        ' curveCount starts at the length of any array passed in, so new curves are appended after
        ' existing ones instead of overwriting them.
        Dim curveCount As Integer
        Dim startPt(2) As Double
        Dim ctrPt(2) As Double
        Dim endPt(2) As Double
        Dim x_axis(2) As Double
        Dim z_axis(2) As Double
        Dim swMathPt As MathPoint
        Dim swMathVect As MathVector
        Dim shapeCtrPtX As Double, shapeCtrPtY As Double
        Dim radius As Double = 0#
        ' Line segments whose ends differ by less than tol in both X and Y (profile units, before
        ' scaling) are skipped as zero-length.
        Dim tol As Double = 0.001

        If IsNothing(curveArray) = False Then
            curveCount = curveArray.Length
        End If


        Dim zMaxLayer As Integer = shape.zMaxLayer
        Dim zMinLayer As Integer = shape.zMinLayer

        ' Open profiles leave curveArray, swSurface, height and ZOffset exactly as passed in.
        If shape.ClosedProfile = True Then
            'Redefine height if required: this is required if
            'the board has a closed profile with more than one layer.
            If ZOffset = 0# And height = 0# Then
                ' These values are computed only when the caller passes both as zero. Example for
                ' a top board: zMin 0, zMax 1.6, offset 0.035 gives ZOffset 0.035 and height
                ' 1.565, so the top stays at 1.6.
                If ontop = True Then
                    ZOffset = shape.zMin + offset
                Else
                    ZOffset = shape.zMin
                End If
                ' Base bodies take the shared conductiveBaseHeight whatever the shape's own Z
                ' range is.
                If isBase = True Then
                    height = conductiveBaseHeight
                Else
                    ' A single-layer shape that is not on top still loses offset from its height,
                    ' but its ZOffset is not raised.
                    If ontop = True Or shape.zMinLayer = shape.zMaxLayer Then
                        height = shape.zMax - shape.zMin - offset
                    Else
                        height = shape.zMax - shape.zMin
                    End If
                End If
                ' A non-base pocket is forced to span Z from -50 to +50, whatever its own Z range.
                If shape.ExtrudeType = clsExtrusion.enmExtrudeType.Pocket And isBase = False Then
                    ZOffset = -50
                    height = 100
                End If
            End If

            For Each lineSegment As clsLineSegment In shape.LineSegments
                ' Both branches build the same curves. The second works on a copy of the segment
                ' and first turns negative arc angles positive.
                If clsOptions.Instance.UseNewIDX3Project = False Then
                    'First check if startpoint = endpoint
                    If (lineSegment.segType = clsLineSegment.enumsegType.line) And _
                       (Abs(lineSegment.x1 - lineSegment.x2) < tol) And (Abs(lineSegment.y1 - lineSegment.y2) < tol) Then
                        ' Continue For also skips the curveCount increment at the end of the loop,
                        ' so a skipped segment leaves no empty slot.
                        Continue For
                    End If

                    ' z_axis receives the extrusion vector scaled by
                    ' height (e.g. height 1.6 gives 0,0,0.0016 in orientation 1). Its x_axis
                    ' receives the in-plane unit direction. CreatePlanarSurface2 and CreateArc
                    ' below rely on this.
                    GetPointsFromLineSegment(lineSegment, clsOptions.Instance.Orientation, ZOffset, height, startPt, ctrPt, endPt, z_axis, x_axis, xPos, yPos)

                    'If swSurface haven't been created. create it
                    If IsNothing(swSurface) = True Then
                        ' z_axis here is the height vector, so no surface is made when height is 0
                        ' or the orientation is not 1, 2 or 3. GetProfileBody then returns
                        ' Nothing.
                        If z_axis(0) <> 0# Or z_axis(1) <> 0# Or z_axis(2) <> 0# Then
                            ' The plane is built from the first segment that yields a non-zero
                            ' z_axis. Later segments share the same ZOffset in that orientation,
                            ' so they lie on this plane.
                            swSurface = swModeler.CreatePlanarSurface2(startPt, z_axis, x_axis)
                        End If
                    End If

                    'Redim the array
                    ReDim Preserve curveArray(curveCount)


                    'Create Trimcurve
                    Select Case lineSegment.segType
                        ' The slot at curveCount has just been added; every case below fills it or
                        ' removes it.
                        Case clsLineSegment.enumsegType.line
                            swMathPt = swMath.CreatePoint(startPt)
                            ' CreateLine takes a root point and a direction, so the direction is
                            ' endPt minus startPt.
                            swMathVect = swMath.CreatePoint(endPt).Subtract(swMathPt)

                            'Create Trimcurve
                            curveArray(curveCount) = swModeler.CreateLine(startPt, swMathVect.ArrayData)
                            ' The unbounded line is replaced in the same slot by its piece between
                            ' startPt and endPt.
                            curveArray(curveCount) = curveArray(curveCount).CreateTrimmedCurve2(startPt(0), startPt(1), startPt(2), endPt(0), endPt(1), endPt(2))

                        Case clsLineSegment.enumsegType.arc

                            ' Radius is taken as the distance from the start point to the centre.
                            ' Example: start (10,0) and centre (0,0) give radius 10, passed to
                            ' CreateArc as 0.01.
                            lineSegment.GetCentre(shapeCtrPtX, shapeCtrPtY)
                            Dim arcStartPt As clsSWFunc.Point = New clsSWFunc.Point(lineSegment.x1, lineSegment.y1)
                            Dim centrePt As clsSWFunc.Point = New clsSWFunc.Point(shapeCtrPtX, shapeCtrPtY)
                            radius = arcStartPt.GetDistance(centrePt)

                            ' Both the start and end arguments are endPt. The sweep itself is
                            ' chosen by the trim that follows.
                            curveArray(curveCount) = swModeler.CreateArc(ctrPt, z_axis, radius / 1000#, endPt, endPt)

                            If IsNothing(curveArray(curveCount)) = False Then
                                ' A negative IncludeAngle trims from endPt back to startPt, which
                                ' reverses the arc's direction about z_axis.
                                If lineSegment.IncludeAngle < 0 Then
                                    curveArray(curveCount) = curveArray(curveCount).CreateTrimmedCurve2(endPt(0), endPt(1), endPt(2), startPt(0), startPt(1), startPt(2))
                                Else
                                    curveArray(curveCount) = curveArray(curveCount).CreateTrimmedCurve2(startPt(0), startPt(1), startPt(2), endPt(0), endPt(1), endPt(2))
                                End If
                            Else
                                ' If CreateArc returns Nothing, the arc is replaced by a straight
                                ' chord from its start to its end.
                                swMathPt = swMath.CreatePoint(startPt)
                                swMathVect = swMath.CreatePoint(endPt).Subtract(swMathPt)

                                'Create Trimcurve
                                curveArray(curveCount) = swModeler.CreateLine(startPt, swMathVect.ArrayData)
                                curveArray(curveCount) = curveArray(curveCount).CreateTrimmedCurve2(startPt(0), startPt(1), startPt(2), endPt(0), endPt(1), endPt(2))
                            End If

                        ' Circles land here. ctrPt equals the converted start point, and endPt
                        ' lies one radius from it. Diameter / 2000 gives the radius in metres: 3
                        ' becomes 0.0015.
                        Case Else
                            If lineSegment.Diameter <> 0# Then
                                'Create the circle
                                curveArray(curveCount) = swModeler.CreateArc(ctrPt, z_axis, lineSegment.Diameter / 2000, endPt, endPt)
                                curveArray(curveCount) = curveArray(curveCount).CreateTrimmedCurve2(endPt(0), endPt(1), endPt(2), endPt(0), endPt(1), endPt(2))
                            Else
                                'Remove the last entry of the array that represents the Diameter
                                If curveCount = 0 Then
                                    curveArray = Nothing
                                Else
                                    ' Shrinking the array and decrementing curveCount cancel the
                                    ' increment at the end of the loop. Example: curveCount 3
                                    ' becomes 2, the array ends at index 2, and the next curve
                                    ' reuses index 3.
                                    ReDim Preserve curveArray(curveCount - 1)
                                    curveCount = curveCount - 1
                                End If
                            End If
                    End Select

                Else
                    'Always create a copy of the line segment to avoid changes to the original
                    Dim ls As clsLineSegment = lineSegment.Copy
                    ' Example: an IncludeAngle of -90 becomes 270. Only the copy changes; the
                    ' shape's own segment keeps -90.
                    If (ls.segType = clsLineSegment.enumsegType.arc) And (ls.IncludeAngle < 0) Then
                        ls.IncludeAngle = 360 + ls.IncludeAngle
                    End If

                    If (ls.segType = clsLineSegment.enumsegType.line) And (Abs(ls.x1 - ls.x2) < tol) And (Abs(ls.y1 - ls.y2) < tol) Then Continue For

                    ' The points come from the copy, so they use the adjusted angle.
                    GetPointsFromLineSegment(ls, clsOptions.Instance.Orientation, ZOffset, height, startPt, ctrPt, endPt, z_axis, x_axis, xPos, yPos)

                    'If swSurface haven't been created. create it
                    If IsNothing(swSurface) = True Then
                        If z_axis(0) <> 0# Or z_axis(1) <> 0# Or z_axis(2) <> 0# Then
                            swSurface = swModeler.CreatePlanarSurface2(startPt, z_axis, x_axis)
                        End If
                    End If


                    'Redim the array
                    ReDim Preserve curveArray(curveCount)

                    'Create Trimcurve
                    Select Case ls.segType
                        Case clsLineSegment.enumsegType.line
                            swMathPt = swMath.CreatePoint(startPt)
                            swMathVect = swMath.CreatePoint(endPt).Subtract(swMathPt)

                            'Create Trimcurve
                            curveArray(curveCount) = swModeler.CreateLine(startPt, swMathVect.ArrayData)
                            curveArray(curveCount) = curveArray(curveCount).CreateTrimmedCurve2(startPt(0), startPt(1), startPt(2), endPt(0), endPt(1), endPt(2))

                        Case clsLineSegment.enumsegType.arc

                            ls.GetCentre(shapeCtrPtX, shapeCtrPtY)
                            Dim arcStartPt As clsSWFunc.Point = New clsSWFunc.Point(ls.x1, ls.y1)
                            Dim centrePt As clsSWFunc.Point = New clsSWFunc.Point(shapeCtrPtX, shapeCtrPtY)
                            radius = arcStartPt.GetDistance(centrePt)

                            ' The radius is in profile units and is scaled to metres here, as in
                            ' the first branch.
                            curveArray(curveCount) = swModeler.CreateArc(ctrPt, z_axis, radius / 1000#, endPt, endPt)
                            If IsNothing(curveArray(curveCount)) = False Then


                                ' Angles above -360 were already made positive, so only an angle
                                ' below -360 reaches the reversed trim in this branch.
                                If ls.IncludeAngle < 0 Then
                                    curveArray(curveCount) = curveArray(curveCount).CreateTrimmedCurve2(endPt(0), endPt(1), endPt(2), startPt(0), startPt(1), startPt(2))
                                Else
                                    curveArray(curveCount) = curveArray(curveCount).CreateTrimmedCurve2(startPt(0), startPt(1), startPt(2), endPt(0), endPt(1), endPt(2))
                                End If
                            Else
                                'Create a line to join the start and end point
                                swMathPt = swMath.CreatePoint(startPt)
                                swMathVect = swMath.CreatePoint(endPt).Subtract(swMathPt)

                                'Create Trimcurve
                                curveArray(curveCount) = swModeler.CreateLine(startPt, swMathVect.ArrayData)
                                curveArray(curveCount) = curveArray(curveCount).CreateTrimmedCurve2(startPt(0), startPt(1), startPt(2), endPt(0), endPt(1), endPt(2))
                            End If

                        Case Else
                            If ls.Diameter <> 0# Then
                                'Create the circle
                                curveArray(curveCount) = swModeler.CreateArc(ctrPt, z_axis, ls.Diameter / 2000, endPt, endPt)
                                curveArray(curveCount) = curveArray(curveCount).CreateTrimmedCurve2(endPt(0), endPt(1), endPt(2), endPt(0), endPt(1), endPt(2))
                            Else
                                'Remove the last entry of the array that represents the Diameter
                                If curveCount = 0 Then
                                    curveArray = Nothing
                                Else
                                    ReDim Preserve curveArray(curveCount - 1)
                                    curveCount = curveCount - 1
                                End If
                            End If
                    End Select
                End If
                'Increase the curve count
                curveCount = curveCount + 1
            Next lineSegment
        End If

        ' Can return Nothing, either for an open profile given no array or for a zero-diameter
        ' circle removed as the only entry.
        Return curveArray

    End Function

    ''' <summary>
    ''' Uses curves and a surface that were built beforehand. Returns Nothing when there is no
    ''' surface or when trimming or thickening throws.
    ''' </summary>
    Private Function GetProfileBody(trimcurves() As Curve, swSurface As Surface, height As Double, _
                                        ByRef swModeler As Modeler) As Body2

        Dim body As Body = Nothing
        Try
            If IsNothing(swSurface) = False Then
                body = swSurface.CreateTrimmedSheet4(trimcurves, False)
                ' The height is in profile units, so 1.565 becomes a thickness of 0.001565.
                Return swModeler.ThickenSheet(body, height / 1000#, 0)
            End If
        Catch ex As Exception

        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' trimcurves and swSurface start as Nothing, so curves start at index 0 and the first usable
    ''' segment defines the plane. Passing zHeight and zOffset as zero lets GetTrimCurves compute
    ''' them and hand them back.
    ''' </summary>
    Private Function GetProfileBody(shape As clsExtrusion, xPos As Double, yPos As Double, offset As Double, isBase As Boolean, ontop As Boolean, _
                                        ByRef zHeight As Double, ByRef zOffset As Double, ByRef swModeler As Modeler, ByRef swMathUtility As MathUtility) As Body2

        Dim startPt(2) As Double
        Dim endPt(2) As Double
        Dim ctrPt(2) As Double
        Dim z_axis(2) As Double
        Dim x_axis(2) As Double

        Dim trimcurves() As Curve = Nothing
        Dim body As Body = Nothing
        Dim swSurface As Surface = Nothing

        Try
            trimcurves = GetTrimCurves(shape, xPos, yPos, isBase, ontop, offset, trimcurves, swSurface, zHeight, zOffset, swModeler, swMathUtility)


            ' A sheet is built only when there is both a surface and at least one curve; otherwise
            ' Nothing is returned, as it is on any exception.
            If IsNothing(swSurface) = False And IsNothing(trimcurves) = False Then
                body = swSurface.CreateTrimmedSheet4(trimcurves, False)
                Return swModeler.ThickenSheet(body, zHeight / 1000#, 0)
            End If

        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Maps profile X and Y plus zOffset into 3D metres, with z_axis as the height vector and
    ''' x_axis as the in-plane reference. Any orientation other than 1, 2 or 3 leaves every output
    ''' array unchanged.
    ''' </summary>
    Private Sub GetPointsFromLineSegment(lineSegment As clsLineSegment, orientation As Byte, zOffset As Double, height As Double, _
                                         ByRef startPt() As Double, ByRef ctrPt() As Double, ByRef endPt() As Double, ByRef z_axis() As Double, ByRef x_axis() As Double, _
                                         xPos As Double, ypos As Double)


        ' The position offsets are added in profile units before scaling: x1 10 with xPos 5 gives
        ' startPt(0) 0.015 in orientation 1.
        Dim x1 As Double = lineSegment.x1 + xPos
        Dim x2 As Double = lineSegment.x2 + xPos
        Dim y1 As Double = lineSegment.y1 + ypos
        Dim y2 As Double = lineSegment.y2 + ypos

        Select Case orientation
            Case 1
                ' In orientation 1, profile X and Y map to model X and Y, and zOffset sets model
                ' Z.
                startPt(0) = x1 / 1000#
                startPt(1) = y1 / 1000#
                startPt(2) = zOffset / 1000#

                endPt(0) = x2 / 1000#
                endPt(1) = y2 / 1000#
                endPt(2) = zOffset / 1000#

                z_axis(0) = 0#
                z_axis(1) = 0#
                z_axis(2) = height / 1000#

                x_axis(0) = 1#
                x_axis(1) = 0#
                x_axis(2) = 0#

                If lineSegment.segType = clsLineSegment.enumsegType.arc Then
                    ' GetCentre returns the centre in profile units, so the offset and scaling are
                    ' applied afterwards.
                    lineSegment.GetCentre(ctrPt(0), ctrPt(1))
                    ctrPt(2) = zOffset / 1000#
                    ctrPt(0) = (ctrPt(0) + xPos) / 1000#
                    ctrPt(1) = (ctrPt(1) + ypos) / 1000#
                ElseIf lineSegment.segType = clsLineSegment.enumsegType.circle Then
                    ' A circle's centre is its start point; endPt is moved one radius along +X to
                    ' give a point on the circle.
                    ctrPt = startPt
                    endPt(0) = ctrPt(0) + lineSegment.Diameter / 2000#
                    endPt(1) = ctrPt(1)
                    endPt(2) = ctrPt(2)
                ElseIf lineSegment.segType = clsLineSegment.enumsegType.line Then
                    ' A line's ctrPt is the midpoint of its two ends.
                    ctrPt(2) = (startPt(2) + endPt(2)) / 2
                    ctrPt(0) = (startPt(0) + endPt(0)) / 2
                    ctrPt(1) = (startPt(1) + endPt(1)) / 2
                End If

            Case 2
                ' In orientation 2, profile Y is negated into model Z and zOffset sets model Y: y1
                ' 20 gives startPt(2) -0.02.
                startPt(0) = x1 / 1000#
                startPt(1) = zOffset / 1000#
                startPt(2) = -y1 / 1000#

                endPt(0) = x2 / 1000#
                endPt(1) = zOffset / 1000#
                endPt(2) = -y2 / 1000#

                z_axis(0) = 0#
                z_axis(1) = height / 1000#
                z_axis(2) = 0#

                x_axis(0) = 1#
                x_axis(1) = 0#
                x_axis(2) = 0#

                If lineSegment.segType = clsLineSegment.enumsegType.arc Then
                    lineSegment.GetCentre(ctrPt(0), ctrPt(2))
                    ctrPt(1) = zOffset / 1000#
                    ctrPt(0) = (ctrPt(0) + xPos) / 1000#
                    ' The centre is negated together with ypos, matching how startPt and endPt
                    ' negate Y.
                    ctrPt(2) = (-ctrPt(2) - ypos) / 1000#
                ElseIf lineSegment.segType = clsLineSegment.enumsegType.circle Then
                    ctrPt = startPt
                    ' In this orientation the circle's edge point also lies along +X.
                    endPt(0) = ctrPt(0) + lineSegment.Diameter / 2000#
                    endPt(1) = ctrPt(1)
                    endPt(2) = ctrPt(2)
                ElseIf lineSegment.segType = clsLineSegment.enumsegType.line Then
                    ctrPt(2) = (startPt(2) + endPt(2)) / 2
                    ctrPt(0) = (startPt(0) + endPt(0)) / 2
                    ctrPt(1) = (startPt(1) + endPt(1)) / 2
                End If

            Case 3
                ' In orientation 3, zOffset sets model X, profile Y stays on Y, and profile X is
                ' negated into Z.
                startPt(0) = zOffset / 1000#
                startPt(1) = y1 / 1000#
                startPt(2) = -x1 / 1000#

                endPt(0) = zOffset / 1000#
                endPt(1) = y2 / 1000#
                endPt(2) = -x2 / 1000#

                z_axis(0) = height / 1000#
                z_axis(1) = 0#
                z_axis(2) = 0#

                x_axis(0) = 0#
                x_axis(1) = 0#
                x_axis(2) = 1#

                If lineSegment.segType = clsLineSegment.enumsegType.arc Then
                    ' GetCentre writes the profile X into ctrPt(2) and the profile Y into
                    ' ctrPt(1); both are offset and mapped below.
                    lineSegment.GetCentre(ctrPt(2), ctrPt(1))
                    ctrPt(0) = zOffset / 1000#
                    ctrPt(1) = (ctrPt(1) + ypos) / 1000#
                    ctrPt(2) = (-ctrPt(2) - xPos) / 1000#
                ElseIf lineSegment.segType = clsLineSegment.enumsegType.circle Then
                    ctrPt = startPt
                    endPt(0) = ctrPt(0)
                    ' Here the circle's edge point lies along +Y, matching GetEdgePt for
                    ' orientation 3.
                    endPt(1) = ctrPt(1) + lineSegment.Diameter / 2000#
                    endPt(2) = ctrPt(2)
                ElseIf lineSegment.segType = clsLineSegment.enumsegType.line Then
                    ctrPt(2) = (startPt(2) + endPt(2)) / 2
                    ctrPt(0) = (startPt(0) + endPt(0)) / 2
                    ctrPt(1) = (startPt(1) + endPt(1)) / 2

                End If

        End Select

    End Sub

    'Retuns the edgepoint for a given centrept and radius
    Private Function GetEdgePt(centrePt() As Double, radius As Double, orientation As Byte) As Double()
        ' Returns a new array, so the caller's centre is not changed. The radius is added along X
        ' for orientations 1 and 2 and along Y for 3. Any other orientation returns an unchanged
        ' copy.
        Dim retPt(2) As Double
        retPt(0) = centrePt(0)
        retPt(1) = centrePt(1)
        retPt(2) = centrePt(2)

        Select Case orientation
            Case 1
                retPt(0) += radius
            Case 2
                retPt(0) += radius
            Case 3
                retPt(1) += radius
        End Select
        Return retPt

    End Function

    ''' <summary>
    ''' Rounds in place and ignores Nothing. Math.Round defaults to rounding halves to even, so 0.25
    ''' at one place gives 0.2.
    ''' </summary>
    Private Sub RoundDoubleArray(ByRef arr() As Double, decPlaces As Integer)
        If IsNothing(arr) = False Then
            For index As Integer = 0 To arr.Length - 1
                arr(index) = Math.Round(arr(index), decPlaces)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a rectangular sheet from a swept surface. Its edges run startPt to endPt, then along
    ''' up, then back, then down to close the loop.
    ''' </summary>
    Private Function GetSurfaceLineSegmentFromPoints(startPt() As Double, endPt() As Double, up() As Double, xvect() As Double) As Body2
        Dim swModeler As Modeler = objSWApp.GetModeler
        Dim swMath As MathUtility = objSWApp.GetMathUtility

        Dim swStartPt As MathPoint = swMath.CreatePoint(startPt)
        Dim swEndPt As MathPoint = swMath.CreatePoint(endPt)
        Dim swLine As MathVector = swEndPt.Subtract(swStartPt)
        Dim lnCrv As Curve = swModeler.CreateLine(startPt, swLine.ArrayData)
        Dim swSurf As Surface = swModeler.CreateSweptSurface(lnCrv, up)
        Dim swUp As MathVector = swMath.CreateVector(up)
        ' The far corners are the ends shifted by up. Example: start (0,0,0), end (0.01,0,0) and
        ' up (0,0,0.002) give corners (0.01,0,0.002) and (0,0,0.002).
        Dim EndCurveEndPt() As Double = swEndPt.AddVector(swUp).ArrayData
        Dim StartCurveEndPt() As Double = swStartPt.AddVector(swUp).ArrayData
        Dim TrimCurves() As Curve = Nothing
        ReDim TrimCurves(3)

        TrimCurves(0) = swModeler.CreateLine(startPt, swLine.ArrayData)
        TrimCurves(0) = TrimCurves(0).CreateTrimmedCurve2(startPt(0), startPt(1), startPt(2), endPt(0), endPt(1), endPt(2))

        TrimCurves(1) = swModeler.CreateLine(endPt, swUp.ArrayData)
        TrimCurves(1) = TrimCurves(1).CreateTrimmedCurve2(endPt(0), endPt(1), endPt(2), EndCurveEndPt(0), EndCurveEndPt(1), EndCurveEndPt(2))

        ' Scale(-1) reverses the direction so the four edges join end to start in one continuous
        ' loop.
        TrimCurves(2) = swModeler.CreateLine(EndCurveEndPt, swLine.Scale(-1).ArrayData)
        TrimCurves(2) = TrimCurves(2).CreateTrimmedCurve2(EndCurveEndPt(0), EndCurveEndPt(1), EndCurveEndPt(2), StartCurveEndPt(0), StartCurveEndPt(1), StartCurveEndPt(2))

        TrimCurves(3) = swModeler.CreateLine(StartCurveEndPt, swUp.Scale(-1).ArrayData)
        TrimCurves(3) = TrimCurves(3).CreateTrimmedCurve2(StartCurveEndPt(0), StartCurveEndPt(1), StartCurveEndPt(2), startPt(0), startPt(1), startPt(2))

        Return swSurf.CreateTrimmedSheet4(TrimCurves, False)

    End Function

End Class
