' Mirrors the first board's geometry to its opposite face, for the SolidWorks model built from the
' ECAD revision data. RotateAllBoardEntities walks every entity list of Boards(0) in turn and
' passes each segment end point or hole centre to RotateSegment with a rotation of 0. With a
' rotation of 0, RotateSegment only negates X coordinates and arc include angles, so the net
' effect is a reflection across the Y axis. For keep-ins, keep-outs, component groups and other
' outlines, the caller also moves the item to the other side of the board. It does this using the
' board thickness limits BoardZMin and BoardZMax, which this class holds and which must be set
' before the call.
Imports System.Windows.Forms
Imports swConst = SolidWorks.Interop.swconst
Imports swDocumentTypes = SolidWorks.Interop.swconst.swDocumentTypes_e
Imports swDocPrintPaperSizes = SolidWorks.Interop.swconst.swDocPrintPaperSizes_e
Imports SldWorks = SolidWorks.Interop.sldworks
Imports cwUDTDEF

Partial Public Class clsSWFunc

    ''' <summary>
    ''' Edits the board data in place and returns nothing. Every list is read from Boards(0), so any
    ''' later boards in the array are left untouched.
    ''' </summary>
    Private Sub RotateAllBoardEntities(ByRef objRevisions As clsECADRevisions)
        ' Only a Nothing array is guarded. Any array that gets past this check must hold at least
        ' one board, because Boards(0) is read without a length test.
        If Not IsNothing(objRevisions.objECAD.Boards) Then

            ' One holder is reused for the segment array of each extrusion in turn. Edits made
            ' through it land in the array that LineSegments returned.
            Dim lineSeg() As clsLineSegment
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim l As Integer
            Dim z As Integer

            ' The board outline is the one place where every extrusion is processed. All the other
            ' lists below touch only Extrusions(0) of each item.
            For j = 0 To objRevisions.objECAD.Boards(0).Shape.Extrusions.Count - 1
                lineSeg = Nothing
                lineSeg = objRevisions.objECAD.Boards(0).Shape.Extrusions(j).LineSegments
                If Not (lineSeg Is Nothing) Then
                    For l = 0 To lineSeg.Length - 1
                        ' A rotation of 0 turns this into a pure reflection. For example, a
                        ' segment (3, 2)-(5, 2) with IncludeAngle 90 becomes (-3, 2)-(-5, 2) with
                        ' IncludeAngle -90.
                        RotateSegment(lineSeg(l).x1, lineSeg(l).y1, lineSeg(l).x2, lineSeg(l).y2, lineSeg(l).IncludeAngle, 0)
                    Next
                End If
            Next

            'Non-Plated Holes
            For k = 0 To objRevisions.objECAD.Boards(0).nNonPlatedHoles - 1
                ' Only the hole centre is written back. The literal zeros fill the ByRef x2, y2
                ' and IncludeAngle slots with temporaries that are thrown away. Holes get no side
                ' change, since they pass through the board.
                RotateSegment(objRevisions.objECAD.Boards(0).NonPlatedHoles(k).Xpos, objRevisions.objECAD.Boards(0).NonPlatedHoles(k).Ypos, 0, 0, 0, 0)
            Next

            'Plated Holes
            For k = 0 To objRevisions.objECAD.Boards(0).nPlatedHoles - 1
                ' Plated holes are treated exactly like non-plated ones: the X of the centre is
                ' negated and Y is kept.
                RotateSegment(objRevisions.objECAD.Boards(0).PlatedHoles(k).Xpos, objRevisions.objECAD.Boards(0).PlatedHoles(k).Ypos, 0, 0, 0, 0)
            Next

            'Component Groups
            For l = 0 To objRevisions.objECAD.Boards(0).nCompGroups - 1

                lineSeg = Nothing
                ' If a group has no extrusion at index 0, this line fails. A Nothing segment array
                ' is skipped by the check below, but the side flip still runs.
                lineSeg = objRevisions.objECAD.Boards(0).CompGroups(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                ' Component groups take their height from the group itself. Every other list below
                ' reads Height from Extrusions(0) instead.
                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).CompGroups(l).Height
                ' Mirroring puts top-side parts underneath, so each item is moved so that it
                ' touches the opposite board face. For example, with BoardZMin 0, BoardZMax 1.6
                ' and height 2, a top item at [1.6, 3.6] moves to [-2, 0].
                If objRevisions.objECAD.Boards(0).CompGroups(l).OnTop Then
                    objRevisions.objECAD.Boards(0).CompGroups(l).OnTop = False
                    ' The item now hangs from the bottom face, so its upper limit is the board
                    ' bottom and it extends downward by its height.
                    objRevisions.objECAD.Boards(0).CompGroups(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).CompGroups(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    ' A bottom item moves up and rests on the top face. With the numbers above,
                    ' [-2, 0] becomes [1.6, 3.6].
                    objRevisions.objECAD.Boards(0).CompGroups(l).OnTop = True
                    objRevisions.objECAD.Boards(0).CompGroups(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).CompGroups(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'Component Keep-Ins
            For l = 0 To objRevisions.objECAD.Boards(0).nCompKeepIns - 1

                lineSeg = Nothing
                ' Keep-ins get the same reflection and side swap as component groups.
                lineSeg = objRevisions.objECAD.Boards(0).CompKeepIns(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                ' This height comes from the extrusion, not from the keep-in object.
                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).CompKeepIns(l).Shape.Extrusions(0).Height
                If objRevisions.objECAD.Boards(0).CompKeepIns(l).OnTop Then
                    objRevisions.objECAD.Boards(0).CompKeepIns(l).OnTop = False
                    ' The order of the two Z assignments does not matter, because both new values
                    ' depend only on the board limits and the saved height.
                    objRevisions.objECAD.Boards(0).CompKeepIns(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).CompKeepIns(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    objRevisions.objECAD.Boards(0).CompKeepIns(l).OnTop = True
                    objRevisions.objECAD.Boards(0).CompKeepIns(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).CompKeepIns(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'Component Keep-Outs
            For l = 0 To objRevisions.objECAD.Boards(0).nCompKeepOuts - 1

                lineSeg = Nothing
                ' Component keep-outs follow the same reflect-then-swap pattern.
                lineSeg = objRevisions.objECAD.Boards(0).CompKeepOuts(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                ' The height is captured before any Z limit is rewritten. The swap does not read
                ' the old zMin or zMax anyway.
                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).CompKeepOuts(l).Shape.Extrusions(0).Height
                If objRevisions.objECAD.Boards(0).CompKeepOuts(l).OnTop Then
                    objRevisions.objECAD.Boards(0).CompKeepOuts(l).OnTop = False
                    objRevisions.objECAD.Boards(0).CompKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).CompKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    objRevisions.objECAD.Boards(0).CompKeepOuts(l).OnTop = True
                    objRevisions.objECAD.Boards(0).CompKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).CompKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'Hole Keep-Outs
            For l = 0 To objRevisions.objECAD.Boards(0).nHoleKeepOuts - 1

                lineSeg = Nothing
                ' Hole keep-outs have their outline mirrored and their side swapped, whereas the
                ' holes themselves above only move in X.
                lineSeg = objRevisions.objECAD.Boards(0).HoleKeepOuts(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).HoleKeepOuts(l).Shape.Extrusions(0).Height
                If objRevisions.objECAD.Boards(0).HoleKeepOuts(l).OnTop Then
                    objRevisions.objECAD.Boards(0).HoleKeepOuts(l).OnTop = False
                    objRevisions.objECAD.Boards(0).HoleKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).HoleKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    objRevisions.objECAD.Boards(0).HoleKeepOuts(l).OnTop = True
                    objRevisions.objECAD.Boards(0).HoleKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).HoleKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'Other Outline
            For l = 0 To objRevisions.objECAD.Boards(0).nOtherOutlines - 1

                lineSeg = Nothing
                ' Other outlines are treated like keep-outs: their outline is mirrored and they
                ' swap sides.
                lineSeg = objRevisions.objECAD.Boards(0).OtherOutlines(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).OtherOutlines(l).Shape.Extrusions(0).Height
                If objRevisions.objECAD.Boards(0).OtherOutlines(l).OnTop Then
                    objRevisions.objECAD.Boards(0).OtherOutlines(l).OnTop = False
                    objRevisions.objECAD.Boards(0).OtherOutlines(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).OtherOutlines(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    objRevisions.objECAD.Boards(0).OtherOutlines(l).OnTop = True
                    objRevisions.objECAD.Boards(0).OtherOutlines(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).OtherOutlines(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'Route Keep-Ins
            For l = 0 To objRevisions.objECAD.Boards(0).nRouteKeepIns - 1

                lineSeg = Nothing
                ' Route keep-ins carry three side markers: OnTop, Shape.OnTop and
                ' RoutingLayerType. All three are switched together so that they agree after the
                ' swap.
                lineSeg = objRevisions.objECAD.Boards(0).RouteKeepIns(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).RouteKeepIns(l).Shape.Extrusions(0).Height
                If objRevisions.objECAD.Boards(0).RouteKeepIns(l).OnTop Then
                    objRevisions.objECAD.Boards(0).RouteKeepIns(l).OnTop = False
                    ' Unlike the lists above, the shape's own OnTop flag is also changed here.
                    objRevisions.objECAD.Boards(0).RouteKeepIns(l).Shape.OnTop = False
                    ' The routing layer follows the new side, so a top-side route area becomes a
                    ' bottom-side one.
                    objRevisions.objECAD.Boards(0).RouteKeepIns(l).RoutingLayerType = clsKeepout.RoutingLayers.eBottom
                    objRevisions.objECAD.Boards(0).RouteKeepIns(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).RouteKeepIns(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    objRevisions.objECAD.Boards(0).RouteKeepIns(l).OnTop = True
                    objRevisions.objECAD.Boards(0).RouteKeepIns(l).Shape.OnTop = True
                    ' A bottom-side route area becomes a top-side one. Any routing layer value
                    ' other than eTop or eBottom is still forced to eTop, because only OnTop is
                    ' tested.
                    objRevisions.objECAD.Boards(0).RouteKeepIns(l).RoutingLayerType = clsKeepout.RoutingLayers.eTop
                    objRevisions.objECAD.Boards(0).RouteKeepIns(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).RouteKeepIns(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'Route Keep-Outs
            For l = 0 To objRevisions.objECAD.Boards(0).nRouteKeepOuts - 1

                lineSeg = Nothing
                ' Route keep-outs update the same three side markers as route keep-ins.
                lineSeg = objRevisions.objECAD.Boards(0).RouteKeepOuts(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).RouteKeepOuts(l).Shape.Extrusions(0).Height
                If objRevisions.objECAD.Boards(0).RouteKeepOuts(l).OnTop Then
                    objRevisions.objECAD.Boards(0).RouteKeepOuts(l).OnTop = False
                    objRevisions.objECAD.Boards(0).RouteKeepOuts(l).Shape.OnTop = False
                    ' The layer value is taken from the clsKeepout enumeration for both route
                    ' keep-ins and route keep-outs.
                    objRevisions.objECAD.Boards(0).RouteKeepOuts(l).RoutingLayerType = clsKeepout.RoutingLayers.eBottom
                    objRevisions.objECAD.Boards(0).RouteKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).RouteKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    objRevisions.objECAD.Boards(0).RouteKeepOuts(l).OnTop = True
                    objRevisions.objECAD.Boards(0).RouteKeepOuts(l).Shape.OnTop = True
                    objRevisions.objECAD.Boards(0).RouteKeepOuts(l).RoutingLayerType = clsKeepout.RoutingLayers.eTop
                    objRevisions.objECAD.Boards(0).RouteKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).RouteKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'Silkscreen Keep-Outs
            For l = 0 To objRevisions.objECAD.Boards(0).nSilkKeepOuts - 1

                lineSeg = Nothing
                ' Silkscreen keep-outs update only OnTop and the Z range. Their Shape.OnTop and
                ' any layer value are not touched.
                lineSeg = objRevisions.objECAD.Boards(0).SilkKeepOuts(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).SilkKeepOuts(l).Shape.Extrusions(0).Height
                If objRevisions.objECAD.Boards(0).SilkKeepOuts(l).OnTop Then
                    objRevisions.objECAD.Boards(0).SilkKeepOuts(l).OnTop = False
                    objRevisions.objECAD.Boards(0).SilkKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).SilkKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    objRevisions.objECAD.Boards(0).SilkKeepOuts(l).OnTop = True
                    objRevisions.objECAD.Boards(0).SilkKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).SilkKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'TestPoint Keep-Outs
            For l = 0 To objRevisions.objECAD.Boards(0).nTestPKeepOuts - 1

                lineSeg = Nothing
                ' Test point keep-outs use the same reflect-and-swap steps.
                lineSeg = objRevisions.objECAD.Boards(0).TestPKeepOuts(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).TestPKeepOuts(l).Shape.Extrusions(0).Height
                If objRevisions.objECAD.Boards(0).TestPKeepOuts(l).OnTop Then
                    objRevisions.objECAD.Boards(0).TestPKeepOuts(l).OnTop = False
                    objRevisions.objECAD.Boards(0).TestPKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).TestPKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    objRevisions.objECAD.Boards(0).TestPKeepOuts(l).OnTop = True
                    objRevisions.objECAD.Boards(0).TestPKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).TestPKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'Trace Keep-Outs
            For l = 0 To objRevisions.objECAD.Boards(0).nTraceKeepOuts - 1

                lineSeg = Nothing
                ' Trace keep-outs use the same reflect-and-swap steps.
                lineSeg = objRevisions.objECAD.Boards(0).TraceKeepOuts(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).TraceKeepOuts(l).Shape.Extrusions(0).Height
                If objRevisions.objECAD.Boards(0).TraceKeepOuts(l).OnTop Then
                    objRevisions.objECAD.Boards(0).TraceKeepOuts(l).OnTop = False
                    objRevisions.objECAD.Boards(0).TraceKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).TraceKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    objRevisions.objECAD.Boards(0).TraceKeepOuts(l).OnTop = True
                    objRevisions.objECAD.Boards(0).TraceKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).TraceKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'Via Keep-Outs
            For l = 0 To objRevisions.objECAD.Boards(0).nViaKeepOuts - 1

                lineSeg = Nothing
                ' Via keep-outs use the same reflect-and-swap steps.
                lineSeg = objRevisions.objECAD.Boards(0).ViaKeepOuts(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).ViaKeepOuts(l).Shape.Extrusions(0).Height
                If objRevisions.objECAD.Boards(0).ViaKeepOuts(l).OnTop Then
                    objRevisions.objECAD.Boards(0).ViaKeepOuts(l).OnTop = False
                    objRevisions.objECAD.Boards(0).ViaKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).ViaKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    objRevisions.objECAD.Boards(0).ViaKeepOuts(l).OnTop = True
                    objRevisions.objECAD.Boards(0).ViaKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).ViaKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'Soldermask Keep-Outs
            For l = 0 To objRevisions.objECAD.Boards(0).nSoldermaskKeepOuts - 1

                lineSeg = Nothing
                ' Soldermask keep-outs are the last keep-out list handled.
                lineSeg = objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(l).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

                Dim CompHeight As Double = objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(l).Shape.Extrusions(0).Height
                If objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(l).OnTop Then
                    objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(l).OnTop = False
                    objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMin
                    objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMin - CompHeight
                Else
                    objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(l).OnTop = True
                    objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(l).Shape.Extrusions(0).zMax = BoardZMax + CompHeight
                    objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(l).Shape.Extrusions(0).zMin = BoardZMax
                End If

            Next

            'Components
            For i = 0 To objRevisions.objECAD.Boards(0).nComponents - 1

                lineSeg = Nothing
                ' For components, only the outline of the first extrusion is mirrored. No OnTop
                ' flag or Z range is changed here.
                lineSeg = objRevisions.objECAD.Boards(0).Components(i).Shape.Extrusions(0).LineSegments

                If Not (lineSeg Is Nothing) Then
                    For z = 0 To lineSeg.Length - 1
                        RotateSegment(lineSeg(z).x1, lineSeg(z).y1, lineSeg(z).x2, lineSeg(z).y2, lineSeg(z).IncludeAngle, 0)
                    Next
                End If

            Next

        End If
    End Sub

    ''' <summary>
    ''' Rotates the segment's two end points counter-clockwise about the origin by RotationAngle
    ''' degrees, then negates both X values and the include angle. All coordinates are returned
    ''' through the ByRef arguments.
    ''' </summary>
    Private Sub RotateSegment(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef IncludeAngle As Double, ByVal RotationAngle As Double)
        'RotateSegment - Rotates the specified segment about the origin

        'Arguments - x/y - The x/y coordinate of the selected segment
        '-IncludeAngle - The Merged IncludeAngle between associated segments
        '-RotationAngle - The angle by which to rotate the selected segment

        Dim blnNewFormat As Boolean = False     'Temp fix to handle new format start and end positions on segments
        ' All four results are computed into temporaries before anything is written back. Temp_y1
        ' needs the original x1, so overwriting x1 first would corrupt y1; the same holds for x2
        ' and y2.
        Dim Temp_x1 As Double                   'Temp variable for the x-coordinate of the first vertex of the selected segment
        Dim Temp_y1 As Double                   'Temp variable for the y-coordinate of the first vertex of the selected segment
        Dim Temp_x2 As Double                   'Temp variable for the x-coordinate of the second vertex of the selected segment
        Dim Temp_y2 As Double                   'Temp variable for the y-coordinate of the second vertex of the selected segment

        ' An angle of exactly 360 returns with every argument unchanged, skipping the mirror step
        ' as well. Any other value, including 0 and 720, goes through the full rotate-and-mirror
        ' path.
        If RotationAngle <> 360 Then

            'Convert RotationAngle from degrees to radians
            RotationAngle = RotationAngle / 180 * Math.PI

            'Rotate selected segment about the origin
            Temp_x1 = CSng(x1 * Math.Cos(RotationAngle) - y1 * Math.Sin(RotationAngle))
            ' CSng rounds each result to single precision before it is stored back as a Double.
            ' Even with a rotation of 0, a coordinate of 0.1 comes back as about
            ' 0.100000001490116.
            Temp_y1 = CSng(y1 * Math.Cos(RotationAngle) + x1 * Math.Sin(RotationAngle))
            ' The second end point uses the same rotation so that the segment keeps its length.
            ' For example, rotating by 90 degrees takes (1, 0) to about (0, 1), apart from a tiny
            ' cosine residue.
            Temp_x2 = CSng(x2 * Math.Cos(RotationAngle) - y2 * Math.Sin(RotationAngle))
            Temp_y2 = CSng(y2 * Math.Cos(RotationAngle) + x2 * Math.Sin(RotationAngle))

            ' blnNewFormat is False as declared and is never changed, so the mirror step below
            ' runs on every call that passes the 360 check.
            If blnNewFormat = False Then
                ' Negating X reflects both end points across the Y axis. For example, (4, 1)-(6,
                ' 3) becomes (-4, 1)-(-6, 3).
                Temp_x1 = -Temp_x1
                Temp_x2 = -Temp_x2
                ' A reflection reverses the sweep direction of an arc, so the sign of the include
                ' angle is flipped. For example, 45 becomes -45, and 0 stays 0 for straight lines.
                IncludeAngle = -IncludeAngle            'Switch IncludeAngle for CW arcs also
            End If

            ' The caller's variables are updated only at this point, once all four new values are
            ' ready.
            x1 = Temp_x1
            y1 = Temp_y1
            x2 = Temp_x2
            y2 = Temp_y2

        End If

    End Sub

End Class
