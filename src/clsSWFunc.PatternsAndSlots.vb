Imports System.Math
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports System.Runtime.InteropServices
Imports cwUDTDEF

Partial Public Class clsSWFunc

    'Return largest body by bounding box area by 2 principle orietation on respect to "AssyAligment" for a ModelDoc2 object
    Private Function GetLargestBodyByExtents(ByVal comp As Component2) As Body2

        Dim arrBodies As Object = Nothing
        Dim objLargestBody As Body2 = Nothing

        If comp IsNot Nothing Then
            arrBodies = comp.GetBodies2(-1)
        ElseIf objSWModel.GetType = swDocumentTypes_e.swDocPART Then
            arrBodies = CType(objSWModel, PartDoc).GetBodies2(-1, True)
        End If

        Dim BoundingBoxArea, MaxBodyArea As Double

        If arrBodies IsNot Nothing Then

            For Each objBody As Body2 In arrBodies

                'Find bounding boxes for each body:  xmin, ymin, zmin, xmax, ymax, zmax
                BoundingBoxArea = GetBoundingBoxAreaByOrientation(objBody.GetBodyBox, AssyAlignment)
                If BoundingBoxArea >= MaxBodyArea Then
                    objLargestBody = objBody
                    MaxBodyArea = BoundingBoxArea
                End If

            Next

        End If


        Return objLargestBody

    End Function

    ''' <summary>
    ''' Converts the point in place, so the caller's array changes. All three values are read before
    ''' any is written because the mappings swap axes. The array needs at least three elements.
    ''' </summary>
    Private Sub ConvertTo3DPlanePoint(ByRef CoordsStart() As Double)
        'coords Start is passed in in the feature sketch plane coordinates...need to convert to rhS global coordinates to work with cwEDM engine

        Dim x As Double = CoordsStart(0)
        Dim y As Double = CoordsStart(1)
        Dim z As Double = CoordsStart(2)

        Select Case AssyAlignment
            Case eASSYAlignment.eBOARDALIGNZ 'Horizontal (top plane is feature plane and slot direction is defined with respect to this plane.d  SLot direction = postive entity angle

                CoordsStart(0) = x
                CoordsStart(1) = y
                CoordsStart(2) = z

            ' With alignment 2, (1, 2, 3) becomes (1, -3, -2).
            Case eASSYAlignment.eBOARDALIGNY 'right plane  SLot direction = -1 * postive entity angle

                CoordsStart(0) = x
                CoordsStart(1) = -z
                CoordsStart(2) = -y

            ' Any other alignment turns (1, 2, 3) into (3, 2, 1).
            Case Else
                CoordsStart(0) = z
                CoordsStart(1) = y
                CoordsStart(2) = x

        End Select

    End Sub

    Private Function IsSeedObjectIncluded(objGeometries() As cwUDTDEF.clsBaseComponent, objLineSegment As cwUDTDEF.clsLineSegment) As Boolean
        'Check if the initial seed object is included in the group when perfroming pattern geometries
        'As pattern introduces two objects instance with the same spatial coordinates after moving model 1.
        'This function will check through geometries structure to find geometrical information of the seed element


        If objGeometries IsNot Nothing Then
            For Each objBaseComponent In objGeometries

                If Not objBaseComponent.Shape.nExtrusions <= 0 Then
                    For i As Integer = 0 To objBaseComponent.Shape.Extrusions.Count - 1
                        For j As Integer = 0 To objBaseComponent.Shape.Extrusions(i).nLineSegments - 1
                            If objBaseComponent.Shape.Extrusions(i).LineSegments(j).x1 = objLineSegment.x1 And _
                                objBaseComponent.Shape.Extrusions(i).LineSegments(j).y1 = objLineSegment.y1 And _
                                objBaseComponent.Shape.Extrusions(i).LineSegments(j).segType = objLineSegment.segType Then

                                Return True

                            End If
                        Next
                    Next
                End If
            Next
        End If

        Return False


    End Function

    ''' <summary>
    ''' Builds one circle segment per kept pattern instance. The array starts with one empty slot,
    ''' so it is never Nothing, even when every instance is skipped.
    ''' </summary>
    Private Function GetLineSegmentsFromPatternInstances(ByRef objGeometries() As clsBaseComponent, ByRef objComponent As SolidWorks.Interop.sldworks.Component2, ByRef objFeature As SolidWorks.Interop.sldworks.Feature, ByRef objSketch As SolidWorks.Interop.sldworks.Sketch, ByRef CoordsStart() As Double, ByRef CoordsEnd() As Double, ByRef CoordsCenter() As Double, ByRef TotalInstances As Double, ByRef Diameter As Double) As cwUDTDEF.clsLineSegment()
        'Feature components are mirror/linear array. Replicate feature to create instances from original model into full geometry information for the part
        'This is necesary because the current model is broken because of the feature inside.
        'How: Extract geometrical info from original model then perform a rotation/translation to create instances.
        Dim CoordsPattern(2) As Double, Index As Integer = 0
        Dim StartX, StartY, StartZ As Double
        Dim EndX, EndY, EndZ As Double
        Dim CenterX, CenterY, CenterZ As Double
        Dim objMathUtil As SolidWorks.Interop.sldworks.MathUtility
        Dim objMathPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim objFeatureTransform As SolidWorks.Interop.sldworks.MathTransform
        Dim objArr() As clsLineSegment

        ReDim objArr(Index)

        objFeatureTransform = Nothing
        Dim objFeatureDefinition As Object = objFeature.GetDefinition

        objMathUtil = objSWApp.GetMathUtility

        Dim SketchArcCount = objSketch.GetArcCount


        For j As Integer = 0 To TotalInstances - 1
            'Get the feature transform
            If TypeOf objFeatureDefinition Is SolidWorks.Interop.sldworks.CircularPatternFeatureData Then
                Dim swCPFD As SolidWorks.Interop.sldworks.CircularPatternFeatureData = objFeatureDefinition
                Dim skippedItems() As Integer = swCPFD.SkippedItemArray
                Dim nSkipped = swCPFD.GetSkippedItemCount()

                ' Each skipped instance gets no segment and leaves Index unchanged.
                If nSkipped > 0 AndAlso Array.IndexOf(skippedItems, j) >= 0 Then Continue For

                objFeatureTransform = swCPFD.GetTransform(j)

            End If

            If TypeOf objFeatureDefinition Is SolidWorks.Interop.sldworks.LinearPatternFeatureData Then
                Dim swLPFD As SolidWorks.Interop.sldworks.LinearPatternFeatureData = objFeatureDefinition
                Dim skippedItems() As Integer = swLPFD.SkippedItemArray
                Dim nSkipped = swLPFD.GetSkippedItemCount()
                swLPFD.PropagateVisualProperty = True

                If nSkipped > 0 AndAlso Array.IndexOf(skippedItems, j) >= 0 Then Continue For

                objFeatureTransform = swLPFD.GetTransform(j)

            End If

            If TypeOf objFeatureDefinition Is SolidWorks.Interop.sldworks.CurveDrivenPatternFeatureData Then
                Dim swCDPFD As SolidWorks.Interop.sldworks.CurveDrivenPatternFeatureData = objFeatureDefinition
                Dim skippedItems() As Integer = swCDPFD.SkippedItemArray
                Dim nSkipped = swCDPFD.GetSkippedItemCount()
                If nSkipped > 0 AndAlso Array.IndexOf(skippedItems, j) >= 0 Then Continue For

                objFeatureTransform = swCDPFD.GetTransform(j)

            End If

            If TypeOf objFeatureDefinition Is SolidWorks.Interop.sldworks.SketchPatternFeatureData Then
                'for defining a sketch pattern on the flat face, seems like solidworks keep the same index vs skipped item count
                Dim swSPFD As SolidWorks.Interop.sldworks.SketchPatternFeatureData = objFeatureDefinition
                objFeatureTransform = swSPFD.GetTransform(j)

            End If

            Dim objCADPoint As SolidWorks.Interop.sldworks.MathPoint

            ' CoordsPattern copies the transformed start before objMathPoint is reused for the end
            ' point. It is taken before ModeltoGlobalCoords, so the highlight point stays in model
            ' coordinates.
            objMathPoint = objMathUtil.CreatePoint(CoordsStart)
            objMathPoint = objMathPoint.MultiplyTransform(objFeatureTransform)

            StartX = objMathPoint.ArrayData(0)
            StartY = objMathPoint.ArrayData(1)
            StartZ = objMathPoint.ArrayData(2)

            objCADPoint = objMathUtil.CreatePoint(CoordsStart)
            objCADPoint = objMathPoint.MultiplyTransform(objFeatureTransform)

            CoordsPattern(0) = objMathPoint.ArrayData(0)
            CoordsPattern(1) = objMathPoint.ArrayData(1)
            CoordsPattern(2) = objMathPoint.ArrayData(2)

            objMathPoint = objMathUtil.CreatePoint(CoordsEnd)
            objMathPoint = objMathPoint.MultiplyTransform(objFeatureTransform)

            'Get the end points
            EndX = objMathPoint.ArrayData(0)
            EndY = objMathPoint.ArrayData(1)
            EndZ = objMathPoint.ArrayData(2)

            'Get the center points
            objMathPoint = objMathUtil.CreatePoint(CoordsCenter)
            objMathPoint = objMathPoint.MultiplyTransform(objFeatureTransform)

            CenterX = objMathPoint.ArrayData(0)
            CenterY = objMathPoint.ArrayData(1)
            CenterZ = objMathPoint.ArrayData(2)

            ModeltoGlobalCoords(objComponent, StartX, StartY, StartZ, 0)
            ModeltoGlobalCoords(objComponent, EndX, EndY, EndZ, 0)
            ModeltoGlobalCoords(objComponent, CenterX, CenterY, CenterZ, 0)

            Dim objLineSegment As New cwUDTDEF.clsLineSegment()

            ' Index only advances for kept instances. A seed instance dropped at j = 0 keeps this
            ' slot until the next instance overwrites it.
            ReDim Preserve objArr(Index)

            objArr(Index) = objLineSegment

            'Store the first geometry
            objLineSegment.x1 = CenterX
            objLineSegment.y1 = CenterY

            ' A Diameter of zero means it is derived as twice the XY distance from start to
            ' center. Start (5, 0) and center (2, 0) give 6.
            If Diameter = 0 Then
                objLineSegment.Diameter = (New Point(StartX, StartY).GetDistance(New Point(CenterX, CenterY))) * 2
            Else
                objLineSegment.Diameter = Diameter
            End If

            ' For circles, x1/y1 hold the center, x2/y2 are zero and the angle is 360.
            objLineSegment.x2 = 0
            objLineSegment.y2 = 0
            objLineSegment.IncludeAngle = 360
            objLineSegment.segType = clsLineSegment.enumsegType.ftypecircle

            'If this is the first object then we need to check if the original model is included in the group
            If j = 0 Then
                If IsSeedObjectIncluded(objGeometries, objLineSegment) = True Then Continue For
            End If

            GetHighLightPoint(objSketch, CoordsPattern(0), CoordsPattern(1), 0, CoordsPattern)

            ConvertTo3DPlanePoint(CoordsPattern)

            objLineSegment.highlightX = CoordsPattern(0)
            objLineSegment.highlightY = CoordsPattern(1)
            objLineSegment.highlightZ = CoordsPattern(2)

            Index = Index + 1

            'If we reach to this line of codes then it means group object is included in the group
        Next

        Return objArr

    End Function

    ''' <summary>
    ''' Fills the outputs from the first usable edge and then returns. If no edge qualifies, all
    ''' outputs keep the caller's values. SolidWorks returns metres, so values are rounded to 4
    ''' places (0.1 mm) and then scaled by 1000. For example, 0.012345 m becomes 12.3 mm.
    ''' </summary>
    Private Sub GetStartEndPtsFromEdges(ByRef swEdges As Object, ByRef startPt As Point, ByRef EndPt As Point, ByRef centerPt As Point, ByRef IsArc As Boolean, ByRef radius As Double, ByRef Anticlockwise As Boolean)

        'Note swEdges contains start and end points for an arc or slot
        'find the coordinates of each of the end points, these will be physical create points which 
        'can be offset to hole centers;  this will create the first tolerance points.

        Dim swStartPoint As Object
        Dim swEndPoint As Object
        Dim swEdge As Edge
        Dim swCurve As Curve
        Dim circPar As Object
        Dim CircleData() As Double = New Double(2) {}
        Dim CircStart(2) As Double
        Dim CircEnd(2) As Double
        Dim roundOff As Integer = 4

        For Each swEdge In swEdges

            swCurve = swEdge.IGetCurve()

            If swCurve.IsLine Then

                If swCurve.LineParams Is Nothing Then
                    Continue For
                End If

                swStartPoint = swEdge.GetStartVertex
                swEndPoint = swEdge.GetEndVertex

                'find the coordinates of each of the end points, these will be physical create points which 
                'can be offset to hole centers;  this will create the first tolerance points.

                CircStart = swStartPoint.GetPoint()
                CircEnd = swEndPoint.GetPoint()

                ConvertTo3DPlanePoint(CircStart)
                ConvertTo3DPlanePoint(CircEnd)

                CircStart(0) = Round(CircStart(0), roundOff)
                CircStart(1) = Round(CircStart(1), roundOff)

                CircEnd(0) = Round(CircEnd(0), roundOff)
                CircEnd(1) = Round(CircEnd(1), roundOff)

                ' Edges that collapse to a single point after rounding are ignored.
                If CircStart(0) = CircEnd(0) And CircStart(1) = CircEnd(1) Then
                    Continue For
                End If

                startPt.X = CircStart(0) * 1000
                startPt.Y = CircStart(1) * 1000
                EndPt.X = CircEnd(0) * 1000
                EndPt.Y = CircEnd(1) * 1000

                IsArc = False
                ' radius is not scaled or set on the line path.
                Return

            Else
                circPar = swCurve.CircleParams

                If circPar IsNot Nothing Then

                    CircleData(0) = circPar(0)
                    CircleData(1) = circPar(1)
                    CircleData(2) = circPar(2)

                    ' CircleParams holds the center in 0-2, the axis in 3-5 and the radius in 6.
                    radius = circPar(6)

                    'find the coordinates of each of the end points, these will be physical create points which 
                    'can be offset to hole centers;  this will create the first tolerance points.
                    swStartPoint = swEdge.GetStartVertex
                    swEndPoint = swEdge.GetEndVertex

                    If swStartPoint IsNot Nothing Then
                        CircStart = swStartPoint.GetPoint()
                        ConvertTo3DPlanePoint(CircStart)
                        CircStart(0) = Round(CircStart(0), roundOff)
                        CircStart(1) = Round(CircStart(1), roundOff)
                    End If

                    If swEndPoint IsNot Nothing Then
                        CircEnd = swEndPoint.GetPoint()
                        ConvertTo3DPlanePoint(CircEnd)
                        CircEnd(0) = Round(CircEnd(0), roundOff)
                        CircEnd(1) = Round(CircEnd(1), roundOff)
                    End If

                    ConvertTo3DPlanePoint(CircleData)

                    ' A closed edge is only accepted when the curve is a true circle.
                    If CircStart(0) = CircEnd(0) And CircStart(1) = CircEnd(1) And Not swCurve.IsCircle Then
                        Continue For
                    End If

                    'In a circle, both start and end are the same
                    'But in solid work a circle edge will consist of 2 circular arcs.
                    If swCurve.IsCircle And swStartPoint Is Nothing And swEndPoint Is Nothing Then

                        centerPt.X = CircleData(0) * 1000
                        centerPt.Y = CircleData(1) * 1000
                        radius = radius * 1000
                        IsArc = True

                        Return

                    Else

                        startPt.X = CircStart(0) * 1000
                        startPt.Y = CircStart(1) * 1000
                        EndPt.X = CircEnd(0) * 1000
                        EndPt.Y = CircEnd(1) * 1000

                        centerPt.X = CircleData(0) * 1000
                        centerPt.Y = CircleData(1) * 1000
                        radius = radius * 1000

                        IsArc = True

                        ' Direction comes from the sign of the axis component normal to the chosen
                        ' plane: Z for 1, Y for 2, X otherwise. A positive sign means
                        ' anticlockwise.
                        If AssyAlignment = eASSYAlignment.eBOARDALIGNZ Then
                            If circPar(5) > 0 Then
                                Anticlockwise = True
                            Else
                                Anticlockwise = False
                            End If
                        ElseIf AssyAlignment = eASSYAlignment.eBOARDALIGNY Then

                            If circPar(4) > 0 Then
                                Anticlockwise = True
                            Else
                                Anticlockwise = False
                            End If

                        Else 'Right Plane

                            If circPar(3) > 0 Then
                                Anticlockwise = True
                            Else
                                Anticlockwise = False
                            End If

                        End If

                        Return

                    End If

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Only faces that pass IsValidFaceToConsider produce a segment. Returns Nothing when none do.
    ''' slotDirection ends up holding the direction of the last face processed.
    ''' </summary>
    Private Function GetLineSegmentsFromSlots(ByRef swFeature As SolidWorks.Interop.sldworks.Feature, ByRef slotDirection As Boolean) As cwUDTDEF.clsLineSegment()

        'Retrieves the coordinates of a slot or slot pattern(always linear pattern) 
        Dim nface As Integer
        Dim swfaces As Object
        Dim swface As Face2
        Dim swedges As Object
        Dim objArr() As cwUDTDEF.clsLineSegment = Nothing

        Dim radius As Double
        Dim startPt As Point
        Dim EndPt As Point
        Dim centerPt As Point
        Dim IsArc As Boolean = False
        Dim Anticlockwise As Boolean = False

        Dim index As Integer = 0
        Dim roundOff As Integer = 4

        nface = swFeature.GetFaceCount()
        swfaces = swFeature.GetFaces()

        For Each swface In swfaces

            If IsValidFaceToConsider(swface) = False Then
                Continue For
            End If

            swedges = swface.GetEdges()

            ' Only the points are reset for each face. IsArc, radius and Anticlockwise carry
            ' over from the previous face whenever no edge sets them.
            startPt = New Point(0, 0)
            EndPt = New Point(0, 0)
            centerPt = New Point(0, 0)

            'Get circles parameters from edges'
            GetStartEndPtsFromEdges(swedges, startPt, EndPt, centerPt, IsArc, radius, Anticlockwise)

            slotDirection = Anticlockwise

            Dim objLineSegment As New cwUDTDEF.clsLineSegment()

            ReDim Preserve objArr(index)

            objArr(index) = objLineSegment

            objLineSegment.x1 = startPt.X
            objLineSegment.y1 = startPt.Y
            objLineSegment.x2 = EndPt.X
            objLineSegment.y2 = EndPt.Y

            objLineSegment.CenterX = centerPt.X
            objLineSegment.CenterY = centerPt.Y

            'line segment
            If IsArc = True Then

                objLineSegment.segType = clsLineSegment.enumsegType.ftypearc

                ' The value returned in radius is in millimetres, so it is doubled. A
                ' radius of 2.5 gives 5.
                objLineSegment.Diameter = radius * 2

                ' Rounding to 4 places lets the exact 360 and 0 comparisons below match.
                objLineSegment.IncludeAngle = Math.Round(objLineSegment.CalcIncludeAngle(centerPt.X, centerPt.Y, Anticlockwise), roundOff)

                'this is a full circle
                If objLineSegment.IncludeAngle = 360 Or objLineSegment.IncludeAngle = 0 Then

                    'Setup the start points only to increase the chance that the start edge will be cut

                    If swface.GetLoopCount = 1 Then
                        'Circles can only have one loop.   Complex circles with "islands" will have multiple loops.
                        ' The slot taken above for this face is given back.
                        If index = 0 Then objArr = Nothing Else ReDim Preserve objArr(index - 1)
                        Continue For
                    End If

                    ' Start and end are both set to the center so that the segment is stored as a
                    ' circle.
                    objLineSegment.x1 = centerPt.X
                    objLineSegment.y1 = centerPt.Y
                    objLineSegment.x2 = centerPt.X
                    objLineSegment.y2 = centerPt.Y
                    objLineSegment.segType = clsLineSegment.enumsegType.ftypecircle

                End If


            Else
                objLineSegment.segType = clsLineSegment.enumsegType.ftypeline
            End If

            index = index + 1

        Next

        Return objArr

    End Function

    'Determine if the face is valid for extracting out cuts.
    Private Function IsValidFaceToConsider(ByRef swFace As SolidWorks.Interop.sldworks.Face2) As Boolean

        Dim swEdges As Object
        Dim swStartPoint As Object
        Dim swEndPoint As Object
        Dim swEdge As Edge

        Dim CircEdgeStart() As Double = {0, 0, 0}
        Dim CircEdgeEnd() As Double = {0, 0, 0}
        Dim startPt As Point
        Dim endPt As Point
        Dim roundOff As Integer = 4

        Dim IsFullCircle = False

        swEdges = swFace.GetEdges

        'Loop through each of the arcs
        For i As Integer = 0 To UBound(swEdges)
            swEdge = swEdges(i)

            startPt = New Point(0, 0)
            endPt = New Point(0, 0)

            swStartPoint = swEdge.GetStartVertex
            swEndPoint = swEdge.GetEndVertex

            If (swStartPoint IsNot Nothing And swEndPoint IsNot Nothing) Then

                CircEdgeStart = swStartPoint.GetPoint()
                CircEdgeEnd = swEndPoint.GetPoint()

                ConvertTo3DPlanePoint(CircEdgeStart)
                CircEdgeStart(0) = Round(CircEdgeStart(0), roundOff)
                CircEdgeStart(1) = Round(CircEdgeStart(1), roundOff)

                ConvertTo3DPlanePoint(CircEdgeEnd)
                CircEdgeEnd(0) = Round(CircEdgeEnd(0), roundOff)
                CircEdgeEnd(1) = Round(CircEdgeEnd(1), roundOff)

                If CircEdgeStart(0) = CircEdgeEnd(0) And CircEdgeStart(1) = CircEdgeEnd(1) Then
                    'This is a circle
                    IsFullCircle = True
                    Exit For
                End If


            Else
                'This has to be a circle
                IsFullCircle = True
                Exit For
            End If

        Next

        Return IsFullCircle

    End Function

    ''' <summary>
    ''' Returns one circle segment per distinct center and Nothing when the feature has no faces.
    ''' Faces that report the same center give only the first segment.
    ''' </summary>
    Private Function GetLineSegmentsForCircularFeature(ByRef swFeature As SolidWorks.Interop.sldworks.Feature) As cwUDTDEF.clsLineSegment()

        Dim nface As Integer
        Dim swfaces As Object
        Dim swface As Face2
        Dim swedges As Object
        Dim objArr() As cwUDTDEF.clsLineSegment = Nothing
        Dim startPt As Point

        Dim radius As Double
        Dim index As Integer = 0

        nface = swFeature.GetFaceCount()
        swfaces = swFeature.GetFaces()

        For Each swface In swfaces

            swedges = swface.GetEdges()

            'Get circles parameters from edges'
            startPt = New Point(0, 0)

            ' radius is not reset between faces.
            GetCircleParamsFromEdges(swedges, startPt, radius)

            Dim IsExist As Boolean = False
            Dim objLineSegment As cwUDTDEF.clsLineSegment


            If objArr IsNot Nothing Then
                For i As Integer = 0 To UBound(objArr)
                    ' Centers are compared by exact equality, with no tolerance.
                    If objArr(i).x1 = startPt.X And objArr(i).y1 = startPt.Y Then
                        IsExist = True
                        Exit For
                    End If
                Next
            End If


            If Not IsExist Then

                ReDim Preserve objArr(index)

                objLineSegment = New cwUDTDEF.clsLineSegment()
                objArr(index) = objLineSegment

                objLineSegment.x1 = startPt.X
                objLineSegment.y1 = startPt.Y
                ' The value from GetCircleParamsFromEdges is doubled to give the stored diameter.
                objLineSegment.Diameter = radius * 2
                objLineSegment.x2 = 0
                objLineSegment.y2 = 0
                objLineSegment.IncludeAngle = 360
                objLineSegment.segType = clsLineSegment.enumsegType.ftypecircle

                index = index + 1
            End If

        Next

        Return objArr

    End Function

End Class
