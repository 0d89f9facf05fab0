' Builds SolidWorks bodies for a board's copper layers and measures copper area and coverage on
' them. CreateBase extrudes the board outline for one layer. It then either intersects that with a
' given body or adds hole extrusions from pads, vias and holes. The layer helpers collect traces,
' pads, filled areas and vias for a layer, and GetSurfaceAreaOfLayer adds up their areas.
' GetPercentageCoverageOfBody and GetFaceZs read the planar faces of a finished body to find its
' coverage and its height range.
Imports System.Math
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports cwUDTDEF
Imports cwLanguage
Imports cwOPTDEF

Partial Public Class clsSWFunc

#Region "Body/Extrusion helpers"
    ''' <summary>
    ''' Returns the first body from the last AddExtrusionsToBody call, or Nothing if no extrusion
    ''' matched, and sets success to match. zHeight starts at zHeightOverride and goes to every
    ''' AddExtrusionsToBody call, so the caller gets back whatever those calls leave in it.
    ''' </summary>
    Private Function CreateBase(board As clsBoard, layerNo As Integer, offset As Double, ByRef success As Boolean,
                                createHoles As Boolean, ByRef zHeight As Double, ByRef swModeler As Modeler, ByRef swMathUtility As MathUtility,
                                Optional baseToIntersect As Body2 = Nothing, Optional zHeightOverride As Double = 0, Optional zOffsetOverride As Double = 0) As Body2
        Dim errorcode As Integer
        ' The board outline's extrusions for this layer use the False, False flags, while every
        ' hole lookup below uses True, True.
        Dim extrusions() As clsExtrusion = GetExtrusionsByLayerNo(board.Shape.Extrusions, layerNo, False, False)
        Dim addedBase As Body2 = Nothing
        Dim swBodies() As Object = Nothing
        Dim addSuccess As Boolean
        Dim zOffset As Double = zOffsetOverride
        zHeight = zHeightOverride
        If Not extrusions Is Nothing Then
            swBodies = AddExtrusionsToBody(addedBase, extrusions, board.Xpos, board.Ypos, offset, True, True, addSuccess, zHeight, zOffset, Nothing, createHoles, swModeler, swMathUtility)
            ' With an intersect body, the method returns straight after intersecting, so the hole
            ' passes below never run. If the intersect gives no bodies, the first unintersected
            ' body is returned and success keeps its incoming value.
            If Not baseToIntersect Is Nothing And Not swBodies Is Nothing Then
                addedBase = swBodies(0)
                ' The layer base is intersected with baseToIntersect, and only the first resulting
                ' body is kept.
                swBodies = addedBase.Operations2(swBodyOperationType_e.SWBODYINTERSECT, baseToIntersect, errorcode)
                If Not swBodies Is Nothing Then
                    addedBase = swBodies(0)
                    success = Not addedBase Is Nothing
                End If
                Return addedBase
            End If
        End If

        If createHoles Then
            If Not board.Pads Is Nothing Then
                For Each pad As clsPad In board.Pads
                    If Not pad.IsFilteredOut Then
                        ' Top-side pads take their hole extrusions from the layer above (layerNo +
                        ' 1) and bottom-side pads from the layer below (layerNo - 1). Vias and
                        ' holes always use layerNo + 1.
                        If pad.OnTop Then
                            extrusions = GetExtrusionsByLayerNo(pad.Shape.Extrusions, layerNo + 1, True, True)
                        Else
                            extrusions = GetExtrusionsByLayerNo(pad.Shape.Extrusions, layerNo - 1, True, True)
                        End If
                        If Not extrusions Is Nothing Then
                            swBodies = AddExtrusionsToBody(addedBase, extrusions, pad.Xpos, pad.Ypos, offset, True, True, addSuccess, zHeight, zOffset, Nothing, createHoles, swModeler, swMathUtility)
                        End If
                    End If
                Next
            End If

            ' Via holes are cut only when the PADSCreateViaHoles option is on, even when
            ' createHoles is True.
            If Not board.Vias Is Nothing And clsOptions.Instance.PADSCreateViaHoles Then
                For Each via As clsVia In board.Vias
                    If Not via.IsFilteredOut Then
                        extrusions = GetExtrusionsByLayerNo(via.Shape.Extrusions, layerNo + 1, True, True)
                        If Not extrusions Is Nothing Then
                            swBodies = AddExtrusionsToBody(addedBase, extrusions, via.Xpos, via.Ypos, offset, True, True, addSuccess, zHeight, zOffset, Nothing, createHoles, swModeler, swMathUtility)
                        End If
                    End If
                Next
            End If
            If Not board.NonPlatedHoles Is Nothing Then
                For Each hole As clsHole In board.NonPlatedHoles
                    If Not hole.IsFilteredOut Then
                        extrusions = GetExtrusionsByLayerNo(hole.Shape.Extrusions, layerNo + 1, True, True)
                        If Not extrusions Is Nothing Then
                            swBodies = AddExtrusionsToBody(addedBase, extrusions, hole.Xpos, hole.Ypos, offset, True, True, addSuccess, zHeight, zOffset, Nothing, createHoles, swModeler, swMathUtility)
                        End If
                    End If
                Next
            End If
            If Not board.PlatedHoles Is Nothing Then
                For Each hole As clsHole In board.PlatedHoles
                    If Not hole.IsFilteredOut Then
                        extrusions = GetExtrusionsByLayerNo(hole.Shape.Extrusions, layerNo + 1, True, True)
                        If Not extrusions Is Nothing Then
                            swBodies = AddExtrusionsToBody(addedBase, extrusions, hole.Xpos, hole.Ypos, offset, True, True, addSuccess, zHeight, zOffset, Nothing, createHoles, swModeler, swMathUtility)
                        End If
                    End If
                Next
            End If
        End If

        ' Only the result of the last AddExtrusionsToBody call that ran is used here.
        If Not swBodies Is Nothing Then
            addedBase = swBodies(0)
        End If
        success = Not addedBase Is Nothing
        Return addedBase
    End Function
#End Region

#Region "Layer Funcs"
    ''' <summary>
    ''' Returns the pads stored on exactly this layer index, or Nothing if it has none.
    ''' </summary>
    Private Function GetPadsFromLayer2(Layers() As clsLayer, layerNo As Integer) As clsPad()
        Return Layers(layerNo).Pads
    End Function

    ''' <summary>
    ''' Merges the pads of the layers on either side of layerNo, so layerNo must be from 1 to
    ''' Layers.Length - 2. For example, 3 pads below and 2 above give a 5-element array with the
    ''' upper pads at indexes 3 and 4. The counts in nPads are assumed to match the array lengths.
    ''' </summary>
    Private Function GetPadsFromLayer(Layers() As clsLayer, layerNo As Integer) As clsPad()
        Dim pads() As clsPad = Layers(layerNo - 1).Pads

        If Not pads Is Nothing Then
            If Layers(layerNo + 1).nPads > 0 Then
                ' Array.Resize gives the local a new, longer array, so the lower layer's own Pads
                ' array stays unchanged.
                Array.Resize(pads, Layers(layerNo - 1).nPads + Layers(layerNo + 1).nPads)
                Array.Copy(Layers(layerNo + 1).Pads, 0, pads, Layers(layerNo - 1).nPads, Layers(layerNo + 1).nPads)
            End If
        Else
            ' With no pads below, the upper layer's own array is returned, not a copy, and it is
            ' Nothing if that layer has none.
            pads = Layers(layerNo + 1).Pads
        End If

        Return pads
    End Function

    Private Function GetFilledAreasFromLayer2(Layers() As clsLayer, layerNo As Integer) As clsFilledArea()
        Return Layers(layerNo).FilledAreas
    End Function

    ''' <summary>
    ''' Same merge of the layers below and above layerNo as GetPadsFromLayer, applied to filled
    ''' areas.
    ''' </summary>
    Private Function GetFilledAreasFromLayer(Layers() As clsLayer, layerNo As Integer) As clsFilledArea()
        Dim filledAreas() As clsFilledArea = Layers(layerNo - 1).FilledAreas

        If Not filledAreas Is Nothing Then
            If Layers(layerNo + 1).nFilledAreas > 0 Then
                Array.Resize(filledAreas, Layers(layerNo - 1).nFilledAreas + Layers(layerNo + 1).nFilledAreas)
                Array.Copy(Layers(layerNo + 1).FilledAreas, 0, filledAreas, Layers(layerNo - 1).nFilledAreas, Layers(layerNo + 1).nFilledAreas)
            End If
        Else
            filledAreas = Layers(layerNo + 1).FilledAreas
        End If

        Return filledAreas
    End Function

    Private Function GetTracesFromLayer2(Layers() As clsLayer, layerNo As Integer) As clsTrace()
        Return Layers(layerNo).Traces
    End Function

    ''' <summary>
    ''' Same merge of the layers below and above layerNo as GetPadsFromLayer, applied to traces.
    ''' </summary>
    Private Function GetTracesFromLayer(Layers() As clsLayer, layerNo As Integer) As clsTrace()
        Dim traces() As clsTrace = Layers(layerNo - 1).Traces

        If Not traces Is Nothing Then
            If Layers(layerNo + 1).nTraces > 0 Then
                Array.Resize(traces, Layers(layerNo - 1).nTraces + Layers(layerNo + 1).nTraces)
                Array.Copy(Layers(layerNo + 1).Traces, 0, traces, Layers(layerNo - 1).nTraces, Layers(layerNo + 1).nTraces)
            End If
        Else
            traces = Layers(layerNo + 1).Traces
        End If

        Return traces
    End Function

    ''' <summary>
    ''' Adds up the surface area of the vias that pass fully through the copper layer without ending
    ''' on it, each scaled by 0.000001.
    ''' </summary>
    Public Function GetSurfaceAreaOfVias(objECAD As clsUDTDEF, copperlayerNo As Integer) As Double
        Dim vias() As clsVia = Nothing
        Dim area As Double = 0

        vias = GetViasThruLayer(objECAD, copperlayerNo, True)

        If Not vias Is Nothing Then
            For Each via As clsVia In vias
                area += via.GetSurfaceArea * 0.000001
            Next
        End If

        Return area
    End Function

    ''' <summary>
    ''' Adds up copper area on a single layer. Trace and via areas are added directly, scaled by
    ''' 0.000001. Pads and filled areas are turned into trimmed sheet bodies at the layer's height
    ''' and measured through their mass properties.
    ''' </summary>
    Public Function GetSurfaceAreaOfLayer(objECAD As clsUDTDEF, copperlayerNo As Integer, ByRef swModeler As Modeler, ByRef swMathUtility As MathUtility) As Double
        Dim sheetBody As Body

        Dim Layers() As clsLayer
        Dim traces() As clsTrace
        Dim pads() As clsPad
        Dim areas() As clsFilledArea
        Dim vias() As clsVia

        Dim area As Double = 0
        Dim swSurface As Surface = Nothing
        Dim curves() As Curve

        Layers = objECAD.Layers

        traces = GetTracesFromLayer2(Layers, copperlayerNo)
        pads = GetPadsFromLayer2(Layers, copperlayerNo)
        areas = GetFilledAreasFromLayer2(Layers, copperlayerNo)
        ' Here the via range check is inclusive, so vias that start or end on this layer count
        ' too, unlike in GetSurfaceAreaOfVias.
        vias = GetViasThruLayer(objECAD, copperlayerNo, False)


        If Not traces Is Nothing Then
            For Each trace As clsTrace In traces
                area += trace.GetSurfaceArea(False) * 0.000001
            Next
        End If

        If Not vias Is Nothing Then
            For Each via As clsVia In vias
                area += via.GetSurfaceArea * 0.000001
            Next
        End If

        If Not pads Is Nothing Then
            For Each pad As clsPad In pads
                If Not pad.Shape.Extrusions Is Nothing Then
                    For Each extrusion As clsExtrusion In pad.Shape.Extrusions
                        ' GetTrimCurves is given the layer height and a flag that is True only for
                        ' layer 0. It yields both the boundary curves and the surface they trim.
                        curves = GetTrimCurves(extrusion, 0, 0, False, copperlayerNo = 0, 0, Nothing, swSurface, Layers(copperlayerNo).height, 0, swModeler, swMathUtility)
                        If Not swSurface Is Nothing And Not curves Is Nothing Then
                            sheetBody = swSurface.CreateTrimmedSheet4(curves, False)
                            If Not sheetBody Is Nothing Then
                                ' Boss extrusions add element 3 of the sheet's mass-property array
                                ' and any other extrude type subtracts it. For example, a 4 boss
                                ' sheet with a 1 cut gives 3.
                                If extrusion.ExtrudeType = clsExtrusion.enmExtrudeType.etBos Then
                                    area += sheetBody.GetMassProperties(0.001)(3)
                                Else
                                    area -= sheetBody.GetMassProperties(0.001)(3)
                                End If
                            End If
                            ' The surface is cleared after each sheet, so the next extrusion's
                            ' check depends only on what GetTrimCurves produces for it.
                            swSurface = Nothing
                        End If
                    Next
                End If
            Next
        End If

        If Not areas Is Nothing Then
            For Each filledArea As clsFilledArea In areas
                If Not filledArea.Shape.Extrusions Is Nothing Then
                    For Each extrusion As clsExtrusion In filledArea.Shape.Extrusions
                        curves = GetTrimCurves(extrusion, 0, 0, False, copperlayerNo = 0, 0, Nothing, swSurface, Layers(copperlayerNo).height, 0, swModeler, swMathUtility)
                        If Not swSurface Is Nothing And Not curves Is Nothing Then
                            sheetBody = swSurface.CreateTrimmedSheet4(curves, False)
                            If Not sheetBody Is Nothing Then
                                If extrusion.ExtrudeType = clsExtrusion.enmExtrudeType.etBos Then
                                    area += sheetBody.GetMassProperties(0.001)(3)
                                Else
                                    area -= sheetBody.GetMassProperties(0.001)(3)
                                End If
                            End If
                            swSurface = Nothing
                        End If
                    Next
                End If
            Next
        End If

        Return area
    End Function

    ''' <summary>
    ''' Only the first board's vias are checked, and each via's layer span comes from its first
    ''' extrusion's zMinLayer and zMaxLayer. For a via spanning layers 0 to 3 at layerNo 3, the
    ''' inclusive test selects it and the onlyInside test does not. The result is Nothing when no
    ''' via matches.
    ''' </summary>
    Private Function GetViasThruLayer(objECAD As clsUDTDEF, layerNo As Integer, onlyInside As Boolean) As clsVia()
        Dim vias() As clsVia = Nothing
        Dim count As Integer = 0

        If Not objECAD.Boards(0).Vias Is Nothing Then
            For Each via As clsVia In objECAD.Boards(0).Vias
                If onlyInside Then
                    If via.Shape.Extrusions(0).zMinLayer < layerNo And via.Shape.Extrusions(0).zMaxLayer > layerNo Then
                        ' The array grows by one element for each match.
                        Array.Resize(vias, count + 1)
                        vias(count) = via
                        count += 1
                    End If
                ElseIf via.Shape.Extrusions(0).zMinLayer <= layerNo And via.Shape.Extrusions(0).zMaxLayer >= layerNo Then
                    Array.Resize(vias, count + 1)
                    vias(count) = via
                    count += 1
                End If
            Next
        End If

        Return vias
    End Function

#End Region

#Region "Surface Area Of Layer"
    ''' <summary>
    ''' Returns the coverage percentage from the planar faces at the base's bottom (zPos) and top
    ''' (zPos + baseHeight). Example: bottom 100, top 80 and viaArea 5 give (100 - 80 + 5) / 100 *
    ''' 100 = 25. It returns 0 if either level has no face or if an exception is raised.
    ''' </summary>
    Private Function GetPercentageCoverageOfBody(body As Body, zPos As Double, baseHeight As Double, orientation As Byte, viaArea As Double) As Double
        Dim zIndex As Integer
        Dim normal As Double()
        Dim bottomFace As Face2 = Nothing
        Dim topFace As Face2 = Nothing
        Dim surface As Surface = Nothing
        Dim bottomArea As Double = 0
        Dim topArea As Double = 0

        Try
            normal = GetNormalFromOrientation(orientation)

            ' PlaneParams holds the normal in elements 0 to 2 and a root point in elements 3 to 5.
            ' Orientation 1 reads the root point's Z, orientation 2 its Y, and any other value its
            ' X.
            Select Case orientation
                Case 1
                    zIndex = 5
                Case 2
                    zIndex = 4
                Case Else
                    zIndex = 3
            End Select

            Dim face As Face2 = body.GetFirstFace

            While Not face Is Nothing
                surface = face.GetSurface
                If Not surface Is Nothing Then
                    Dim planeParams As Object = surface.PlaneParams

                    ' A face counts when its normal matches the orientation normal exactly in
                    ' either direction, so faces pointing up and down both qualify.
                    If (planeParams(0) = -normal(0) And planeParams(1) = -normal(1) And planeParams(2) = -normal(2)) _
                        Or (planeParams(0) = normal(0) And planeParams(1) = normal(1) And planeParams(2) = normal(2)) Then
                        ' Heights are rounded to six decimals before comparing, so tiny
                        ' floating-point differences still match. All faces at the same level add
                        ' to that level's area.
                        If Math.Round(planeParams(zIndex), 6) = Math.Round(zPos, 6) Then
                            bottomFace = face
                            bottomArea += face.GetArea
                        ElseIf Math.Round(planeParams(zIndex), 6) = Math.Round(zPos + baseHeight, 6) Then
                            topArea += face.GetArea
                            topFace = face
                        End If
                    End If
                End If

                face = face.GetNextFace

            End While

            If Not bottomFace Is Nothing And Not topFace Is Nothing Then
                ' The larger of the two areas is always the denominator, so the result does not
                ' depend on which side carries more copper.
                If bottomArea > topArea Then
                    Return ((bottomArea - topArea + viaArea) / bottomArea) * 100
                Else
                    Return ((topArea - bottomArea + viaArea) / topArea) * 100
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' The lowest and highest of the parallel faces give zMin and zMax. With only one such face both
    ''' are its height.
    ''' </summary>
    Private Sub GetFaceZs(body As Body2, ByRef zMin As Double, ByRef zMax As Double, orientation As Byte)
        Dim faceFound As Boolean
        Dim temp As Double
        Dim faces As Object
        Dim normal As Double() = GetNormalFromOrientation(orientation)
        Dim zIndex As Integer

        zMin = 0
        zMax = 0

        ' Picks the root-point coordinate along the orientation axis, using the same mapping as
        ' GetPercentageCoverageOfBody.
        Select Case orientation
            Case 1
                zIndex = 5
            Case 2
                zIndex = 4
            Case Else
                zIndex = 3
        End Select

        If Not body Is Nothing Then
            faces = body.GetFaces

            If Not faces Is Nothing Then
                For Each f As Face2 In faces
                    Dim planeParams As Object = CType(f.GetSurface, Surface).PlaneParams

                    ' Only faces parallel to the orientation plane are used, with exact equality
                    ' on the normal in either direction.
                    If (planeParams(0) = -normal(0) And planeParams(1) = -normal(1) And planeParams(2) = -normal(2)) _
                            Or (planeParams(0) = normal(0) And planeParams(1) = normal(1) And planeParams(2) = normal(2)) Then
                        ' The first parallel face sets both zMin and zMax, and each later face can
                        ' only widen that range.
                        If Not faceFound Then
                            zMin = planeParams(zIndex)
                            zMax = zMin
                            faceFound = True
                        ElseIf planeParams(zIndex) < zMin Then
                            zMin = planeParams(zIndex)
                        ElseIf planeParams(zIndex) > zMax Then
                            zMax = planeParams(zIndex)
                        End If
                    End If
                Next
            End If
        End If

        ' After this swap, zMin is never above zMax.
        If zMin > zMax Then
            temp = zMin
            zMin = zMax
            zMax = temp
        End If
    End Sub

#End Region

End Class
