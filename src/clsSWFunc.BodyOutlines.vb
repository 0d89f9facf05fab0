' Converts SolidWorks body geometry into 2D line, arc and circle segments for one of six view
' orientations, and picks the body with the largest projected box. GetLineSegmentsFromComponent
' gathers bodies, asks the modeler for their outline along a view axis, groups the returned curves
' into outlines by loop index, and hands that collection to GetLineSegmentsFromOutlines.
' LineSegmentFromSwCurve maps a single curve onto the view plane with the same orientation codes
' and scales its coordinates by 1000. GetLargestBodyByExtents compares bodies through
' GetBoundingBoxAreaByOrientation. The class fields objSWApp and objSWModel supply the application
' and the current document.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools
Imports swCADFunc.cwBase

Partial Public Class clsSWFunc

#Region "Extension Methods"

    ''' <summary>
    ''' Builds one 2D segment from a curve. It evaluates the curve at its end parameters, projects
    ''' those points for the orientation, classifies the curve by its Identity value, then
    ''' multiplies x1, y1, x2 and y2 by 1000; any exception returns the segment as filled so far.
    ''' </summary>
    Private Function LineSegmentFromSwCurve _
    (swCurve As SolidWorks.Interop.sldworks.Curve,
     ByVal Orientation As Byte) As cwUDTDEF.clsLineSegment

        ' Chord and angle tolerances for GetTessPts, used only to test whether an arc projects to
        ' a straight line.
        Const RES As Double = 0.00001
        Const ANG_RES As Double = 0.0000000001

        Dim dStartParam As Double
        Dim dEndParam As Double
        Dim dStartPoint As Object
        Dim dEndPoint As Object
        Dim bClosed As Boolean
        Dim bPeriodic As Boolean

        Dim dAngle As Double
        Dim boolZNegative As Boolean

        Dim vCircleParams As Object
        Dim objSegment As New cwUDTDEF.clsLineSegment
        Try
            'Get End Params
            swCurve.GetEndParams(dStartParam, dEndParam, bClosed, bPeriodic)

            'Get Point Coordinates
            dStartPoint = swCurve.Evaluate(dStartParam)
            dEndPoint = swCurve.Evaluate(dEndParam)

            ' Orientations 4 to 6 negate the horizontal coordinate of 1 to 3. Example: point
            ' (0.01, 0.02, 0.03) in orientation 2 gives (0.01, -0.03), which becomes (10, -30)
            ' after the final scaling.
            Select Case Orientation
                Case 1
                    objSegment.x1 = CDbl(dStartPoint(0))
                    objSegment.y1 = CDbl(dStartPoint(1))

                    objSegment.x2 = CDbl(dEndPoint(0))
                    objSegment.y2 = CDbl(dEndPoint(1))

                Case 2
                    objSegment.x1 = CDbl(dStartPoint(0))
                    objSegment.y1 = CDbl(-dStartPoint(2))

                    objSegment.x2 = CDbl(dEndPoint(0))
                    objSegment.y2 = CDbl(-dEndPoint(2))

                Case 3
                    objSegment.x1 = CDbl(-dStartPoint(2))
                    objSegment.y1 = CDbl(dStartPoint(1))

                    objSegment.x2 = CDbl(-dEndPoint(2))
                    objSegment.y2 = CDbl(dEndPoint(1))

                Case 4
                    objSegment.x1 = CDbl(-dStartPoint(0))
                    objSegment.y1 = CDbl(dStartPoint(1))

                    objSegment.x2 = CDbl(-dEndPoint(0))
                    objSegment.y2 = CDbl(dEndPoint(1))

                Case 5
                    objSegment.x1 = CDbl(-dStartPoint(0))
                    objSegment.y1 = CDbl(-dStartPoint(2))

                    objSegment.x2 = CDbl(-dEndPoint(0))
                    objSegment.y2 = CDbl(-dEndPoint(2))

                Case 6
                    objSegment.x1 = CDbl(dStartPoint(2))
                    objSegment.y1 = CDbl(dStartPoint(1))

                    objSegment.x2 = CDbl(dEndPoint(2))
                    objSegment.y2 = CDbl(dEndPoint(1))
            End Select

            Select Case swCurve.Identity
                Case 3001
' Also reached by GoTo from the arc branch when the projection is straight; the projected
' endpoints are kept and the angle is zero.
lineSeg:
                    objSegment.segType = cwUDTDEF.clsLineSegment.enumsegType.Line
                    objSegment.IncludeAngle = 0

                Case 3002
                    ' A curve with this identity that is a B-curve leaves segType and IncludeAngle
                    ' as constructed, keeping only the projected endpoints.
                    If swCurve.IsBcurve Then
                        Exit Select

                    ElseIf Not bClosed Then
                        ' An open curve of this identity is handled as an arc.
                        GoTo arcSeg

                    End If

                    'clean up start and end points, starting at XY origin
                    objSegment.x2 = 0
                    objSegment.y2 = 0
                    objSegment.IncludeAngle = 360

                    objSegment.segType = cwUDTDEF.clsLineSegment.enumsegType.Circle

                    ' CircleParams holds the centre in entries 0 to 2, the axis in 3 to 5 and the
                    ' radius in 6. Diameter is scaled here because the final scaling only touches
                    ' x/y, so a radius of 0.005 gives 10.
                    vCircleParams = swCurve.CircleParams
                    objSegment.Diameter = (vCircleParams(6) * 2) * 1000

                    ' The centre uses the same axis mapping and sign flips as the endpoints above.
                    Select Case Orientation
                        Case 1
                            objSegment.x1 = CDbl(vCircleParams(0))
                            objSegment.y1 = CDbl(vCircleParams(1))

                        Case 2
                            objSegment.x1 = CDbl(vCircleParams(0))
                            objSegment.y1 = CDbl(-vCircleParams(2))

                        Case 3
                            objSegment.x1 = CDbl(-vCircleParams(2))
                            objSegment.y1 = CDbl(vCircleParams(1))

                        Case 4
                            objSegment.x1 = CDbl(-vCircleParams(0))
                            objSegment.y1 = CDbl(vCircleParams(1))

                        Case 5
                            objSegment.x1 = CDbl(-vCircleParams(0))
                            objSegment.y1 = CDbl(-vCircleParams(2))

                        Case 6
                            objSegment.x1 = CDbl(vCircleParams(2))
                            objSegment.y1 = CDbl(vCircleParams(1))
                    End Select

                Case 3006
' Reached for identity 3006 and by GoTo for open curves of identity 3002.
arcSeg:
                    'NOTE: Splines should at least have 6 points. do not do this to fix splines.
                    Dim tessPts As Object
                    ' Tessellates between the already evaluated start and end points; the
                    ' resulting points feed the straight-line test.
                    tessPts = swCurve.GetTessPts(RES, ANG_RES, dStartPoint, dEndPoint)
                    ' An arc whose plane contains the view direction projects to a straight line,
                    ' so it is emitted as a line between its endpoints.
                    If IsProjectedArcALine(tessPts, Orientation) Then
                        GoTo lineSeg
                    End If

                    objSegment.segType = cwUDTDEF.clsLineSegment.enumsegType.Arc

                    vCircleParams = swCurve.CircleParams
                    ' The direction flag reads the axis component along the view axis and is True
                    ' only when it is exactly 1; orientations 4 to 6 invert it because mirroring
                    ' reverses the turning sense. Example: axis (0, 0, 1) gives True in
                    ' orientation 1 and False in orientation 4.
                    Select Case Orientation
                        Case 1
                            If vCircleParams(5) = 1 Then
                                boolZNegative = True
                            Else
                                boolZNegative = False
                            End If

                            ' The centre passed here is unscaled, matching the endpoints, which
                            ' are also still unscaled at this point.
                            dAngle = objSegment.CalcIncludeAngle(CDbl(vCircleParams(0)), CDbl(vCircleParams(1)), boolZNegative)

                            objSegment.IncludeAngle = dAngle

                        Case 2 'XZ
                            If vCircleParams(4) = 1 Then
                                boolZNegative = True
                            Else
                                boolZNegative = False
                            End If

                            dAngle = objSegment.CalcIncludeAngle(CDbl(vCircleParams(0)), CDbl(-vCircleParams(2)), boolZNegative)

                            objSegment.IncludeAngle = dAngle

                        Case 3
                            If vCircleParams(3) = 1 Then
                                boolZNegative = True
                            Else
                                boolZNegative = False
                            End If

                            dAngle = objSegment.CalcIncludeAngle(CDbl(-vCircleParams(2)), CDbl(vCircleParams(1)), boolZNegative)

                            objSegment.IncludeAngle = dAngle

                        Case 4
                            If vCircleParams(5) = 1 Then
                                boolZNegative = False
                            Else
                                boolZNegative = True
                            End If

                            dAngle = objSegment.CalcIncludeAngle(CDbl(-vCircleParams(0)), CDbl(vCircleParams(1)), boolZNegative)

                            objSegment.IncludeAngle = dAngle

                        Case 5
                            If vCircleParams(4) = 1 Then
                                boolZNegative = False
                            Else
                                boolZNegative = True
                            End If

                            dAngle = objSegment.CalcIncludeAngle(CDbl(-vCircleParams(0)), CDbl(-vCircleParams(2)), boolZNegative)

                            objSegment.IncludeAngle = dAngle

                        Case 6
                            If vCircleParams(3) = 1 Then
                                boolZNegative = False
                            Else
                                boolZNegative = True
                            End If

                            dAngle = objSegment.CalcIncludeAngle(CDbl(vCircleParams(2)), CDbl(vCircleParams(1)), boolZNegative)

                            objSegment.IncludeAngle = dAngle

                    End Select
            End Select

            ' Scaling happens once, after all branches, so every branch works in the curve's own
            ' units.
            objSegment.x1 *= 1000
            objSegment.y1 *= 1000
            objSegment.x2 *= 1000
            objSegment.y2 *= 1000

            Return objSegment

        Catch ex As Exception
            ' Returns whatever was set before the failure; callers get no error signal.
            Return objSegment
        End Try
    End Function

#End Region

#Region "Extension - Get Drawing View Geometry"

    ''' <summary>
    ''' Projects the selected bodies along the orientation's view axis and returns their outline as
    ''' segments. The curves are grouped into one outline per loop, each curve tagged as coming from
    ''' an edge or a face, and the collection is converted by GetLineSegmentsFromOutlines.
    ''' </summary>
    Private Function GetLineSegmentsFromComponent(
    ByVal Orientation As Integer,
    ByVal objComponent As Component2,
    Optional ByVal swBody As Body2 = Nothing,
    Optional ByRef objHoles As cwUDTDEF.clsLineSegment() = Nothing
    ) As cwUDTDEF.clsLineSegment()

        Dim objOutline As clsOutline = Nothing

        Dim swMathUtility As MathUtility
        Dim modeler As Modeler
        Dim swPartComp As Component2 = Nothing
        Dim otlColl As New OutlineHashtable

        Dim bodyWrappers() As DispatchWrapper

        Dim swPart As PartDoc
        Dim arrBodies As Object

        Dim arrCurves As Object() = Nothing 'Array of Curve objects
        Dim arrEntities As Object() = Nothing 'Array of Entity Objects
        Dim arrLoopIndices As Double() = Nothing

        ' Tolerance passed to GetBodyOutline.
        Dim Res As Double = 0.00001
        Dim lindex As Long
        Dim lCurveCount As Long
        Dim lCurve As Long

        Dim objCurve As clsSWFunc.clsOutlineCurve
        Dim prevIndex As Long = -1

        Dim i As Long
        Dim swEdge As Edge
        Dim swFace As Face2
        Dim arrDirection(2) As Double

        modeler = objSWApp.GetModeler
        swMathUtility = objSWApp.GetMathUtility

        swPartComp = objComponent

        'Create Plane from Orientation
        Select Case Orientation
            Case 1, 4
                arrDirection(0) = 0
                arrDirection(1) = 0
                arrDirection(2) = -1
            Case 2, 5
                arrDirection(0) = 0
                arrDirection(1) = -1
                arrDirection(2) = 0
            Case 3, 6
                arrDirection(0) = -1
                arrDirection(1) = 0
                arrDirection(2) = 0
        End Select
        Dim DirVector As MathVector = swMathUtility.CreateVector(arrDirection)

        'Get Outline(s)
        If swBody Is Nothing Then
            If swPartComp IsNot Nothing Then
                arrBodies = swPartComp.GetBodies2(-1)
            Else
                swPart = objSWApp.ActiveDoc
                arrBodies = swPart.GetBodies2(-1, True)
            End If
        Else
            Dim bodyArray(0) As Body2
            bodyArray(0) = swBody
            arrBodies = bodyArray
        End If

        ' No bodies means no outline, so the method returns Nothing before calling the modeler.
        If arrBodies Is Nothing Then Return Nothing

        ' Each body is wrapped in a DispatchWrapper so the array reaches COM as IDispatch
        ' references.
        ReDim bodyWrappers(UBound(arrBodies))

        For i = LBound(arrBodies) To UBound(arrBodies)
            bodyWrappers(i) = New DispatchWrapper(arrBodies(i))
        Next i


        ' Fills three parallel arrays, with curves, source entities and loop indices, sharing one
        ' position per curve, and returns the curve count.
        lCurveCount = modeler.GetBodyOutline(bodyWrappers,
                                               DirVector,
                                               Res,
                                               arrCurves,
                                               arrEntities,
                                               arrLoopIndices)

        ' With a count of zero the collection stays empty but is still passed on below.
        If lCurveCount > 0 Then

            'Add Each Curve to outline
            For lCurve = 0 To lCurveCount - 1
                ' arrLoopIndices gives the outline loop each curve belongs to. A new outline starts
                ' only when the index changes, so curves of one loop must arrive together.
                lindex = arrLoopIndices(lCurve)

                'Add New Outline if Index changes
                If lindex <> prevIndex Then
                    ' Example: loop indices 0, 0, 1 create two outlines, the first receiving two
                    ' curves.
                    prevIndex = lindex
                    objOutline = New clsOutline(Orientation)
                    objOutline.lIndex = lindex
                    otlColl.Add(lindex, objOutline)
                End If


                objCurve = New clsOutlineCurve
                objCurve.swCurve = arrCurves(lCurve)
                objCurve.swEntity = arrEntities(lCurve)

                'ADD SELECT TYPE AS EDGE OR FACE
                On Error Resume Next
                swEdge = Nothing
                swEdge = CType(arrEntities(lCurve), Edge)
                If swEdge IsNot Nothing Then
                    objCurve.nType = swSelectType_e.swSelEDGES
                End If

                On Error Resume Next
                swFace = Nothing
                swFace = CType(arrEntities(lCurve), Face2)
                If swFace IsNot Nothing Then
                    ' The face test runs after the edge test, so it decides nType if both casts
                    ' succeed; if neither does, nType keeps its default.
                    objCurve.nType = swSelectType_e.swSelFACES
                End If

                objOutline.AddCurve(objCurve, objCurve)
            Next lCurve
        End If

        ' objHoles is forwarded by reference, so anything that call assigns to it reaches this
        ' method's caller.
        Return GetLineSegmentsFromOutlines(otlColl, True, Orientation, objComponent, objHoles)

    End Function
#End Region

#Region "Extension Get Largest Body by Extents Description"
    ''' <summary>
    ''' Returns the area of the box face perpendicular to the alignment axis, reading the box as
    ''' minimum x, y, z then maximum x, y, z. Example: box (0, 0, 0, 0.1, 0.2, 0.05) under a Z
    ''' alignment gives 0.1 × 0.2 = 0.02; Abs makes the corner order irrelevant.
    ''' </summary>
    Private Function GetBoundingBoxAreaByOrientation(
        ByVal boundingBox As Object,
        ByVal orientation As Byte) As Double

        If boundingBox Is Nothing Then
            Return 0.0
        End If

        ' A box with fewer than six values, or an unknown alignment, counts as zero area.
        If boundingBox.Length < 6 Then
            Return 0.0
        End If

        Select Case orientation
            Case eASSYAlignment.eBOARDALIGNX, eASSYAlignment.eBOARDALIGNXFLIPPED
                Return Math.Abs(boundingBox(2) - boundingBox(5)) * Math.Abs(boundingBox(1) - boundingBox(4))

            Case eASSYAlignment.eBOARDALIGNY, eASSYAlignment.eBOARDALIGNYFLIPPED
                Return Math.Abs(boundingBox(0) - boundingBox(3)) * Math.Abs(boundingBox(2) - boundingBox(5))

            Case eASSYAlignment.eBOARDALIGNZ, eASSYAlignment.eBOARDALIGNZFLIPPED
                Return Math.Abs(boundingBox(0) - boundingBox(3)) * Math.Abs(boundingBox(1) - boundingBox(4))

            Case Else
                Return 0.0

        End Select
    End Function



    ''' <summary>
    ''' Returns the body with the largest projected box area from the given part, or otherwise from
    ''' the current model when it is a part, and returns Nothing when no bodies are found.
    ''' </summary>
    Private Function GetLargestBodyByExtents(
        ByVal part As PartDoc,
        ByVal Orientation As Byte) As Body2

        Dim arrBody As Object = Nothing
        Dim returnBody As Body2 = Nothing

        If part IsNot Nothing Then
            arrBody = part.GetBodies2(-1, True)

        ElseIf objSWModel.GetType = swDocumentTypes_e.swDocPART Then
            arrBody = CType(objSWModel, PartDoc).GetBodies2(-1, True)
        End If

        If arrBody IsNot Nothing Then
            Dim bodyArea As Double
            Dim maximumArea As Double

            For Each body As Body2 In arrBody
                bodyArea = GetBoundingBoxAreaByOrientation(
                    body.GetBodyBox(),
                    Orientation)
                ' Because the comparison uses >= from a start of zero, ties go to the later body,
                ' and a body is still returned when every area is zero.
                If bodyArea >= maximumArea Then
                    returnBody = body
                    maximumArea = bodyArea
                End If
            Next
        End If
        Return returnBody
    End Function

#End Region
End Class
