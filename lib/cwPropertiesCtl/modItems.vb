Namespace cwPropertiesCtl
    Friend Module modItems
        ' the items of a tree node type, as the tree lists them (clsUDTDEF.GetItems)
        Friend Function GetItems(ByVal objECAD As clsUDTDEF, ByVal nodeType As String) As Object()
            If objECAD Is Nothing Then Return New Object() {}
            Return objECAD.GetItems(nodeType)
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
    End Module
End Namespace
