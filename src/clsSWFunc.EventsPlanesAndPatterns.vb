Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports cwUDTDEF
Imports cwOPTDEF

Partial Public Class clsSWFunc

#Region "Event wiring"

    ''' <summary>
    ''' Creates the document handler tables, connects the application's document events and attaches
    ''' handlers to the documents already open. Without an application only the tables are made.
    ''' </summary>
    Private Sub AttachEventHandlers()
        openAssyDocs = New Hashtable
        openPartDocs = New Hashtable
        If objSWApp Is Nothing Then Exit Sub

        AddHandler objSWApp.ActiveDocChangeNotify, AddressOf objSWApp_ActiveDocChangeNotify
        AddHandler objSWApp.DocumentLoadNotify2, AddressOf objSWApp_DocumentLoadNotify2
        AddHandler objSWApp.FileOpenPostNotify, AddressOf objSWApp_FileOpenPostNotify
        AddHandler objSWApp.DestroyNotify, AddressOf objSWApp_DestroyNotify
        AttachEventsToAllDocuments()
    End Sub

    ' The pane's handlers, kept so that RemoveHandler removes the very delegates AddHandler added.
    Private onTaskPaneActivate As DTaskpaneViewEvents_TaskPaneActivateNotifyEventHandler = AddressOf swTaskPane_TaskPaneActivateNotify
    Private onTaskPaneDestroy As DTaskpaneViewEvents_TaskPaneDestroyNotifyEventHandler = AddressOf swTaskPane_TaskPaneDestroyNotify
    Private onTaskPaneButton As DTaskpaneViewEvents_TaskPaneToolbarButtonClickedEventHandler = AddressOf swTaskPane_TaskPaneToolbarButtonClicked

    Private Sub AttachTaskPaneEventHandlers()
        If swTaskPane Is Nothing Then Exit Sub
        AddHandler swTaskPane.TaskPaneActivateNotify, onTaskPaneActivate
        AddHandler swTaskPane.TaskPaneDestroyNotify, onTaskPaneDestroy
        AddHandler swTaskPane.TaskPaneToolbarButtonClicked, onTaskPaneButton
    End Sub

    Private Sub DetachTaskPaneEventHandlers()
        If swTaskPane Is Nothing Then Exit Sub
        RemoveHandler swTaskPane.TaskPaneActivateNotify, onTaskPaneActivate
        RemoveHandler swTaskPane.TaskPaneDestroyNotify, onTaskPaneDestroy
        RemoveHandler swTaskPane.TaskPaneToolbarButtonClicked, onTaskPaneButton
    End Sub

    ''' <summary>
    ''' Window handle of the host's main frame, 0 without a host.
    ''' </summary>
    Public Function GetWindowHandle() As Integer
        If objSWApp Is Nothing Then Return 0
        Return CType(objSWApp.Frame(), Frame).GetHWnd()
    End Function

#End Region

#Region "Planes"

    ''' <summary>
    ''' Selects the plane NameIn, first making it when missing: parallel to the sketch plane of the
    ''' options' orientation at zOffset mm. The plane is left as the only selection for the next
    ''' sketch. False when no plane could be made.
    ''' </summary>
    Private Function CreateZOffsetPlane(ByVal zOffset As Double, ByVal NameIn As String) As Boolean
        Try
            If SelectPlaneByName(NameIn) Then Return True

            If SketchPlaneName = "" Then SetSketchPlaneName(clsOptions.Instance.Orientation)
            If Not SelectPlaneByName(SketchPlaneName) Then Return False

            Dim swPlane As Feature = objSWModel.FeatureManager.InsertRefPlane(swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Distance, zOffset / 1000, 0, 0, 0, 0)
            If swPlane Is Nothing Then Return False
            swPlane.Name = NameIn

            Return SelectPlaneByName(NameIn)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The board top plane for a shape lifted by zOffset mm: the same "z=" plane ModelGeometry makes.
    ''' </summary>
    Private Function SelectBoardTopPlane(ByVal zOffset As Double) As Boolean
        Return CreateZOffsetPlane(zOffset, "z=" & zOffset)
    End Function

#End Region

#Region "Sketch and pattern geometry"

    ''' <summary>
    ''' Lines, arcs and circles of a sketch in global millimetres (construction geometry skipped).
    ''' Circles keep their centre in x1/y1 and IncludeAngle 360; arcs carry their centre and diameter.
    ''' Nothing without a sketch.
    ''' </summary>
    Private Function GetLineSegmentsFromSketch(ByRef objSketch As Sketch, ByRef objComponent As Component2, ByVal InAssy As Boolean) As clsLineSegment()
        If objSketch Is Nothing Then Return Nothing
        Dim lineSegs As New List(Of clsLineSegment)
        Dim swSegs As Object = objSketch.GetSketchSegments
        If swSegs Is Nothing Then Return lineSegs.ToArray

        ' -1 when the sketch's XY appear mirrored in the export plane, which turns arc directions.
        Dim turn As Double = SketchPlaneTurn(objSketch, objComponent, InAssy)

        For Each swSeg As SketchSegment In swSegs
            If swSeg.ConstructionGeometry Then Continue For

            Dim seg As New clsLineSegment
            Dim hStart As SketchPoint
            Select Case swSeg.GetType
                Case swSketchSegments_e.swSketchLINE
                    Dim swLine As SketchLine = CType(swSeg, SketchLine)
                    hStart = swLine.GetStartPoint2
                    SketchPointToGlobal(objSketch, objComponent, InAssy, hStart, seg.x1, seg.y1)
                    SketchPointToGlobal(objSketch, objComponent, InAssy, swLine.GetEndPoint2, seg.x2, seg.y2)
                    seg.segType = clsLineSegment.enumsegType.Line
                    seg.IncludeAngle = 0

                Case swSketchSegments_e.swSketchARC
                    Dim swArc As SketchArc = CType(swSeg, SketchArc)
                    Dim cx, cy As Double
                    hStart = swArc.GetStartPoint2
                    SketchPointToGlobal(objSketch, objComponent, InAssy, swArc.GetCenterPoint2, cx, cy)
                    seg.Diameter = swArc.GetRadius * 2000
                    If swArc.IsCircle = 1 Then
                        seg.x1 = cx : seg.y1 = cy
                        seg.x2 = 0 : seg.y2 = 0
                        seg.IncludeAngle = 360
                        seg.segType = clsLineSegment.enumsegType.Circle
                    Else
                        SketchPointToGlobal(objSketch, objComponent, InAssy, hStart, seg.x1, seg.y1)
                        SketchPointToGlobal(objSketch, objComponent, InAssy, swArc.GetEndPoint2, seg.x2, seg.y2)
                        seg.CenterX = cx : seg.CenterY = cy
                        ' GetRotationDir is 1 for counter-clockwise in the sketch.
                        seg.IncludeAngle = seg.CalcIncludeAngle(cx, cy, swArc.GetRotationDir * turn > 0)
                        seg.segType = clsLineSegment.enumsegType.Arc
                    End If

                Case Else
                    Continue For
            End Select

            ' The start point of each entity selects its edge when the feature is highlighted.
            Dim highlightPt(2) As Double
            GetHighLightPoint(objSketch, hStart.X, hStart.Y, hStart.Z, highlightPt)
            ConvertTo3DPlanePoint(highlightPt)
            seg.highlightX = highlightPt(0)
            seg.highlightY = highlightPt(1)
            seg.highlightZ = highlightPt(2)

            lineSegs.Add(seg)
        Next

        Return lineSegs.ToArray
    End Function

    Private Sub SketchPointToGlobal(ByRef objSketch As Sketch, ByRef objComponent As Component2, ByVal InAssy As Boolean, ByVal swPoint As SketchPoint, ByRef x As Double, ByRef y As Double)
        Dim z As Double = swPoint.Z
        x = swPoint.X : y = swPoint.Y
        SketchtoGlobalCoords(InAssy, objComponent, objSketch, x, y, z)
    End Sub

    ''' <summary>
    ''' Sign of the turn from the sketch's X axis to its Y axis once both are in the export plane.
    ''' </summary>
    Private Function SketchPlaneTurn(ByRef objSketch As Sketch, ByRef objComponent As Component2, ByVal InAssy As Boolean) As Double
        Dim p(2, 2) As Double
        For i As Integer = 0 To 2
            Dim z As Double = 0
            p(i, 0) = If(i = 1, 1, 0) : p(i, 1) = If(i = 2, 1, 0)
            SketchtoGlobalCoords(InAssy, objComponent, objSketch, p(i, 0), p(i, 1), z)
        Next
        Dim cross As Double = (p(1, 0) - p(0, 0)) * (p(2, 1) - p(0, 1)) - (p(1, 1) - p(0, 1)) * (p(2, 0) - p(0, 0))
        Return If(cross < 0, -1, 1)
    End Function

    ''' <summary>
    ''' Holes of a pattern feature in global millimetres. Slot seeds are read from the slot faces;
    ''' round seeds are carried through every instance transform (table patterns through their
    ''' points); mirror patterns, and patterns whose seeds give no circle, are read from their faces.
    ''' </summary>
    Private Function GetLineSegmentsFromPatterns(ByRef objGeometries() As clsBaseComponent, ByRef objFeature As Feature, ByRef objComponent As Component2, ByVal InAssy As Boolean, ByRef slotDirection As Boolean) As clsLineSegment()
        Dim lineSegs As New List(Of clsLineSegment)
        Try
            If IsSeedSlotFeature(objFeature) Then Return GetLineSegmentsFromSlots(objFeature, slotDirection)

            Dim featData As Object = objFeature.GetDefinition
            If objFeature.GetTypeName <> "MirrorPattern" Then
                For Each seed As Feature In PatternSeedFeatures(objFeature)
                    For Each hole As SeedHole In GetSeedHoles(seed)
                        Dim instSegs() As clsLineSegment
                        If TypeOf featData Is TablePatternFeatureData Then
                            instSegs = GetLineSegmentsForTableDrivenPatternInstances(objGeometries, objComponent, featData, GetPatternCoordSysTransform(objFeature), hole.StartPt, hole.EndPt, hole.CenterPt, hole.Diameter)
                        Else
                            instSegs = GetLineSegmentsFromPatternInstances(objGeometries, objComponent, objFeature, hole.Sketch, hole.StartPt, hole.EndPt, hole.CenterPt, GetPatternInstanceCount(featData), hole.Diameter)
                        End If
                        If instSegs IsNot Nothing Then
                            For Each seg As clsLineSegment In instSegs
                                If seg IsNot Nothing Then lineSegs.Add(seg)
                            Next
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
        End Try

        If lineSegs.Count = 0 Then Return GetLineSegmentsForCircularFeature(objFeature)
        Return lineSegs.ToArray
    End Function

    ''' <summary>
    ''' One round hole of a pattern's seed: start (on the rim), end and centre in model metres, the
    ''' diameter in millimetres, and the sketch it is drawn in.
    ''' </summary>
    Private Class SeedHole
        Public Sketch As Sketch
        Public StartPt(2) As Double
        Public EndPt(2) As Double
        Public CenterPt(2) As Double
        Public Diameter As Double
    End Class

    ''' <summary>
    ''' The hole features a pattern repeats: its Cut, HoleWzd and SketchHole parents, and the seeds
    ''' of a patterned pattern.
    ''' </summary>
    Private Function PatternSeedFeatures(ByVal objFeature As Feature) As List(Of Feature)
        Dim seeds As New List(Of Feature)
        Dim parents As Object = objFeature.GetParents
        If parents Is Nothing Then Return seeds
        For Each parent As Feature In parents
            Select Case parent.GetTypeName
                Case "Cut", "HoleWzd", "SketchHole"
                    seeds.Add(parent)
                Case "LPattern", "CirPattern", "SketchPattern", "CurvePattern", "TablePattern", "MirrorPattern"
                    seeds.AddRange(PatternSeedFeatures(parent))
            End Select
        Next
        Return seeds
    End Function

    ''' <summary>
    ''' Round holes of a seed feature: the points of a hole wizard feature, or the circles of the
    ''' sketch a cut is made from.
    ''' </summary>
    Private Function GetSeedHoles(ByVal seed As Feature) As List(Of SeedHole)
        Dim holes As New List(Of SeedHole)
        If seed.GetTypeName = "HoleWzd" Then
            Dim holeData As WizardHoleFeatureData2 = seed.GetDefinition
            Dim radius As Double = GetDiameterOfHoleWizard(holeData) / 2
            For Each swPoint As SketchPoint In holeData.GetSketchPoints
                holes.Add(NewSeedHole(swPoint.GetSketch, swPoint.X, swPoint.Y, swPoint.Z, radius))
            Next
        Else
            Dim swSketch As Sketch = CType(seed.GetParents()(0), Feature).GetSpecificFeature2
            For Each swSeg As SketchSegment In swSketch.GetSketchSegments
                If swSeg.GetType <> swSketchSegments_e.swSketchARC OrElse swSeg.ConstructionGeometry Then Continue For
                Dim swArc As SketchArc = CType(swSeg, SketchArc)
                If swArc.IsCircle <> 1 Then Continue For
                Dim c As SketchPoint = swArc.GetCenterPoint2
                holes.Add(NewSeedHole(swSketch, c.X, c.Y, c.Z, swArc.GetRadius))
            Next
        End If
        Return holes
    End Function

    ''' <summary>
    ''' x, y, z: the centre in sketch metres; the rim point is taken along the sketch's X axis.
    ''' </summary>
    Private Function NewSeedHole(ByVal swSketch As Sketch, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal radius As Double) As SeedHole
        Dim hole As New SeedHole With {.Sketch = swSketch, .Diameter = radius * 2000}
        Dim toModel As MathTransform = swSketch.ModelToSketchTransform.Inverse
        Dim swMathUtil As MathUtility = objSWApp.GetMathUtility
        Dim pts()() As Double = {hole.CenterPt, hole.StartPt, hole.EndPt}
        For i As Integer = 0 To 2
            Dim sketchPt() As Double = {x + If(i = 0, 0, radius), y, z}
            Dim modelPt As Object = CType(swMathUtil.CreatePoint(sketchPt), MathPoint).MultiplyTransform(toModel).ArrayData
            For k As Integer = 0 To 2
                pts(i)(k) = modelPt(k)
            Next
        Next
        Return hole
    End Function

    ''' <summary>
    ''' Instances of a pattern, the seed included (the first instance).
    ''' </summary>
    Private Function GetPatternInstanceCount(ByVal featData As Object) As Double
        If TypeOf featData Is LinearPatternFeatureData Then
            Return featData.D1TotalInstances * Math.Max(1, featData.D2TotalInstances)
        ElseIf TypeOf featData Is CircularPatternFeatureData Then
            Return featData.TotalInstances
        ElseIf TypeOf featData Is CurveDrivenPatternFeatureData Then
            Return featData.D1InstanceCount * Math.Max(1, featData.D2InstanceCount)
        ElseIf TypeOf featData Is SketchPatternFeatureData Then
            ' One instance per point of the driving sketch.
            Return CType(featData.Sketch, Sketch).GetSketchPointsCount2
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Transform of the coordinate system a table pattern is placed by (one of its parents), or
    ''' Nothing when it has none.
    ''' </summary>
    Private Function GetPatternCoordSysTransform(ByVal objFeature As Feature) As MathTransform
        For Each parent As Feature In objFeature.GetParents
            If parent.GetTypeName = "CoordSys" Then
                Return objSWModel.Extension.GetCoordinateSystemTransformByName(parent.Name)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' True for a slot hole wizard feature and for a pattern whose seed is one. SelObj may be any
    ''' selected object; only features are tested.
    ''' </summary>
    Private Function IsSeedSlotFeature(ByVal SelObj As Object) As Boolean
        Dim swFeature As Feature = TryCast(SelObj, Feature)
        If swFeature Is Nothing Then Return False
        Try
            If swFeature.GetTypeName = "HoleWzd" Then
                ' The slot range of GetLineSegmentsFromHoleWizard.
                Dim holeType As Integer = CType(swFeature.GetDefinition, WizardHoleFeatureData2).Type
                Return holeType >= 57 AndAlso holeType <= 79
            End If
            For Each seed As Feature In PatternSeedFeatures(swFeature)
                If IsSeedSlotFeature(seed) Then Return True
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Start, end and centre (plane millimetres) of the fillet arc or chamfer line among a face's
    ''' edges; the edges along the extrusion collapse to a point in the plane and are passed over.
    ''' </summary>
    Private Sub GetFilletOrChamferCenterAndEndPoints(ByRef swEdges As Object, ByRef startPt As Point, ByRef endPt As Point, ByRef centerPt As Point)
        Dim isArc As Boolean
        Dim radius As Double
        Dim anticlockwise As Boolean
        GetStartEndPtsFromEdges(swEdges, startPt, endPt, centerPt, isArc, radius, anticlockwise)
    End Sub

#End Region

End Class
