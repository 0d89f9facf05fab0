' Turns hole-like features of a SolidWorks part or component into clsBaseComponent records made of
' circular or sketch-derived line segments, used for name generation. GetGeometryForNameGeneration
' walks the feature tree and renames features through the supplied dictionary. It then sends hole
' wizard, pattern and cut, sketch-hole or profile features to the segment builders.
' GetLineSegmentsFromHoleWizard makes one full-circle segment per hole sketch point, with a
' diameter chosen by GetDiameterOfHoleWizard, and hands slot types to GetLineSegmentsFromSlots.
' GetLineSegmentsfromSketchBlocks does the same for arcs inside sketch block instances, and every
' segment carries global center coordinates and a 3D highlight point.
Imports cwDatabase
Imports cwUDTDEF
Imports swCADFunc.clsSWFunc
Imports swCADFunc.clsSWFunc.clsCADDoc
Imports cwPropertiesCtl

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools

Partial Public Class clsSWFunc




#Region ""

#End Region



#Region " SW Functions"

    ''' <summary>
    ''' Builds one full-circle segment for each arc in a sketch block's definition. Arc data is read
    ''' from a flat array in 16-value strides indexed by j. Values 6-8 are used as the start point,
    ''' 9-11 as the end point and 12-14 as the center. Each point is mapped from block space into
    ''' sketch space with BlockToSketchTransform before any further conversion.
    ''' </summary>
    Private Function GetLineSegmentsfromSketchBlocks(ByRef objSketchBlockInstance As SketchBlockInstance, ByRef objComponent As Component2, ByVal InAssy As Boolean) As clsLineSegment()


        Dim lineseg() As clsLineSegment
        Dim n As Integer

        Dim sbStartPtn As Double() = New Double(2) {}
        Dim sbEndPtn As Double() = New Double(2) {}
        Dim sbcentrPtn As Double() = New Double(2) {}
        Dim sbStartPtnx, sbStartPtny, sbEndPtnx, sbEndPtny, sbCentX, sbCentY As Double
        Dim arrArcs As Object
        Dim objMathUtil As MathUtility
        Dim objMathPoint As MathPoint
        Dim objMathTransform As MathTransform
        Dim i As Integer = 0
        Dim j As Integer = 0


        Dim objSketch As Sketch

        Dim arrSketchPointCoord As Double() = New Double(2) {}

        ' n is 0 here, so the array starts with one slot. When the definition has no arcs, the
        ' returned array still has that one element, left as Nothing.
        ReDim lineseg(n)
        objMathUtil = CType(objSWApp.GetMathUtility, MathUtility)
        With objSketchBlockInstance.Definition

            arrArcs = .GetArcs
            Dim numArcs As Integer
            numArcs = .GetArcCount
            objMathTransform = objSketchBlockInstance.BlockToSketchTransform
            objSketch = objSketchBlockInstance.GetSketch
            For i = 0 To numArcs - 1 Step 1
                sbStartPtn(0) = (arrArcs(j + 6))
                sbStartPtn(1) = (arrArcs(j + 7))
                sbStartPtn(2) = (arrArcs(j + 8))
                objMathPoint = objMathUtil.CreatePoint(sbStartPtn)
                objMathPoint = objMathPoint.MultiplyTransform(objMathTransform)
                sbStartPtnx = objMathPoint.ArrayData(0)
                sbStartPtny = objMathPoint.ArrayData(1)

                ' The highlight point is seeded from the transformed start point, so it lies on
                ' the arc's edge rather than at its center.
                arrSketchPointCoord(0) = objMathPoint.ArrayData(0)
                arrSketchPointCoord(1) = objMathPoint.ArrayData(1)
                arrSketchPointCoord(2) = objMathPoint.ArrayData(2)

                sbEndPtn(0) = arrArcs(j + 9)
                sbEndPtn(1) = arrArcs(j + 10)
                sbEndPtn(2) = arrArcs(j + 11)
                objMathPoint = objMathUtil.CreatePoint(sbEndPtn)
                objMathPoint = objMathPoint.MultiplyTransform(objMathTransform)
                sbEndPtnx = objMathPoint.ArrayData(0)
                sbEndPtny = objMathPoint.ArrayData(1)

                sbcentrPtn(0) = arrArcs(j + 12)
                sbcentrPtn(1) = arrArcs(j + 13)
                sbcentrPtn(2) = arrArcs(j + 14)
                objMathPoint = objMathUtil.CreatePoint(sbcentrPtn)
                objMathPoint = objMathPoint.MultiplyTransform(objMathTransform)
                sbCentX = objMathPoint.ArrayData(0)
                sbCentY = objMathPoint.ArrayData(1)
                Call GetHighLightPoint(objSketch, arrSketchPointCoord(0), arrSketchPointCoord(1), arrSketchPointCoord(2), arrSketchPointCoord)
                Call ConvertTo3DPlanePoint(arrSketchPointCoord)

                ' Start and center are passed with z 0, matching how the hole wizard path converts
                ' its center point.
                Call SketchtoGlobalCoords(InAssy, objComponent, objSketch, sbStartPtnx, sbStartPtny, 0)
                Call SketchtoGlobalCoords(InAssy, objComponent, objSketch, sbEndPtnx, sbEndPtny, 0)
                Call SketchtoGlobalCoords(InAssy, objComponent, objSketch, sbCentX, sbCentY, 0)

                Dim objLineSegment As New clsLineSegment

                ReDim Preserve lineseg(0 To n)

                lineseg(n) = objLineSegment

                objLineSegment.x1 = sbCentX
                objLineSegment.y1 = sbCentY
                Dim objStartPt As New clsSWFunc.Point(sbStartPtnx, sbStartPtny)
                Dim objcenterPt As New clsSWFunc.Point(sbCentX, sbCentY)
                ' The diameter is twice the start-to-center distance, in whatever units these
                ' coordinates hold. Unlike the hole wizard path, it is not multiplied by 1000 or
                ' rounded. For example, start (0.013, 0.004) and center (0.010, 0.000) are 0.005
                ' apart, which gives a diameter of 0.01.
                objLineSegment.Diameter = objStartPt.GetDistance(objcenterPt) * 2
                objLineSegment.highlightX = arrSketchPointCoord(0)
                objLineSegment.highlightY = arrSketchPointCoord(1)
                objLineSegment.highlightZ = arrSketchPointCoord(2)
                ' x2 and y2 are zeroed and IncludeAngle is set to 360, so the segment describes a
                ' full circle by its center and diameter alone.
                objLineSegment.x2 = 0
                objLineSegment.y2 = 0
                objLineSegment.IncludeAngle = 360
                objLineSegment.segType = clsLineSegment.enumsegType.HoleWizardSegment
                n += 1
                ' Moves j to the next arc's 16-value record in arrArcs.
                j += 16
            Next i
            Return lineseg

        End With

    End Function

    ''' <summary>
    ''' Returns one circular segment for each sketch point that places the hole wizard feature. For
    ''' slot types it hands the whole job to GetLineSegmentsFromSlots, which also receives
    ''' slotDirection by reference for the caller.
    ''' </summary>
    Private Function GetLineSegmentsFromHoleWizard(ByRef objFeature As Feature, ByRef objComponent As Component2, ByVal InAssy As Boolean, ByRef slotDirection As Boolean) As clsLineSegment()
        Dim objholeWizard As WizardHoleFeatureData2
        Dim CenterX, CentreY As Double
        Dim ObjsketchPoint As SketchPoint
        Dim lineseg() As clsLineSegment = Nothing

        Dim ObjSketch As Sketch
        Dim DiameterDecimals As Integer = 8

        Dim varSketchPoints As Object
        Dim highlightPt(2) As Double
        Dim isSlot As Boolean = False


        objholeWizard = objFeature.GetDefinition
        Select Case objholeWizard.Type
            ' Type values 57 through 79 are the ones treated as slots here. The same range selects
            ' ThruHoleDiameter in GetDiameterOfHoleWizard, but that branch is never reached from
            ' this method.
            Case 57 To 79
                isSlot = True
        End Select

        If isSlot = True Then
            lineseg = GetLineSegmentsFromSlots(objFeature, slotDirection)
            Return lineseg
        End If

        Dim iPoint As Integer = 0

        ' As in the block path, when there are no sketch points the returned array holds one
        ' Nothing element.
        ReDim lineseg(iPoint)

        With objholeWizard
            Dim numPoints As Double = .GetSketchPointCount
            varSketchPoints = .GetSketchPoints
            For Each ObjsketchPoint In varSketchPoints

                ObjSketch = ObjsketchPoint.GetSketch
                CenterX = ObjsketchPoint.X
                CentreY = ObjsketchPoint.Y

                Dim objlinesegment As New clsLineSegment

                ReDim Preserve lineseg(0 To iPoint)

                lineseg(iPoint) = objlinesegment

                ' The diameter depends only on the feature definition, so every point of one
                ' feature gets the same value.
                Dim dblDiameter As Double = GetDiameterOfHoleWizard(objholeWizard)

                objlinesegment.x1 = ObjsketchPoint.X
                objlinesegment.y1 = ObjsketchPoint.Y

                ' The highlight is taken at the hole center on the sketch plane (z 0), using the
                ' raw sketch X and Y before x1 and y1 are converted.
                Call GetHighLightPoint(ObjSketch, ObjsketchPoint.X, ObjsketchPoint.Y, 0, highlightPt)
                Call ConvertTo3DPlanePoint(highlightPt)
                'Convert to 3d
                objlinesegment.highlightX = highlightPt(0)
                objlinesegment.highlightY = highlightPt(1)
                objlinesegment.highlightZ = highlightPt(2)
                'Convert into MM

                dblDiameter = dblDiameter * 1000


                ' The diameter is scaled by 1000 and rounded to 8 decimals. For example, 0.0055
                ' becomes 5.5.
                objlinesegment.Diameter = Math.Round(dblDiameter, DiameterDecimals)
                objlinesegment.x2 = 0
                objlinesegment.y2 = 0

                objlinesegment.IncludeAngle = 360
                objlinesegment.segType = clsLineSegment.enumsegType.HoleWizardSegment

                ' Conversion to global coordinates comes last, after the highlight and diameter
                ' are set, using the InAssy flag and component passed in by the caller.
                Call SketchtoGlobalCoords(InAssy, objComponent, ObjSketch, objlinesegment.x1, objlinesegment.y1, 0)

                iPoint += 1
            Next
            Return lineseg
        End With

    End Function

    ''' <summary>
    ''' Chooses which diameter property describes the hole for each range of Type values. It uses
    ''' Diameter for 0-9, CounterBoreDiameter for 14-21, and ThruHoleDiameter for 29-30 and 57-79.
    ''' It uses TapDrillDiameter for 46-47. For 22-28 it uses NearCounterSinkDiameter, falling back
    ''' to ThruHoleDiameter when that is 0. Any other Type falls through the Select, and the
    ''' function returns the Double default of 0.
    ''' </summary>
    Private Function GetDiameterOfHoleWizard(ByRef objHoleWizard As WizardHoleFeatureData2) As Double

        Select Case objHoleWizard.Type
            Case 0 To 9
                Return objHoleWizard.Diameter()
            Case 14 To 21
                Return objHoleWizard.CounterBoreDiameter()
            Case 22 To 28
                Dim CsinkDiameter As Double
                CsinkDiameter = objHoleWizard.NearCounterSinkDiameter
                If CsinkDiameter = 0 Then
                    CsinkDiameter = objHoleWizard.ThruHoleDiameter
                End If
                Return CsinkDiameter
            Case 29 To 30
                Return objHoleWizard.ThruHoleDiameter
            Case 46 To 47
                Return objHoleWizard.TapDrillDiameter
            Case 57 To 79
                Return objHoleWizard.ThruHoleDiameter
        End Select

    End Function

    ''' <summary>
    ''' Returns one clsBaseComponent per accepted feature in tree order, or Nothing when none is
    ''' accepted. ObjDictionary maps feature names to replacement names. The replaced name is both
    ''' stored as Name and passed to FeatureTypeFromName, so the dictionary decides which features
    ''' are included.
    ''' </summary>
    Private Function GetGeometryForNameGeneration(ByRef objCurrentComponent As Component2, _
                                                  ByRef ObjDictionary As Dictionary(Of String, String)) As clsBaseComponent()


        Dim n As Integer
        Dim objGeometries() As clsBaseComponent
        Dim strid As String
        Dim objSketchSegs() As clsLineSegment = Nothing
        Dim objcomponenttype As clsBaseComponent.ComponentType
        Dim objSketch As Sketch
        Dim objFeature As Feature
        Dim varSketchBlocks As Object
        Dim i As Long
        Dim objBlockSegs() As clsLineSegment = Nothing
        Dim m As Integer
        Dim objSketchFeature As Feature
        Dim objSketchSegmentSketch() As clsLineSegment = Nothing
        Dim intNewSize As Integer
        Dim swModelDoc As ModelDoc2

        Try
            ' With no component, the active document is used; otherwise the component's own model
            ' document is used.
            If Not (objCurrentComponent Is Nothing) Then
                swModelDoc = CType(objCurrentComponent.GetModelDoc2, ModelDoc2)
            Else
                swModelDoc = GetActiveModelDoc2()
            End If

            objFeature = CType(swModelDoc.FirstFeature(), Feature)
            strid = swModelDoc.GetTitle
            If strid.Contains("/") Then
                Call StripSuffix(strid, "/", strid)
            End If

            Do While Not objFeature Is Nothing
                objFeature.GetTypeName()
                Dim strname As String = objFeature.Name
                ' Suppressed features are skipped entirely, including the dictionary lookup.
                If Not objFeature.IsSuppressed() Then
                    If ObjDictionary.ContainsKey(strname) = True Then
                        Dim tempName As String = ""
                        ObjDictionary.TryGetValue(strname, tempName)
                        strname = tempName
                    End If

                    Select Case objFeature.GetTypeName
                        Case "HoleWzd"

                            If FeatureTypeFromName(strname) <> clsBaseComponent.ComponentType.None Then
                                Dim slotdirection As Boolean = False

                                objcomponenttype = FeatureTypeFromName(strname)

                                ' The slot is allocated before the segments are fetched. If the
                                ' builder returns Nothing, n is not advanced, so the next accepted
                                ' feature reuses this index with a fresh clsBaseComponent.
                                ReDim Preserve objGeometries(0 To n)

                                objGeometries(n) = New clsBaseComponent

                                objGeometries(n).Type = objcomponenttype
                                objGeometries(n).Shape.Source = clsBaseGeometry.SourceType.Model
                                Dim holewizard As WizardHoleFeatureData2 = CType(objFeature.GetDefinition, WizardHoleFeatureData2)

                                objSketchSegs = GetLineSegmentsFromHoleWizard(objFeature, objCurrentComponent, isAssy, slotdirection)
                                If objSketchSegs Is Nothing Then
                                    Exit Select
                                End If

                                objGeometries(n).Shape.AddAndSortLineSegments(objSketchSegs, slotdirection, False)
                                objGeometries(n).Name = strname
                                n += 1
                            End If

                        Case "LPattern",
                            "CirPattern",
                            "SketchPattern",
                            "CurvePattern",
                            "TablePattern",
                            "MirrorPattern"

                            If FeatureTypeFromName(strname) <> clsBaseComponent.ComponentType.None Then

                                objcomponenttype = FeatureTypeFromName(strname)

                                '--this condition is for the pattern of holewizard.
                                Dim slotdirection As Boolean = False

                                ReDim Preserve objGeometries(0 To n)

                                objGeometries(n) = New clsBaseComponent

                                objGeometries(n).Type = objcomponenttype
                                objGeometries(n).Shape.Source = clsBaseGeometry.SourceType.Model

                                ' The geometry array built so far is passed to the pattern builder
                                ' together with the feature. slotdirection starts as False and is
                                ' passed by reference so the builder can set it.
                                objSketchSegs = GetLineSegmentsFromPatterns(objGeometries, objFeature, objCurrentComponent, isAssy, slotdirection)
                                If objSketchSegs Is Nothing Then
                                    Exit Select
                                End If

                                objGeometries(n).Shape.AddAndSortLineSegments(objSketchSegs, slotdirection, False)
                                objGeometries(n).Name = strname
                                n += 1
                            End If

                            Exit Select

                        Case "Cut",
                            "SketchHole",
                            "ProfileFeature"

                            '--do not let sketchhole for linear length if it is slot or any other hole pattern.
                            If FeatureTypeFromName(strname) <> clsBaseComponent.ComponentType.None Then
                                objcomponenttype = FeatureTypeFromName(strname)

                                ' For Cut and SketchHole, the first parent is taken as the driving
                                ' sketch. A ProfileFeature supplies its own sketch.
                                If objFeature.GetTypeName = "Cut" Or objFeature.GetTypeName = "SketchHole" Then
                                    objSketchFeature = objFeature.GetParents()(0)
                                    objSketch = objSketchFeature.GetSpecificFeature2

                                    ' If the parent sketch's raw name, which is not looked up in
                                    ' the dictionary, resolves to the same component type, the
                                    ' feature is skipped with feedback message 1417 naming both.
                                    ' This check runs before any slot is allocated, so no empty
                                    ' entry is left behind.
                                    If (FeatureTypeFromName(objSketchFeature.Name) = objcomponenttype) Then
                                        RaiseEvent SendFeedback(cwLanguage.clsLanguage.langStr(1417, objFeature.Name, objSketchFeature.Name), enumPictures.Err)
                                        Exit Select
                                    End If

                                Else
                                    objSketch = objFeature.GetSpecificFeature2
                                End If

                                ReDim Preserve objGeometries(0 To n)

                                objGeometries(n) = New clsBaseComponent

                                objGeometries(n).Type = objcomponenttype
                                objGeometries(n).Shape.Source = clsBaseGeometry.SourceType.Model

                                varSketchBlocks = objSketch.GetSketchBlockInstances

                                objSketchSegs = Nothing
                                m = 0

                                If Not IsNothing(varSketchBlocks) Then

                                    ' Block segments are joined using m as a running total. For
                                    ' example, a first block with 2 arcs gives m 2, offset 0 and
                                    ' size 2. A second block with 3 arcs gives m 5 and offset 2,
                                    ' so its segments land at indexes 2 to 4.
                                    For i = 0 To UBound(varSketchBlocks) Step 1
                                        Dim objSketchBlockInstance As SketchBlockInstance = Nothing
                                        objSketchBlockInstance = varSketchBlocks(i)
                                        objBlockSegs = GetLineSegmentsfromSketchBlocks(objSketchBlockInstance, objCurrentComponent, isAssy)
                                        m = m + objBlockSegs.Length
                                        Dim ArraySize As Integer = 0
                                        If Not IsNothing(objSketchSegs) Then
                                            ArraySize = (m - (objBlockSegs.Length))
                                        End If
                                        ReDim Preserve objSketchSegs(m - 1)
                                        objBlockSegs.CopyTo(objSketchSegs, ArraySize)
                                    Next i
                                End If


                                ' Both branches append the sketch's own segments after the block
                                ' segments. The Else branch also covers the case where no block
                                ' produced segments, starting at offset 0. And does not
                                ' short-circuit, so GetTypeName is called even when objSketchSegs
                                ' is Nothing.
                                If objSketchSegs IsNot Nothing And objFeature.GetTypeName = "Cut" Then
                                    objSketchSegmentSketch = GetLineSegmentsFromSketch(objSketch, objCurrentComponent, isAssy)
                                    If Not objSketchSegmentSketch Is Nothing Then

                                        Dim ArraySize As Integer = 0
                                        ArraySize = objSketchSegs.Length
                                        intNewSize = ArraySize + objSketchSegmentSketch.Length
                                        ReDim Preserve objSketchSegs(intNewSize - 1)
                                        objSketchSegmentSketch.CopyTo(objSketchSegs, ArraySize)
                                    End If
                                Else
                                    objSketchSegmentSketch = GetLineSegmentsFromSketch(objSketch, objCurrentComponent, isAssy)
                                    If Not objSketchSegmentSketch Is Nothing Then

                                        Dim ArraySize As Integer = 0
                                        If Not objSketchSegs Is Nothing Then
                                            ArraySize = objSketchSegs.Length
                                        End If
                                        intNewSize = ArraySize + objSketchSegmentSketch.Length
                                        ReDim Preserve objSketchSegs(intNewSize - 1)
                                        objSketchSegmentSketch.CopyTo(objSketchSegs, ArraySize)
                                    End If
                                End If

                                ' The combined array goes to AddAndSortLineSegments with both
                                ' flags False. It may be Nothing if neither the blocks nor the
                                ' sketch produced segments.
                                objGeometries(n).Shape.AddAndSortLineSegments(objSketchSegs, False, False)
                                ' Only this branch sets ID. It uses the title of objSWModel when
                                ' no component is given, and otherwise the component's path name.
                                If objCurrentComponent Is Nothing Then
                                    objGeometries(n).ID = objSWModel.GetTitle
                                Else
                                    objGeometries(n).ID = objCurrentComponent.GetPathName
                                End If
                                objGeometries(n).Name = strname
                                n += 1
                            End If
                            Exit Select


                    End Select
                End If

                ' Moves to the next feature in the tree; the loop ends when this returns Nothing.
                objFeature = objFeature.GetNextFeature()
            Loop

        Catch
        End Try

        ' Any exception is swallowed by the empty Catch. The caller then receives whatever
        ' geometries were collected before the failure, possibly including an allocated entry
        ' whose segments were never filled.
        Return objGeometries

    End Function

#End Region

End Class
