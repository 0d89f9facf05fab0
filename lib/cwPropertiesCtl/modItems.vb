Namespace cwPropertiesCtl
    ''' <summary>
    ''' The model items listed under one tree node type, in list order, so that item cptID - 1 of a
    ''' node is index cptID - 1 here. Traces, filled areas and pads are taken layer by layer,
    ''' as the tree numbers them.
    ''' </summary>
    Friend Module modItems
        Friend Function GetItems(ByVal objECAD As clsUDTDEF, ByVal nodeType As String) As Object()
            If objECAD Is Nothing Then Return New Object() {}
            If nodeType = "LY" Then Return Part(objECAD.Layers, objECAD.nLayers)
            If nodeType = "TR" OrElse nodeType = "FA" OrElse nodeType = "PD" Then
                Dim items As New List(Of Object)
                For Each lay As clsLayer In Part(objECAD.Layers, objECAD.nLayers)
                    Select Case nodeType
                        Case "TR" : items.AddRange(Part(lay.Traces, lay.nTraces))
                        Case "FA" : items.AddRange(Part(lay.FilledAreas, lay.nFilledAreas))
                        Case Else : items.AddRange(Part(lay.Pads, lay.nPads))
                    End Select
                Next
                Return items.ToArray()
            End If
            If objECAD.nBoards = 0 Then Return New Object() {}
            Dim b As clsBoard = objECAD.Boards(0)
            Select Case nodeType
                Case "CO" : Return Part(b.Components, b.nComponents)
                Case "NH" : Return Part(b.NonPlatedHoles, b.nNonPlatedHoles)
                Case "PH" : Return Part(b.PlatedHoles, b.nPlatedHoles)
                Case "CK" : Return Part(b.CompKeepOuts, b.nCompKeepOuts)
                Case "RK" : Return Part(b.RouteKeepOuts, b.nRouteKeepOuts)
                Case "VK" : Return Part(b.ViaKeepOuts, b.nViaKeepOuts)
                Case "TK" : Return Part(b.TraceKeepOuts, b.nTraceKeepOuts)
                Case "PK" : Return Part(b.TestPKeepOuts, b.nTestPKeepOuts)
                Case "SK" : Return Part(b.SilkKeepOuts, b.nSilkKeepOuts)
                Case "HK" : Return Part(b.HoleKeepOuts, b.nHoleKeepOuts)
                Case "CI" : Return Part(b.CompKeepIns, b.nCompKeepIns)
                Case "RI" : Return Part(b.RouteKeepIns, b.nRouteKeepIns)
                Case "OO" : Return Part(b.OtherOutlines, b.nOtherOutlines)
                Case "NN" : Return Part(b.Notes, b.nNotes)
            End Select
            Return New Object() {}
        End Function

        ''' <summary>Item index of the list, or Nothing when the index is outside it.</summary>
        Friend Function GetItem(ByVal objECAD As clsUDTDEF, ByVal nodeType As String, ByVal index As Integer) As Object
            Dim items() As Object = GetItems(objECAD, nodeType)
            Return If(index >= 0 AndAlso index < items.Length, items(index), Nothing)
        End Function

        Friend Function FirstExtrusion(ByVal item As clsBaseComponent) As clsExtrusion
            If item.Shape Is Nothing OrElse item.Shape.nExtrusions = 0 Then Return Nothing
            Return item.Shape.Extrusions(0)
        End Function

        Friend Function FirstSegment(ByVal item As clsBaseComponent) As clsLineSegment
            Dim ext As clsExtrusion = FirstExtrusion(item)
            If ext Is Nothing OrElse ext.nLineSegments = 0 Then Return Nothing
            Return ext.LineSegments(0)
        End Function

        ''' <summary>The first n entries of a counted model array (Nothing = empty).</summary>
        Private Function Part(ByVal arr As Array, ByVal n As Integer) As Object()
            If arr Is Nothing Then Return New Object() {}
            Return arr.Cast(Of Object)().Take(Math.Min(n, arr.Length)).ToArray()
        End Function
    End Module
End Namespace
