' Assigns reference designators, layer and Z offsets, library offsets, holes and keepout outlines
' while board geometry is loaded into an ECAD model. New designators come from the shared
' RefDesList, where each method takes the highest number already used for a prefix and adds one.
' GenerateNewRefDesForUnknownComponentInstances and ComponentInLibrary both read and update
' RefDesList, so whichever runs later sees the designators the other has handed out.
' AddHolestoObjECAD needs at least one board in objECAD; without one it only caches the geometry.
' AddOutlinetoObjECAD calls SetZHeightAndLayer and only then applies the user's keepout overrides,
' so the overrides replace the side that the Z test worked out.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports SolidWorksTools
Imports SolidWorksTools.File
Imports System.Math
Imports cwOPTDEF.clsOptions
Imports cwLanguage.clsLanguage
Imports cwUDTDEF


Imports System.Windows.Forms

Partial Public Class clsSWFunc

    ''' <summary>
    ''' Replaces every "UK" designator on board 0 with the component's prefix plus one more than the
    ''' highest number in RefDesList for that prefix. The prefix is found first when the component
    ''' has none. Nothing happens when board 0 has no components.
    ''' </summary>
    Private Sub GenerateNewRefDesForUnknownComponentInstances(ByRef objECAD As clsUDTDEF)
        If objECAD.Boards(0).Components Is Nothing Then Exit Sub
        For Each objComponent In objECAD.Boards(0).Components
            For Each objInstance In objComponent.Instances
                ' Only instances still marked "UK" are renamed. Instances that already have a
                ' designator also serve as the source of the prefix in the loop below.
                If objInstance.RefDes = "UK" Then
                    'generate ref des
                    If objComponent.RefDesPrefix = "" Then
                        'need a prefix
                        Dim anInstanceRefDes As String = ""
                        ' Takes the designator of the first instance of this component that is not
                        ' "UK". The prefix is then the text before its first digit.
                        For Each otherInstance In objComponent.Instances
                            If otherInstance.RefDes <> "UK" Then
                                anInstanceRefDes = otherInstance.RefDes
                                Exit For
                            End If
                        Next
                        If anInstanceRefDes = "" Then
                            'must be a routing mounting hole script component 
                            'Check the part number and see if it contains letters in it
                            'If so assume this is the prefix
                            'otherwise it must just be a mounting hole so assign R for the prefix
                            If objComponent.PartNumber = "" Then
                                objComponent.RefDesPrefix = "R"
                            Else
                                ' "[A-Z].*" matches from the first upper-case letter to the end of
                                ' the string. A length of 1 therefore means that letter is the
                                ' last character: "123R" gives prefix "R", while "MH3" matches
                                ' "MH3" (length 3), so the prefix falls back to "R".
                                Dim prefixMatch As String = Regex.Match(objComponent.PartNumber, "[A-Z].*").Value
                                If prefixMatch <> "" And prefixMatch.Length = 1 Then
                                    objComponent.RefDesPrefix = prefixMatch
                                Else
                                    objComponent.RefDesPrefix = "R"
                                End If
                            End If
                        Else
                            ' The part of another instance's designator before its first digit
                            ' becomes the prefix, so "LED3" yields "LED".
                            objComponent.RefDesPrefix = Regex.Match(anInstanceRefDes, "^[^0-9]*").Value
                        End If
                    End If
                    ' These values are reset for each unknown instance, so the scan below runs
                    ' again for every instance. It then sees designators that earlier iterations
                    ' wrote back into RefDesList.
                    Dim RefNumStr As String = ""
                    Dim RefNum As Integer = 0
                    Dim RefNumMax As Integer = 0
                    ' Every RefDesList entry whose RefDes1 begins with the prefix adds its number.
                    ' With prefix "R", the entries "R3" and "R12" give RefNumMax 12, and an entry
                    ' "R" with no digits counts as 0.
                    For N = 0 To RefDesList.Count - 1
                        Dim aRefDesStr = RefDesList(N).RefDes1
                        If aRefDesStr.StartsWith(objComponent.RefDesPrefix) Then
                            ' Takes everything from the first digit to the end of the string, so
                            ' "R12" gives "12" and "R1A" gives "1A".
                            RefNumStr = Regex.Match(aRefDesStr, "[0-9].*").Value
                            If RefNumStr = "" Then
                                RefNum = 0
                            Else
                                '1-7-2021 CW-123
                                'should filter letters in RefNumStr
                                Dim HasLetters As Boolean = False
                                For j = 0 To RefNumStr.Length - 1
                                    If Char.IsLetter(RefNumStr(j)) Then
                                        HasLetters = True
                                        Exit For
                                    End If
                                Next
                                ' Suffixes with letters, such as "1A", and strings that do not
                                ' parse as an Integer are left out of the maximum altogether
                                ' instead of counting as 0.
                                If HasLetters Then Continue For
                                If Not Integer.TryParse(RefNumStr, RefNum) Then Continue For
                            End If
                            If RefNum > RefNumMax Then RefNumMax = RefNum
                        End If
                    Next
                    ' The + binds tighter than &, so the prefix is joined to the sum: prefix "R"
                    ' with RefNumMax 12 gives "R13". With no matching entries at all the result is
                    ' "R1".
                    Dim newRefDes As String = objComponent.RefDesPrefix & RefNumMax + 1
                    objInstance.RefDes = newRefDes
                    'Also need to make a change to the refDes list for the board
                    For N = 0 To RefDesList.Count - 1
                        ' Finds the first list entry for this component that is still "UK". It
                        ' writes the new designator into that entry and into the entry right after
                        ' it, so the next unknown instance of the same prefix gets the next
                        ' number.
                        If RefDesList(N).RefDes1 = "UK" And objComponent.Name = RefDesList(N).CompName Then
                            RefDesList(N).RefDes1 = newRefDes
                            RefDesList(N).RefDes2 = newRefDes
                            RefDesList(N + 1).RefDes1 = newRefDes
                            RefDesList(N + 1).RefDes2 = newRefDes
                            Exit For
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets the instance's side, layer index and Z offset from the first extrusion's Z range. Board
    ''' side is judged from the extrusion midpoint against BoardZCtr. zMax and zMin are handed back
    ''' through ByRef. With no extrusions the instance is top side, Layer 0 and Zpos 0, and zMax and
    ''' zMin keep the values passed in.
    ''' </summary>
    Private Sub SetZHeightAndLayer(ByRef objECAD As clsUDTDEF, ByRef objGeometryIn As clsBaseComponent, ByRef objInstance As clsInstance, ByRef zMax As Double, ByRef zMin As Double, IsAssy As Boolean)
        'Sets zPositionvparameter of the Instance based on what CircuitWorks equivalent Layer it should be on for non-bottom components.
        Dim midZ As Double
        Dim minDistance As Double
        Dim minLayer As Integer
        ' When no branch below assigns minLayer and minDistance, for example when no layer range
        ' matches, both keep their default of 0.
        If objGeometryIn.Shape.nExtrusions > 0 Then
            'First get the z dimensions of the component extrusion
            zMax = objGeometryIn.Shape.Extrusions(0).zMax
            zMin = objGeometryIn.Shape.Extrusions(0).zMin

            ' midZ is the midpoint of the extrusion: zMin 1.6 and zMax 3.0 give
            ' 2.3. The side test compares it with BoardZCtr, and when BoardZCtr is negative the
            ' sense flips, so a midpoint below the centre counts as top.
            midZ = ((zMax - zMin) / 2) + zMin   'Use half way z point of component

            'Determine if bottom side first this is the dividing line on the board
            If (BoardZCtr >= 0 And midZ > BoardZCtr) Or (BoardZCtr < 0 And midZ < BoardZCtr) Then
                'top side
                objInstance.OnTop = True
                ' A top-side part is placed by its lowest Z. A zMin inside a layer's open range
                ' gives the layer before it and a negative distance below that layer's top.
                ' Example: a layer spanning 1.6 to 1.635 with zMin 1.62 gives the previous layer
                ' and -0.015.
                Dim zCompare As Double
                zCompare = Round(zMin, 5)
                For aLayer As Integer = 0 To objECAD.nLayers - 1
                    Dim aLayerZmax As Double = Round(objECAD.LayerZmax(aLayer), 5)
                    Dim aLayerZmin As Double = Round(objECAD.LayerZmin(aLayer), 5)
                    'Check edge case where apparent rounding error causes problems
                    If zCompare = aLayerZmax Then
                        minLayer = aLayer
                        minDistance = 0
                        Exit For
                    End If
                    ' Exact equality with a layer top was handled just above, so this test is
                    ' strict on both ends. A zMin equal to a layer's bottom does not match this
                    ' layer and moves on to the next one.
                    If zCompare > aLayerZmin And zCompare < aLayerZmax Then
                        If aLayer = 0 Then
                            minLayer = 0
                        Else
                            minLayer = aLayer - 1
                        End If
                        minDistance = Round(zCompare - aLayerZmax, 6)
                        Exit For
                    Else
                        'Layer range does not encompass thickness.  See if it is largest z of layer
                        If aLayer = objECAD.nLayers - 1 Then
                            ' Only on the last layer is a zMin above the stack accepted. It gives
                            ' that layer and a positive gap, for example 0.2 when zMin is 1.835
                            ' and the last top is 1.635.
                            If zCompare > aLayerZmax Then
                                'something is wrong. exceeds the last available layer
                                minLayer = aLayer
                                minDistance = Round(zCompare - aLayerZmax, 6)
                                Exit For
                            End If
                        End If
                    End If
                Next
            Else
                'Bottom side
                objInstance.OnTop = False
                ' Pads and solder on the bottom have their rotation mirrored, so 90 becomes 270,
                ' and their first extrusion reflected. All other bottom-side types get rotation 0.
                If objGeometryIn.Type = clsBaseComponent.ComponentType.cwPad Or objGeometryIn.Type = clsBaseComponent.ComponentType.cwSolder Then
                    objGeometryIn.Shape.Rotation = 360 - objGeometryIn.Shape.Rotation
                    objGeometryIn.Shape.Extrusions(0).Reflect(IsAssy)
                Else
                    objGeometryIn.Shape.Rotation = 0
                End If
                ' A bottom-side part is placed by its highest Z. A zMax inside a layer gives the
                ' next layer index and a positive distance up to this layer's top. On the last
                ' layer it stays on that layer, with a negative distance from the layer's bottom.
                Dim zCompare As Double
                zCompare = Round(zMax, 5)
                For aLayer As Integer = 0 To objECAD.nLayers - 1
                    Dim aLayerZmax As Double = Round(objECAD.LayerZmax(aLayer), 5)
                    Dim aLayerZmin As Double = Round(objECAD.LayerZmin(aLayer), 5)
                    'Check edge case where apparent rounding error causes problems
                    If zCompare = aLayerZmin Then
                        minLayer = aLayer
                        minDistance = 0
                        Exit For
                    End If
                    If zCompare > aLayerZmin And zCompare < aLayerZmax Then
                        If aLayer = objECAD.nLayers - 1 Then
                            minLayer = aLayer
                            minDistance = Round(aLayerZmin - zCompare, 6)
                            Exit For
                        End If
                        minLayer = aLayer + 1
                        minDistance = Round(aLayerZmax - zCompare, 6)
                        Exit For
                    Else
                        'Layer range does not encompass thickness.  See if it is smallest z of layer
                        If aLayer = 0 Then
                            ' Only layer 0 accepts a zMax below its bottom. It then gives layer 0
                            ' and the positive gap up to that layer's minimum.
                            If zCompare < aLayerZmin Then
                                'something is wrong.  exceeds the last available layer
                                minLayer = 0
                                minDistance = Round(aLayerZmin - zCompare, 6)
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        Else
            'there are no extrusions
            objInstance.OnTop = True
        End If
        ' On a single-layer board with IgnoreBelowBoardSurface set, a negative offset is clamped
        ' to 0. This covers a part that sinks into the board, whichever side it is on.
        If objECAD.nLayers = 1 And cwOPTDEF.clsOptions.Instance.IgnoreBelowBoardSurface Then
            If minDistance < 0 Then minDistance = 0
        End If
        objInstance.Layer = minLayer
        objInstance.Zpos = minDistance
    End Sub

    ''' <summary>
    ''' Uses the same layer search as SetZHeightAndLayer but decides the side from board 0's first
    ''' extrusion instead of BoardZCtr. A component whose zMax is neither at or above the board top
    ''' nor at or below the board bottom falls into neither branch. Its OnTop is left unchanged and
    ''' it gets Layer 0 and Zpos 0.
    ''' </summary>
    Private Sub SetZHeightAndLayer_New(ByRef objECAD As clsUDTDEF, ByRef objGeometryIn As clsBaseComponent, ByRef objInstance As clsInstance, ByRef zMax As Double, ByRef zMin As Double, IsAssy As Boolean)
        'Rewrite of Set zheightandLayer Subroutine
        ' The original worked fine for board level designs but fell apart in assembly designs
        'Sets zPositionvparameter of the Instance based on what CircuitWorks equivalent Layer it should be on for non-bottom components.
        Dim minDistance As Double
        Dim minLayer As Integer
        ' Tolerance for the side tests: with a board top at 1.6, a component zMax of 1.59995 still
        ' counts as top side because the difference is below 0.0001.
        Dim Threshold As Double = 0.0001
        ' This method reads objECAD.Boards(0).Shape.Extrusions(0), so a board with at least one
        ' extrusion has to exist before it is called.
        If objGeometryIn.Shape.nExtrusions > 0 Then
            'First get the z dimensions of the component extrusion
            zMax = objGeometryIn.Shape.Extrusions(0).zMax
            zMin = objGeometryIn.Shape.Extrusions(0).zMin

            'What we are really testing is if zmax found above is above the PCB or not.

            'Determine if bottom side first this is the dividing line on the board
            If zMax >= objECAD.Boards(0).Shape.Extrusions(0).zMax Or Math.Abs(zMax - objECAD.Boards(0).Shape.Extrusions(0).zMax) < Threshold Then
                'example traces (board 1 layer instead of board 2 layers).

                'top side: component is always at or above the board
                objInstance.OnTop = True
                ' From here to the end of the top branch the layer search matches
                ' SetZHeightAndLayer, using zMin against each layer's rounded top.
                Dim zCompare As Double
                zCompare = Round(zMin, 5)

                For aLayer As Integer = 0 To objECAD.nLayers - 1
                    Dim aLayerZmax As Double = Round(objECAD.LayerZmax(aLayer), 5)
                    Dim aLayerZmin As Double = Round(objECAD.LayerZmin(aLayer), 5)
                    'Check edge case where apparent rounding error causes problems
                    If zCompare = aLayerZmax Then
                        minLayer = aLayer
                        minDistance = 0
                        Exit For
                    End If
                    If zCompare > aLayerZmin And zCompare < aLayerZmax Then
                        If aLayer = 0 Then
                            minLayer = 0
                        Else
                            minLayer = aLayer - 1
                        End If
                        minDistance = Round(zCompare - aLayerZmax, 6)
                        Exit For
                    Else
                        'Layer range does not encompass thickness.  See if it is largest z of layer
                        If aLayer = objECAD.nLayers - 1 Then
                            If zCompare > aLayerZmax Then
                                'something is wrong. exceeds the last available layer
                                minLayer = aLayer
                                minDistance = Round(zCompare - aLayerZmax, 6)
                                Exit For
                            End If
                        End If
                    End If
                Next
            ElseIf zMax <= objECAD.Boards(0).Shape.Extrusions(0).zMin Or Math.Abs(objECAD.Boards(0).Shape.Extrusions(0).zMin - zMax) < Threshold Then
                'Bottom side
                objInstance.OnTop = False
                ' Reached only when zMax is at or below the board's bottom Z, within Threshold.
                ' The mirroring and the zMax-based layer search then work as in
                ' SetZHeightAndLayer.
                If objGeometryIn.Type = clsBaseComponent.ComponentType.cwPad Or objGeometryIn.Type = clsBaseComponent.ComponentType.cwSolder Then
                    objGeometryIn.Shape.Rotation = 360 - objGeometryIn.Shape.Rotation
                    objGeometryIn.Shape.Extrusions(0).Reflect(IsAssy)
                Else
                    objGeometryIn.Shape.Rotation = 0
                End If
                Dim zCompare As Double
                zCompare = Round(zMax, 5)
                For aLayer As Integer = 0 To objECAD.nLayers - 1
                    Dim aLayerZmax As Double = Round(objECAD.LayerZmax(aLayer), 5)
                    Dim aLayerZmin As Double = Round(objECAD.LayerZmin(aLayer), 5)
                    'Check edge case where apparent rounding error causes problems
                    If zCompare = aLayerZmin Then
                        minLayer = aLayer
                        minDistance = 0
                        Exit For
                    End If
                    If zCompare > aLayerZmin And zCompare < aLayerZmax Then
                        If aLayer = objECAD.nLayers - 1 Then
                            minLayer = aLayer
                            minDistance = Round(aLayerZmin - zCompare, 6)
                            Exit For
                        End If
                        minLayer = aLayer + 1
                        minDistance = Round(aLayerZmax - zCompare, 6)
                        Exit For
                    Else
                        'Layer range does not encompass thickness.  See if it is smallest z of layer
                        If aLayer = 0 Then
                            If zCompare < aLayerZmin Then
                                'something is wrong.  exceeds the last available layer
                                minLayer = 0
                                minDistance = Round(aLayerZmin - zCompare, 6)
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        Else
            'there are no extrusions
            objInstance.OnTop = True
        End If
        If objECAD.nLayers = 1 And cwOPTDEF.clsOptions.Instance.IgnoreBelowBoardSurface Then
            If minDistance < 0 Then minDistance = 0
        End If
        objInstance.Layer = minLayer
        objInstance.Zpos = minDistance
    End Sub

    ''' <summary>
    ''' Looks the component up in the library, gives back its position and rotation offsets when
    ''' found, and allocates the next designator for its prefix. The new designator is appended to
    ''' RefDesList, so repeated calls count upward.
    ''' </summary>
    Private Function ComponentInLibrary(ByRef ComponentIn As clsComponent, ByRef xOffset As Double, ByRef yOffset As Double, ByRef zOffset As Double, ByRef Rotation As Double, ByRef RefDesignator As String) As Boolean
        Try
            Dim RefDesNum As Integer = 0
            Dim RefDesNumStr As String
            Dim RefDesNumTemp As Integer
            Dim Prefix As String
            Dim InLibrary As Boolean

            ' The Shape values read below are taken after this lookup, and on a match they supply
            ' the offsets and prefix.
            InLibrary = cwDatabase.clsLibrary.Instance.IsComponentInLibrary(ComponentIn, True, True, False, False)
            If InLibrary Then
                xOffset = ComponentIn.Shape.Xpos
                yOffset = ComponentIn.Shape.Ypos
                zOffset = ComponentIn.Shape.Zpos
                Rotation = ComponentIn.Shape.Rotation
                Prefix = ComponentIn.RefDesPrefix
            Else
                ' A component that is not in the library gets zero offsets and the default prefix
                ' "R".
                xOffset = 0
                yOffset = 0
                zOffset = 0
                Rotation = 0
                Prefix = "R"
            End If
            'Need to calculate refdes
            For Each refDesEntry As RefDesData In RefDesList
                ' An entry that is only the prefix with no digits counts as 1 here, not as 0 as in
                ' GenerateNewRefDesForUnknownComponentInstances. So an entry "R" alone makes the
                ' next designator "R2".
                If refDesEntry.RefDes1.StartsWith(Prefix) Then
                    RefDesNumStr = Regex.Match(refDesEntry.RefDes1, "[0-9].*").Value
                    If RefDesNumStr = "" Then
                        RefDesNumTemp = 1
                    Else
                        ' A suffix that is not a whole number, such as "12A", is skipped.
                        If Not Integer.TryParse(RefDesNumStr, RefDesNumTemp) Then Continue For
                    End If
                    If RefDesNumTemp > RefDesNum Then
                        RefDesNum = RefDesNumTemp
                    End If
                End If
            Next

            ' Example: RefDesList holding "R" and "R3" with prefix "R" gives RefDesNum 3, so the
            ' designator is "R4" and InstanceNum is 4.
            RefDesignator = Prefix & RefDesNum + 1
            Dim newRefDesData As New RefDesData
            newRefDesData.RefDes1 = RefDesignator
            newRefDesData.RefDes2 = RefDesignator
            newRefDesData.InstanceNum = RefDesNum + 1
            newRefDesData.CompName = ComponentIn.Name
            ' Appending here is what lets the next call, or
            ' GenerateNewRefDesForUnknownComponentInstances, see this number as taken.
            RefDesList.Add(newRefDesData)


            ComponentInLibrary = InLibrary
        Catch ex As Exception
            ' Any exception, from the lookup or the scan, reports the component as not in the
            ' library. ByRef outputs already assigned before the exception keep those values.
            ComponentInLibrary = False
        End Try
    End Function

    ''' <summary>
    ''' Turns each extrusion of the hole geometry into a plated or non-plated hole on board 0. Holes
    ''' marked excluded in objHolesList are skipped, names and type or owner overrides are taken
    ''' from the user lists, each hole is classed as through or limited depth, and its outline is
    ''' re-centred on the hole position.
    ''' </summary>
    Private Function AddHolestoObjECAD(ByRef objECAD As clsUDTDEF, ByRef objGeometryIn As clsBaseComponent, ByRef objHolesList As List(Of clsHolesInfo), ByVal Plated As Boolean) As Boolean
        'Add one or more holes to the board.
        'NOTE: a hole can be a grouping of cylinders if a simple tolerancing feature (STF) is added
        Dim objExtrusion As clsExtrusion
        Dim objHole As clsHole
        Dim throughHoleZMax As Double
        Dim throughHoleZMin As Double

        Dim NameCount As Integer = 1
        Dim platedBoardSketchId As String = ""
        Dim nonplatedBoardSketchId As String = ""

        ' With no board yet, the geometry is cached by plating type, and a later call for the same
        ' type replaces the cached value. The function returns False without adding anything.
        If objECAD.Boards Is Nothing Then
            If Plated = True Then
                cachedPlatedHoles = objGeometryIn
            Else
                cachedUnplatedHoles = objGeometryIn
            End If
            AddHolestoObjECAD = False
            Exit Function
        End If

        If objECAD.Boards.Length = 0 Then
            If Plated = True Then
                cachedPlatedHoles = objGeometryIn
            Else
                cachedUnplatedHoles = objGeometryIn
            End If
            AddHolestoObjECAD = False
            Exit Function
        End If

        ' With several layers, a hole counts as through when it spans from the bottom of layer 1
        ' to the top of layer nLayers-2. A single-layer board uses the global board Z limits.
        If objECAD.nLayers > 1 Then
            throughHoleZMin = objECAD.LayerZmin(1)
            throughHoleZMax = objECAD.LayerZmax(objECAD.nLayers - 2)
        Else
            throughHoleZMin = BoardZMin
            throughHoleZMax = BoardZMax
        End If

        ' Extrusions without line segments are skipped. Every lookup below uses the exportedName
        ' of segment 0 as the hole's feature name.
        For extrusionindex As Integer = 0 To objGeometryIn.Shape.nExtrusions - 1 'Each Hole is a set of one or more extrusions (hole + one or more cylinders)
            If (objGeometryIn.Shape.Extrusions(extrusionindex).nLineSegments > 0) Then
                'Create a hole for each extrusion if hole does not exist
                Dim isExcluded As Boolean = False
                Dim hasCustomName As Boolean = False
                ' An extrusion is excluded when any matching entry has include set to False, even
                ' if another entry with the same name includes it.
                For j As Integer = 0 To objHolesList.Count - 1
                    If (objHolesList(j).CircuitWorksFeatureName = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).exportedName) Then
                        If (objHolesList(j).include = False) Then
                            'If from GUI, ignore!
                            isExcluded = True
                        End If
                    End If
                Next

                ' Each non-excluded extrusion adds one hole to board 0 before its geometry is
                ' filled in.
                If (isExcluded = False) Then
                    'Only add if item not from GUI! 
                    objHole = objECAD.Boards(0).AddHole(Plated)
                    ' Only the first entry with a matching name is looked at. Without a
                    ' userDefinedName, customName is set to "" below.
                    For i As Integer = 0 To objHolesList.Count - 1
                        If objHolesList(i).CircuitWorksFeatureName = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).exportedName Then
                            If objHolesList(i).userDefinedName IsNot Nothing Then
                                objHole.customName = objHolesList(i).userDefinedName
                                hasCustomName = True
                                Exit For
                            Else
                                'object does not exist just name
                                Exit For
                            End If
                        End If
                    Next
                    If hasCustomName = False Then
                        objHole.customName = ""
                    End If

                    ' Option defaults apply first, and the first matching entry in the modified
                    ' plated or non-plated list then replaces the type and owner and sets
                    ' AssociatedPart.
                    objHole.HoleType = cwOPTDEF.clsOptions.Instance.DefaultHoleType
                    objHole.HoleOwner = cwOPTDEF.clsOptions.Instance.DefaultHoleOwner

                    'Modify the hole parameters from the modfied hole properties
                    If Plated Then
                        For i As Integer = 0 To ObjModifiedHoleParameterList.listPlatedHoles.Count - 1
                            If ObjModifiedHoleParameterList.listPlatedHoles(i).CircuitWorksFeatureName = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).exportedName Then
                                objHole.HoleType = ObjModifiedHoleParameterList.listPlatedHoles(i).HoleType
                                objHole.HoleOwner = ObjModifiedHoleParameterList.listPlatedHoles(i).HoleOwner
                                objHole.AssociatedPart = ObjModifiedHoleParameterList.listPlatedHoles(i).AssociatedPart
                                Exit For
                            End If
                        Next

                    Else
                        For i As Integer = 0 To ObjModifiedHoleParameterList.listNonPlatedHoles.Count - 1
                            If ObjModifiedHoleParameterList.listNonPlatedHoles(i).CircuitWorksFeatureName = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).exportedName Then
                                objHole.HoleType = ObjModifiedHoleParameterList.listNonPlatedHoles(i).HoleType
                                objHole.HoleOwner = ObjModifiedHoleParameterList.listNonPlatedHoles(i).HoleOwner
                                objHole.AssociatedPart = ObjModifiedHoleParameterList.listNonPlatedHoles(i).AssociatedPart
                                Exit For
                            End If
                        Next
                    End If


                    ' The hole gets a single extrusion that takes the Z classification and the
                    ' outline built below.
                    objExtrusion = objHole.Shape.AddExtrusion

                    'do some rounding of zmax and zmin to compare
                    Dim accuracy As Double = 0.00001
                    Dim deltaZ As Double
                    ' Both deltas are rounded to 4 decimals before being compared with 0.00001. In
                    ' practice a delta counts as zero only below 0.00005: 1.60003 against 1.6 is
                    ' through, 1.60006 is not.
                    Dim deltaMax As Double = Abs(objGeometryIn.Shape.Extrusions(extrusionindex).zMax - throughHoleZMax)
                    Dim deltaMin As Double = Abs(objGeometryIn.Shape.Extrusions(extrusionindex).zMin - throughHoleZMin)
                    deltaZ = Math.Round(deltaMax, 4)
                    deltaMin = Math.Round(deltaMin, 4)
                    ' A hole matching the through range at both ends is Thru_All. Any other hole
                    ' keeps its own zMin and zMax as a limited-depth extrusion.
                    If deltaZ <= accuracy And deltaMin <= accuracy Then
                        'you are a through hole so you have no notches
                        objExtrusion.ExtrudeType = cwUDTDEF.clsExtrusion.enmExtrudeType.cwExtrusion_Thru_All
                    Else
                        objExtrusion.ExtrudeType = cwUDTDEF.clsExtrusion.enmExtrudeType.cwExtrusion_FLTD
                        objExtrusion.zMin = objGeometryIn.Shape.Extrusions(extrusionindex).zMin
                        objExtrusion.zMax = objGeometryIn.Shape.Extrusions(extrusionindex).zMax
                    End If

                    ' A lone circle is a simple round hole: its centre plus the geometry's Xpos and
                    ' Ypos becomes the hole position, and the added segment is centred on the
                    ' hole's origin.
                    If objGeometryIn.Shape.Extrusions(extrusionindex).nLineSegments = 1 And objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).segType = cwUDTDEF.clsLineSegment.enumsegType.Circle Then
                        'If Single simple circle is not at origin. Then move the instance to that location and move the hole to origin.
                        objHole.Xpos = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).x1 + objGeometryIn.Shape.Xpos
                        ' Example: a circle centred at (2, 3) on a shape at (10, 5) puts the hole
                        ' at (12, 8), and the copied segment is moved to (0, 0). The sketch id
                        ' locals start as "" on every call.
                        objHole.Ypos = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).y1 + objGeometryIn.Shape.Ypos
                        ' The segment returned by AddExistingLineSegment is the one whose centre
                        ' is zeroed. Whether that also changes the source segment depends on
                        ' AddExistingLineSegment.
                        Dim objNewLine As clsLineSegment = objExtrusion.AddExistingLineSegment(objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0))
                        objNewLine.x1 = 0
                        objNewLine.y1 = 0
                        If Plated Then
                            SetSketchId(objHole, objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).SWSketchId, platedBoardSketchId)
                        Else
                            SetSketchId(objHole, objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).SWSketchId, nonplatedBoardSketchId)
                        End If
                    Else

                        ' Non-circular outlines are placed by the centre of their bounding box
                        ' over both endpoints of every segment. The box is seeded from segment 0's
                        ' start point.
                        Dim xmin As Double = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).x1
                        Dim xmax As Double = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).x1
                        Dim ymin As Double = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).y1
                        Dim ymax As Double = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(0).y1
                        Dim xcen As Double
                        Dim ycen As Double
                        For i = 0 To objGeometryIn.Shape.Extrusions(extrusionindex).nLineSegments - 1
                            'x-direction
                            If objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x1 < xmin Then
                                xmin = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x1
                            End If
                            If objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x2 < xmin Then
                                xmin = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x2
                            End If
                            If objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x1 > xmax Then
                                xmax = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x1
                            End If
                            If objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x2 > xmax Then
                                xmax = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x2
                            End If

                            'y-direction
                            If objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y1 < ymin Then
                                ymin = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y1
                            End If
                            If objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y2 < ymin Then
                                ymin = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y2
                            End If
                            If objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y1 > ymax Then
                                ymax = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y1
                            End If
                            If objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y2 > ymax Then
                                ymax = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y2
                            End If
                        Next
                        ' Example: x values ranging from -1 to 3 give xcen 1. The hole is placed
                        ' at the box centre without adding the shape's Xpos or Ypos.
                        xcen = xmin + (xmax - xmin) / 2
                        ycen = ymin + (ymax - ymin) / 2
                        objHole.Xpos = xcen
                        objHole.Ypos = ycen
                        ' Shifts endpoints and arc centres of the input geometry in place, so
                        ' objGeometryIn is changed by this call. The shifted segments are then
                        ' added to the hole's extrusion.
                        For i = 0 To objGeometryIn.Shape.Extrusions(extrusionindex).nLineSegments - 1
                            objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x1 = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x1 - xcen
                            objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x2 = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).x2 - xcen
                            objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y1 = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y1 - ycen
                            objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y2 = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).y2 - ycen
                            objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).CenterX = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).CenterX - xcen
                            objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).CenterY = objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i).CenterY - ycen
                            objExtrusion.AddExistingLineSegment(objGeometryIn.Shape.Extrusions(extrusionindex).LineSegments(i))
                        Next
                    End If
                    NameCount = NameCount + 1
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Adds the geometry to board 0 as a keepout: names it from the feature name, picks a routing
    ''' layer from keywords or Z position, and sets side and layer through SetZHeightAndLayer. A
    ''' matching entry in objModifiedKeepoutsList then overrides the side and routing layer.
    ''' </summary>
    Private Sub AddOutlinetoObjECAD(ByRef objECAD As clsUDTDEF, ByRef objGeometryIn As clsBaseComponent, ByRef FeatureName As String)
        'We've got a Slot or Board Cutout
        Dim newkeepout As clsKeepout
        Dim tbName As String 'Trimmed Name
        Dim objInstance As clsInstance
        Dim zMax As Double
        Dim zMin As Double

        ' Needs objECAD.Boards(0) to exist. The keepout type comes from the geometry type, and the
        ' owner is always set to eDigital_Device.
        newkeepout = objECAD.Boards(0).AddKeepout(objGeometryIn.Type)
        newkeepout.Owner = cwUDTDEF.clsKeepout.KeepoutOwner.eDigital_Device

        ' Removes the type's CAD feature name, case-sensitively, and leading spaces from the
        ' feature name. If the CAD name were "KO" and the feature "KO 3", the name would be "3". A
        ' feature name that is just the CAD name falls back to the CAD name.
        tbName = Replace(FeatureName, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(objGeometryIn.Type), "", , , CompareMethod.Binary)
        tbName = tbName.TrimStart(CType(" ", Char))
        If tbName = "" Then
            tbName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(objGeometryIn.Type)
        End If
        newkeepout.Name = tbName

        ' Only these area, keepin, keepout, test point and drill types get a routing layer here.
        ' Keywords are checked in order on the upper-cased feature name, so a name containing both
        ' "TOP" and "BOTTOM" is TOP.
        If objGeometryIn.Type = clsBaseComponent.ComponentType.cwAreaISLE Or objGeometryIn.Type = clsBaseComponent.ComponentType.cwAreaPLACE Or objGeometryIn.Type = clsBaseComponent.ComponentType.cwKeepin Or objGeometryIn.Type = clsBaseComponent.ComponentType.cwAreaFILL Or objGeometryIn.Type = clsBaseComponent.ComponentType.cwAreaROUT Or objGeometryIn.Type = clsBaseComponent.ComponentType.ecadKO Or objGeometryIn.Type = clsBaseComponent.ComponentType.cwAreaTRACE Or objGeometryIn.Type = clsBaseComponent.ComponentType.cwTestPoint Or objGeometryIn.Type = clsBaseComponent.ComponentType.cwAreaDRILL Then
            If FeatureName.ToUpper.Contains("TOP") Then
                newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.TOP
            ElseIf FeatureName.ToUpper.Contains("BOTTOM") Then
                newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.BOTTOM
            ElseIf FeatureName.ToUpper.Contains("BOTH") Then
                newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.BOTH
            ElseIf FeatureName.ToUpper.Contains("INNER") Then
                newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.INNER
            ElseIf objGeometryIn.Shape.Extrusions(0).zMax >= objECAD.Boards(0).Shape.Extrusions(0).zMax Then
                newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.TOP
                objGeometryIn.Shape.OnTop = True
            ElseIf objGeometryIn.Shape.Extrusions(0).zMax <= objECAD.Boards(0).Shape.Extrusions(0).zMin Then
                newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.BOTTOM
                objGeometryIn.Shape.OnTop = False
            Else
                newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.ALL
            End If
        End If
        ' The instance takes the shape position, the geometry name as part number and the trimmed
        ' name as ID.
        objInstance = newkeepout.AddInstance
        objInstance.Xpos = objGeometryIn.Shape.Xpos
        objInstance.Ypos = objGeometryIn.Shape.Ypos
        objInstance.PartNumber = objGeometryIn.Name
        objInstance.ID = tbName
        ' The keepout is given the geometry's own Shape object, so the rotation and reflection
        ' changes in SetZHeightAndLayer and the final rotation reset act on both.
        newkeepout.Shape = objGeometryIn.Shape

        'calculate the max distance above board in mils
        SetZHeightAndLayer(objECAD, objGeometryIn, objInstance, zMax, zMin, False)

        'If modified, modify the appropriate properties
        ' modify logic to modify boardside all.
        For i = 0 To objModifiedKeepoutsList.listModifedKeepouts.Count - 1
            ' Only the first override with a matching keepout name is applied. Its OnTop is set
            ' first, and a recognised BoardSide string then replaces both OnTop and the routing
            ' layer. An unrecognised BoardSide keeps the routing layer chosen above.
            If objGeometryIn.Name = objModifiedKeepoutsList.listModifedKeepouts(i).KeepoutName AndAlso objGeometryIn.Shape IsNot Nothing Then
                newkeepout.OnTop = objModifiedKeepoutsList.listModifedKeepouts(i).OnTop
                objGeometryIn.Shape.OnTop = objModifiedKeepoutsList.listModifedKeepouts(i).OnTop
                If objModifiedKeepoutsList.listModifedKeepouts(i).BoardSide = "Top" Then
                    newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.TOP
                    newkeepout.OnTop = True
                    objGeometryIn.Shape.OnTop = True
                ElseIf objModifiedKeepoutsList.listModifedKeepouts(i).BoardSide = "Bottom" Then
                    newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.BOTTOM
                    newkeepout.OnTop = False
                    objGeometryIn.Shape.OnTop = False
                ElseIf objModifiedKeepoutsList.listModifedKeepouts(i).BoardSide = "Inner" Then
                    newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.INNER
                    newkeepout.OnTop = True
                    objGeometryIn.Shape.OnTop = True
                ElseIf objModifiedKeepoutsList.listModifedKeepouts(i).BoardSide = "Both" Then
                    newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.BOTH
                    newkeepout.OnTop = True
                    objGeometryIn.Shape.OnTop = True
                ElseIf objModifiedKeepoutsList.listModifedKeepouts(i).BoardSide = "All" Then
                    newkeepout.RoutingLayerType = clsKeepout.RoutingLayers.ALL
                    newkeepout.OnTop = True
                    objGeometryIn.Shape.OnTop = True
                End If
                Exit For
            End If
        Next

        ' The rotation is cleared last, after SetZHeightAndLayer may have mirrored it for
        ' bottom-side pads or solder.
        newkeepout.Shape.Rotation = 0
    End Sub

End Class
