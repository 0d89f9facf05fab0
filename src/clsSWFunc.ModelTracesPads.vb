' Builds the copper of the first board as SolidWorks bodies, one copper layer per pass: traces,
' then pads, then filled areas, each grown onto a base sheet made by CreateBase and then turned
' into part features. A single layer index can walk the stack twice: a fill pass takes copper from
' the layer below each index, and a signal pass takes it from the layer above, with the index
' rewound and jumped inside the loop. When asOneFeature is set, pads and fills go straight into
' the traces body, and the result is intersected with a board-sized copper body before becoming
' one feature named after the layer. Otherwise each kind becomes TRACES, PADS or COPPERS features
' numbered by copper layer, which are coloured at the end of the pass. Progress and messages go
' through the two callbacks, and cancellation or failure is read from the revisions object between
' items.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Partial Public Class clsSWFunc

#Region "Board Thermal"

    ''' <summary>
    ''' Returns a build stage as an Integer: committed when there is no copper or every pass
    ''' finishes, cancelled as soon as a pad or fill loop sees it, or whatever non-committed stage
    ''' AddTracesToBody leaves. Rval, GVal and BVal are colour channels, and TVal is a transparency
    ''' scaled by 1000. OnlyTopAndBottom restricts geometry to indexes 1 and numLayers-2.
    ''' </summary>
    Public Function ModelTracesPads(ByVal objRevisions As cwUDTDEF.clsECADRevisions, _
    ByVal Rval As Integer, ByVal GVal As Integer, ByVal BVal As Integer, ByVal TVal As Integer, ByVal asOneFeature As Boolean, ByVal feedbackfunc As ShowFeedback, _
    ByVal progbarFunc As ProgressBarValue, _
    ByVal OnlyTopAndBottom As Boolean) As Integer

        Dim addSuccess As Boolean
        Dim objECAD As cwUDTDEF.clsUDTDEF = objRevisions.objECAD

        Dim aExtrusions() As cwUDTDEF.clsExtrusion

        Dim objTracesBody As SolidWorks.Interop.sldworks.Body2 = Nothing
        Dim objPadsBody As SolidWorks.Interop.sldworks.Body2 = Nothing
        Dim objCopperBody As SolidWorks.Interop.sldworks.Body2 = Nothing
        Dim objFillBody As SolidWorks.Interop.sldworks.Body2 = Nothing
        Dim dLayerStackHeight As Double = 0#
        Dim aTracesDef() As cwUDTDEF.clsTrace = Nothing
        Dim aPadsDef() As cwUDTDEF.clsPad = Nothing
        Dim aFillDef() As cwUDTDEF.clsFilledArea = Nothing
        Dim aCombinedBodies As Object = Nothing
        Dim selMgr As SolidWorks.Interop.sldworks.SelectionMgr
        selMgr = objSWModel.SelectionManager
        Dim bodyOpError As Integer = 0
        ' Starts as committed, and every pad and fill item overwrites it from GetBuildStage, so
        ' the value returned is the last stage read.
        Dim retValue As cwUDTDEF.clsECADRevisions.eBuildStage
        Dim pdoc As PartDoc = objSWModel

        Dim swmodel As ModelDoc2 = pdoc

        Dim RColor As Double = Rval / 255
        Dim GColor As Double = GVal / 255
        Dim BColor As Double = BVal / 255
        Dim MatProps As Object
        ' 500 gives 0.5; this value is passed as the transparency argument when features are
        ' coloured.
        Dim TBrightness As Double = TVal / 1000
        ' Packs red into the low byte, green into the next and blue above them: R=184, G=115, B=51
        ' gives 184 + 29440 + 3342336 = 3371960.
        Dim lColor As Long = Rval + GVal * 256 + BVal * 65536

        retValue = cwUDTDEF.clsECADRevisions.eBuildStage.committed

        Dim numLayers As Integer = objECAD.nLayers
        Dim dCuHeight As Double = 0.0
        Dim copperLayerNo As Integer
        Dim itemCount As Integer = 0
        Dim itemNo As Integer = 0
        Dim addedCount As Integer = 0
        Dim LastLayerFill As Integer
        Dim FirstLayerFill As Integer
        ' True while the fill pass runs; it is cleared when that pass ends or when a copper layer
        ' turns out to be empty.
        Dim acceptFill As Boolean = True

        Dim fillSheet As Body2 = Nothing

        Dim traceZHeight As Double
        Dim baseHeight As Double = 0.0
        Dim objCopperFill As Body = Nothing
        Dim vCopperLayerVolume As Double = 0
        Dim vCopperLayerZMin As Double = 0
        Dim vCopperLayerZMax As Double = 0

        ' Treats a board that reports no layers as one layer, so the loop runs once and the
        ' divisions below have a nonzero count.
        If numLayers = 0 Then numLayers = 1

        ' Calculate step increments by layer.  Each section of layer has a trace pattern and pad copper fill at that layer.
        Dim halfLayers As Integer = CInt(numLayers / 2)
        ' CInt rounds halves to even: 3 layers gives 1.5 → 2, so this is 1; 5 layers gives 2.5 →
        ' 2, so this is 3; 1 layer gives 0, so this is 1. It is never zero for one or more layers.
        Dim upperHalfLayers As Integer
        upperHalfLayers = numLayers - halfLayers
        ' Stride through the board outline's extrusions in the full build; for example, 6
        ' extrusions over 2 upper layers gives 3, so the passes read extrusions 0 and then 3.
        Dim layerStepIncrements As Integer = CInt(objECAD.Boards(0).Shape.Extrusions.Count / upperHalfLayers)
        Dim layerExtrusionIdx As Integer = 0

        ' Allows only one rewind of the index; whichever rewind runs first clears it.
        Dim dontExit As Boolean = True

        Dim swModeler As Modeler
        Dim swMathUtility As MathUtility
        swModeler = objSWApp.GetModeler
        swMathUtility = objSWApp.GetMathUtility
        Dim insertCopperAsSheet As Boolean = False
        ' Copper is modelled as sheets only when the option equals 0; the flag shapes the shared
        ' copper body and every pad or fill extrusion.
        insertCopperAsSheet = cwOPTDEF.clsOptions.Instance.ModelCopperFeaturesAs = 0

        ' The check uses And rather than AndAlso, so all four counts are read; the function
        ' returns before any geometry or material lookup.
        If objRevisions.objECAD.Boards(0).nTraces = 0 And _
           objRevisions.objECAD.Boards(0).nPads = 0 And _
           objRevisions.objECAD.Boards(0).nVias = 0 And _
           objRevisions.objECAD.Boards(0).nFilledAreas = 0 Then
            'No copper - skip
            Return cwUDTDEF.clsECADRevisions.eBuildStage.committed
        End If

        ' Reads the part's material values; the colouring calls reuse elements 3 to 6 and 8
        ' (ambient, diffuse, specular, shininess, emission), so only colour and transparency
        ' change.
        MatProps = swmodel.MaterialPropertyValues

        ' The body of the loop changes nLayerLoop, rewinding it to 1 or jumping it to
        ' FirstLayerFill, and Next then adds 1 to the changed value.
        For nLayerLoop As Integer = 0 To numLayers - 1
            ' Cleared each pass so every copper layer grows on its own new base sheet.
            objTracesBody = Nothing
            objFillBody = Nothing
            objPadsBody = Nothing
            ' The first time the loop passes index 1 with acceptFill still set, it switches to the
            ' signal pass. Unless only top and bottom are built on a board that isn't three
            ' layers, it rewinds to index 1. Index 1 is then built twice: once against the layer
            ' below it and once against the layer above it, which uses up the three-layer rewind below.
            If acceptFill And nLayerLoop > 1 Then
                acceptFill = False
                If OnlyTopAndBottom = False Or numLayers = 3 Then
                    nLayerLoop = 1 : dontExit = False
                End If
            End If
            If OnlyTopAndBottom Then
                If nLayerLoop < numLayers Then
                    If cwOPTDEF.clsOptions.Instance.ThermalSetBoardProperties Then
                        If objRevisions.objECAD.Layers(nLayerLoop).conductivePercentage = 0 Then

                            ' Built once, on layer 1, with whatever dCuHeight holds at that
                            ' moment, and then reused as the board reference for every layer's
                            ' percentage.
                            If objCopperFill Is Nothing Then
                                objCopperFill = CreateBase(objECAD.Boards(0), 1, dCuHeight, addSuccess, False, baseHeight, swModeler, swMathUtility, Nothing, 0.0, 0.0)
                            End If
                            ' Element 3 of GetMassProperties is the body volume.
                            vCopperLayerVolume = objCopperFill.GetMassProperties(0.01)(3)
                            If objRevisions.objECAD.Layers(nLayerLoop).type = cwUDTDEF.clsLayer.layerType.eSignal AndAlso (vCopperLayerVolume <> 0) Then
                                ' Area is volume divided by thickness: a volume of 0.00016 with
                                ' baseHeight 1.6 gives 0.00016 / 0.0016 = 0.1. A layer surface
                                ' area of 0.03 then stores "30". This runs only for signal layers
                                ' whose percentage is still 0.
                                Dim boardArea As Double = (vCopperLayerVolume / (baseHeight / 1000))
                                objRevisions.objECAD.Layers(nLayerLoop).conductivePercentage = System.Math.Round((GetSurfaceAreaOfLayer(objRevisions.objECAD, nLayerLoop, swModeler, swMathUtility) / boardArea) * 100, 2).ToString
                            End If
                        End If
                    End If
                    ' In this mode the acceptFill rewind is skipped for boards that are not three
                    ' layers, so a three-layer board gets its single rewind here, at index 2.
                    If numLayers = 3 And nLayerLoop = 2 And dontExit Then
                        dontExit = False
                        nLayerLoop = 1
                    End If
                    ' Percentages are computed for every index, but only indexes 1 and numLayers-2
                    ' go on to build copper: 4 layers builds 1 and 2, 6 layers builds 1 and 4.
                    If nLayerLoop <> 1 And nLayerLoop <> numLayers - 2 Then
                        Continue For
                    End If
                End If
            Else

                If numLayers = 3 And nLayerLoop = 2 And dontExit Then
                    dontExit = False
                    nLayerLoop = 1
                End If
            End If

            Dim CoreBoardHeight As Double = conductiveBaseHeight
            ' No outline extrusion for this index means there is nothing to place copper against.
            aExtrusions = GetExtrusionsByLayerNo(objECAD.Boards(0).Shape.Extrusions, nLayerLoop, False, False)
            If aExtrusions Is Nothing Then
                Continue For
            End If

            If OnlyTopAndBottom Then
                If nLayerLoop = 1 Then
                    ' Index 1 takes its fill range from the extrusion's bottom layer, and every
                    ' other index from its top layer, so both ends of the range are equal.
                    LastLayerFill = aExtrusions(0).zMinLayer
                    FirstLayerFill = aExtrusions(0).zMinLayer
                Else
                    LastLayerFill = aExtrusions(0).zMaxLayer
                    FirstLayerFill = aExtrusions(0).zMaxLayer
                End If

            Else

                ' After the rewind the signal pass walks the outline extrusions again from the
                ' first one.
                If nLayerLoop = 1 And layerExtrusionIdx > 0 Then
                    layerExtrusionIdx = 0
                End If
                LastLayerFill = objECAD.Boards(0).Shape.Extrusions(layerExtrusionIdx).zMinLayer
                FirstLayerFill = objECAD.Boards(0).Shape.Extrusions(layerExtrusionIdx).zMaxLayer
                layerExtrusionIdx = layerExtrusionIdx + layerStepIncrements
            End If

            ' no traces on fill layer (track with trace cut)
            If (FirstLayerFill > nLayerLoop) Then
                ' Indexes between the current one and FirstLayerFill are not visited; Next then
                ' moves on from FirstLayerFill.
                nLayerLoop = FirstLayerFill
            End If


            If acceptFill Then
                ' For example, zMax 1.6, zMin 0 and conductiveBaseHeight 0.035 give 0.8 - 0.035 =
                ' 0.765.
                dCuHeight = (aExtrusions(0).zMax - aExtrusions(0).zMin) / 2 - conductiveBaseHeight ' put centre of fill layer at center of core - conductive base
                ' The fill pass takes copper from the layer below; at index 0 there is none, so it
                ' uses layer 1.
                copperLayerNo = nLayerLoop - 1
                If copperLayerNo < 0 Then copperLayerNo = nLayerLoop + 1

            Else
                dCuHeight = (aExtrusions(0).zMax - aExtrusions(0).zMin) / 2 ' put centre of signal layer at center of core

                ' The signal pass takes copper from the layer above, and skips the index when that
                ' layer does not exist.
                copperLayerNo = nLayerLoop + 1
                If copperLayerNo >= objECAD.Layers.Length Then Continue For
            End If


            ' Message 1561 names the copper layer being processed.
            feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(1561, copperLayerNo.ToString), eFeedback.ePercentProgress)

            aTracesDef = GetTracesFromLayer2(objECAD.Layers, copperLayerNo)
            aPadsDef = GetPadsFromLayer2(objECAD.Layers, copperLayerNo)
            aFillDef = GetFilledAreasFromLayer2(objECAD.Layers, copperLayerNo)
            ' Clearing acceptFill here ends the fill pass early, and the rewind at the top of the
            ' loop then never runs.
            If (aTracesDef Is Nothing) And (aPadsDef Is Nothing) And (aFillDef Is Nothing) Then
                acceptFill = False
                Continue For
            End If
            'Create the base board 
            If objCopperBody Is Nothing Then

                If objECAD.nLayers > 1 Then
                    For Each ll As cwUDTDEF.clsLayer In objECAD.Layers
                        dLayerStackHeight = dLayerStackHeight + ll.height
                    Next
                Else
                    dLayerStackHeight = objECAD.Boards(0).Height
                End If
                ' Twice the stack height is passed; this body is used only by the intersection in
                ' the asOneFeature branch.
                objCopperBody = CreateBase(objECAD.Boards(0), nLayerLoop, 0#, addSuccess, insertCopperAsSheet, baseHeight, swModeler, swMathUtility, Nothing, dLayerStackHeight * 2, 0.0)

            End If


            'Add traces

            If Not (aTracesDef Is Nothing) Then
                If (objTracesBody Is Nothing) Then

                    If useTracesDecal = True Then
                        ' The fill pass uses the bottom decal; the signal pass applies the top
                        ' decal only at index numLayers-2.
                        If acceptFill Then
                            CreateTracesDecal(bottomTracesBMP, False)
                        Else
                            If (nLayerLoop = numLayers - 2) Then
                                CreateTracesDecal(topTracesBMP, True)
                            End If
                        End If
                    End If
                    ' The volume and face heights recorded here are the z-range used for the
                    ' coverage percentage at the end of the pass.
                    objTracesBody = CreateBase(objECAD.Boards(0), nLayerLoop, dCuHeight, addSuccess, True, baseHeight, swModeler, swMathUtility, Nothing, 0.0, 0.0)
                    If Not objTracesBody Is Nothing Then
                        vCopperLayerVolume = objTracesBody.GetMassProperties(0.001)(3)
                        GetFaceZs(objTracesBody, vCopperLayerZMin, vCopperLayerZMax, cwOPTDEF.clsOptions.Instance.Orientation)
                    End If

                    ' The TRACES features below are created from the bodies held here.
                    aCombinedBodies = New Body2() {objTracesBody}
                    If Not addSuccess Then feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(1543), eFeedback.ePercentProgress)

                End If
                ' Without a base body the layer's copper cannot be built.
                If objTracesBody Is Nothing Then Continue For
                ' Copper is offset by -dCuHeight; any stage other than committed afterwards ends
                ' the whole build at once.
                objTracesBody = AddTracesToBody(objRevisions, objTracesBody, aTracesDef, FirstLayerFill, LastLayerFill, -dCuHeight, retValue, feedbackfunc, progbarFunc, OnlyTopAndBottom, traceZHeight, copperLayerNo, swModeler, swMathUtility)
                If retValue <> cwUDTDEF.clsECADRevisions.eBuildStage.committed Then Return retValue

                If aCombinedBodies Is Nothing Then Continue For
                If Not asOneFeature Then
                    For Each objTB As Body2 In aCombinedBodies
                        pdoc.CreateFeatureFromBody3(objTB, True, swCreateFeatureBodyOpts_e.swCreateFeatureBodySimplify).Name = "TRACES" & copperLayerNo.ToString
                    Next
                End If
            End If

            'Add pads
            If Not (aPadsDef Is Nothing) Then
                ' Pads on a layer without traces still need a base sheet, built the same way as
                ' for traces.
                If (objTracesBody Is Nothing) Then
                    objTracesBody = CreateBase(objECAD.Boards(0), nLayerLoop, dCuHeight, addSuccess, True, baseHeight, swModeler, swMathUtility, Nothing, 0.0, 0.0)
                    If Not objTracesBody Is Nothing Then
                        vCopperLayerVolume = objTracesBody.GetMassProperties(0.001)(3)
                        GetFaceZs(objTracesBody, vCopperLayerZMin, vCopperLayerZMax, cwOPTDEF.clsOptions.Instance.Orientation)
                    End If
                    aCombinedBodies = New Body2() {objTracesBody}
                    If Not addSuccess Then feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(1543), eFeedback.ePercentProgress)
                End If
                addedCount = 0
                itemNo = 0
                itemCount = aPadsDef.Length
                feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(4, CStr(itemCount), False), eFeedback.ePercentProgress)

                ' With asOneFeature the pads are added into the traces body itself; otherwise a
                ' copy is used, which leaves the traces body unchanged.
                If asOneFeature Then
                    objPadsBody = objTracesBody
                ElseIf Not objTracesBody Is Nothing Then

                    objPadsBody = objTracesBody.Copy
                End If

                If Not (objPadsBody Is Nothing) Then

                    ' Only bodies made from this layer's pads become PADS features.
                    aCombinedBodies = Nothing
                    For Each padDef As cwUDTDEF.clsPad In aPadsDef
                        ' Filtered pads still advance the count so the progress bar reaches
                        ' itemCount.
                        If padDef.IsFilteredOut Then
                            itemNo = itemNo + 1
                            Continue For
                        End If
                        ' The stage is read before each pad, so a cancel or failure stops the
                        ' layer mid-way and the Select below reports it.
                        retValue = GetBuildStage(objRevisions)
                        If retValue <> cwUDTDEF.clsECADRevisions.eBuildStage.committed Then Exit For

                        aExtrusions = GetExtrusionsByLayerNo(padDef.Shape.Extrusions, copperLayerNo, True, False)
                        If Not aExtrusions Is Nothing Then
                            'if combining bodies 
                            aCombinedBodies = AddExtrusionsToBody(objPadsBody, aExtrusions, padDef.Xpos, padDef.Ypos, -dCuHeight, False, copperLayerNo <> 0, addSuccess, 0.0, 0.0, fillSheet, insertCopperAsSheet, swModeler, swMathUtility)
                            If Not fillSheet Is Nothing Then
                                ' That sheet becomes its own feature, named from the layer name,
                                ' an underscore and the pad name.
                                CreateFeatureFromBody(swmodel, fillSheet, objECAD.Layers(copperLayerNo).name & "_" & padDef.Name, MatProps, lColor, TBrightness, insertCopperAsSheet)
                            End If
                            If Not addSuccess Then
                                feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(1545, itemNo.ToString, padDef.Name), eFeedback.ePercentProgress)
                            Else
                                addedCount = addedCount + 1
                            End If
                        Else
                            ' Pads that have no extrusion on this copper layer still count as
                            ' added.
                            addedCount = addedCount + 1
                        End If
                        itemNo = itemNo + 1
                        progbarFunc.Invoke(itemNo, itemCount)
                    Next


                    ' On failure the stored stage is reset to committed and the build carries on
                    ' to fills and later layers; only cancellation returns here.
                    Select Case retValue
                        Case cwUDTDEF.clsECADRevisions.eBuildStage.committed
                            feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(49, addedCount.ToString, False), eFeedback.eTickered)
                        Case cwUDTDEF.clsECADRevisions.eBuildStage.failed
                            feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(53, False), eFeedback.ePercentProgress)
                            objRevisions.BuildStage = cwUDTDEF.clsECADRevisions.eBuildStage.committed
                        Case cwUDTDEF.clsECADRevisions.eBuildStage.cancelled
                            feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(39, False), eFeedback.ePercentProgress)
                            Return retValue
                    End Select

                    If Not (aCombinedBodies Is Nothing) Then
                        If Not asOneFeature Then
                            For Each objPB As Body2 In aCombinedBodies
                                ' Every body from the last pad call is named PADS plus the copper
                                ' layer number.
                                pdoc.CreateFeatureFromBody3(objPB, True, swCreateFeatureBodyOpts_e.swCreateFeatureBodySimplify).Name = "PADS" & copperLayerNo.ToString
                            Next
                        End If
                    End If
                End If
            End If

            If Not (aFillDef Is Nothing) Then

                ' A layer with only filled areas still gets a base sheet.
                If objTracesBody Is Nothing Then
                    objTracesBody = CreateBase(objECAD.Boards(0), nLayerLoop, dCuHeight, addSuccess, True, baseHeight, swModeler, swMathUtility, Nothing, 0.0, 0.0)
                    If Not objTracesBody Is Nothing Then
                        vCopperLayerVolume = objTracesBody.GetMassProperties(0.001)(3)
                        GetFaceZs(objTracesBody, vCopperLayerZMin, vCopperLayerZMax, cwOPTDEF.clsOptions.Instance.Orientation)
                    End If
                    aCombinedBodies = New Body2() {objTracesBody}
                    If Not addSuccess Then feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(1543), eFeedback.ePercentProgress)
                End If

                itemNo = 0
                addedCount = 0
                itemCount = aFillDef.Length
                feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(35, CStr(itemCount), False), eFeedback.ePercentProgress)


                If asOneFeature Then
                    objFillBody = objTracesBody
                ElseIf Not objTracesBody Is Nothing Then
                    ' Fills use their own copy, so pad bodies and the traces body stay apart.
                    objFillBody = objTracesBody.Copy
                End If

                If Not (objFillBody Is Nothing) Then

                    aCombinedBodies = Nothing
                    For Each fillDef As cwUDTDEF.clsFilledArea In aFillDef
                        If fillDef.IsFilteredOut Then
                            itemNo = itemNo + 1
                            Continue For
                        End If
                        ' As with pads, the stage is checked before each filled area.
                        retValue = GetBuildStage(objRevisions)
                        If retValue <> cwUDTDEF.clsECADRevisions.eBuildStage.committed Then Exit For
                        aExtrusions = GetExtrusionsByLayerNo(fillDef.Shape.Extrusions, copperLayerNo, False, False)
                        If Not aExtrusions Is Nothing Then
                            'if combining bodies 
                            aCombinedBodies = AddExtrusionsToBody(objFillBody, aExtrusions, fillDef.Xpos, fillDef.Ypos, -dCuHeight, False, copperLayerNo <> 0, addSuccess, 0.0, 0.0, fillSheet, insertCopperAsSheet, swModeler, swMathUtility)
                            If Not fillSheet Is Nothing Then
                                CreateFeatureFromBody(swmodel, fillSheet, objECAD.Layers(copperLayerNo).name & "_" & fillDef.Name, MatProps, lColor, TBrightness, insertCopperAsSheet)
                            End If
                            If Not addSuccess Then
                                feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(1546, itemNo.ToString, fillDef.Name), eFeedback.ePercentProgress)
                            Else
                                addedCount = addedCount + 1
                            End If

                        End If

                        itemNo = itemNo + 1
                        progbarFunc.Invoke(itemNo, itemCount)
                    Next
                    ' Same handling as for pads: failure resets the stored stage and continues,
                    ' and cancellation returns.
                    Select Case retValue
                        Case cwUDTDEF.clsECADRevisions.eBuildStage.committed
                            feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(36, CStr(addedCount), False), eFeedback.eTickeredInfo)
                        Case cwUDTDEF.clsECADRevisions.eBuildStage.failed
                            feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(38, False), eFeedback.ePercentProgress)
                            objRevisions.BuildStage = cwUDTDEF.clsECADRevisions.eBuildStage.committed
                        Case cwUDTDEF.clsECADRevisions.eBuildStage.cancelled
                            feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(31, False), eFeedback.ePercentProgress)
                            Return retValue
                    End Select

                    If Not (aCombinedBodies Is Nothing) Then
                        If Not asOneFeature Then
                            For Each objPB As Body2 In aCombinedBodies
                                pdoc.CreateFeatureFromBody3(objPB, True, swCreateFeatureBodyOpts_e.swCreateFeatureBodySimplify).Name = "COPPERS" & copperLayerNo.ToString
                            Next
                        End If
                    End If

                End If

            End If

            ' Colouring selects features by name, so the selection is emptied first and again
            ' after each name; this way each call to SelectedFeatureProperties affects only that
            ' name.
            swmodel.ClearSelection2(True)
            If Not asOneFeature Then


                ' Each name is selected as type REFSURFACE and then given the packed colour, the
                ' transparency and the material's other lighting values.
                swmodel.Extension.SelectByID2("TRACES" & copperLayerNo.ToString, "REFSURFACE", 0, 0, 0, False, 0, Nothing, 0)
                swmodel.SelectedFeatureProperties(lColor, MatProps(3), MatProps(4), MatProps(5), MatProps(6), TBrightness, MatProps(8), False, False, "TRACES" & copperLayerNo.ToString)
                swmodel.ClearSelection2(True)

                swmodel.Extension.SelectByID2("COPPERS" & copperLayerNo.ToString, "REFSURFACE", 0, 0, 0, False, 0, Nothing, 0)
                swmodel.SelectedFeatureProperties(lColor, MatProps(3), MatProps(4), MatProps(5), MatProps(6), TBrightness, MatProps(8), False, False, "COPPERS" & copperLayerNo.ToString)
                swmodel.ClearSelection2(True)

                swmodel.Extension.SelectByID2("VIAS" & copperLayerNo.ToString, "REFSURFACE", 0, 0, 0, False, 0, Nothing, 0)
                swmodel.SelectedFeatureProperties(lColor, MatProps(3), MatProps(4), MatProps(5), MatProps(6), TBrightness, MatProps(8), False, False, "VIAS" & copperLayerNo.ToString)
                swmodel.ClearSelection2(True)

                swmodel.Extension.SelectByID2("PADS" & copperLayerNo.ToString, "REFSURFACE", 0, 0, 0, False, 0, Nothing, 0)
                swmodel.SelectedFeatureProperties(lColor, MatProps(3), MatProps(4), MatProps(5), MatProps(6), TBrightness, MatProps(8), False, False, "PADS" & copperLayerNo.ToString)
                swmodel.ClearSelection2(True)
            Else

                If Not objTracesBody Is Nothing Then
                    Try
                        ' A copy of the shared copper body is intersected, so the original stays
                        ' intact for later layers.
                        aCombinedBodies = objCopperBody.Copy.Operations2(swBodyOperationType_e.SWBODYINTERSECT, objTracesBody, bodyOpError)
                    Catch ex As Exception
                        aCombinedBodies = Nothing
                    End Try

                    ' If that order throws or yields nothing, the reverse order is tried; if that
                    ' also fails, the traces body is used on its own and message 1543 is shown.
                    If (aCombinedBodies Is Nothing) Then
                        Try
                            aCombinedBodies = objTracesBody.Operations2(swBodyOperationType_e.SWBODYINTERSECT, objCopperBody, bodyOpError)
                        Catch ex As Exception
                            aCombinedBodies = Nothing
                        End Try
                        If aCombinedBodies Is Nothing Then
                            ReDim aCombinedBodies(0)
                            aCombinedBodies(0) = objTracesBody
                            feedbackfunc.Invoke(cwLanguage.clsLanguage.langStr(1543), eFeedback.ePercentProgress)
                        End If
                    End If
                End If

                If Not aCombinedBodies Is Nothing Then
                    For Each bdy As Body2 In aCombinedBodies 'go through all combined bodies, including the trace one above, this will save trace first


                        Dim layerName As String = objECAD.Layers(copperLayerNo).name
                        Try
                            ' Stores the body's coverage over the traced z-range, allowing for via
                            ' area, rounded to two decimals; an exception leaves the layer's
                            ' previous percentage in place.
                            objRevisions.objECAD.Layers(copperLayerNo).conductivePercentage = System.Math.Round(GetPercentageCoverageOfBody(bdy, vCopperLayerZMin, vCopperLayerZMax - vCopperLayerZMin, cwOPTDEF.clsOptions.Instance.Orientation, GetSurfaceAreaOfVias(objECAD, copperLayerNo)), 2)
                        Catch ex As Exception

                        End Try

                        ' Each body becomes a feature named after the copper layer and coloured
                        ' like the others.
                        CreateFeatureFromBody(swmodel, bdy, layerName, MatProps, lColor, TBrightness, insertCopperAsSheet)
                    Next
                End If

            End If

            ' Cleared so the next pass cannot create features from this layer's bodies.
            aCombinedBodies = Nothing
        Next


        ' This is the last stage read, which can still be failed if a failed loop was the final
        ' one to run.
        Return retValue

    End Function

#End Region

#Region "Copied Functions From UDT Functions"


#End Region

End Class
