Namespace cwPropertiesCtl
    ''' <summary>A copper pad; pads are numbered through the layers in stack order.</summary>
    Public Class ctlPad
        Inherits ctlFields

        Public Sub New()
            MyBase.New("Name", "X", "Y", "Side", "Rotation")
        End Sub

        Public Sub LoadUDT(ByVal objRevision As clsRevision, ByVal index As Integer, ByVal mode As Integer)
            Dim p As clsPad = GetItem(objRevision.objECAD, "PD", index)
            If p Is Nothing Then ShowValues() : Exit Sub
            ShowValues(p.Name, p.Xpos, p.Ypos, SideText(p.OnTop), p.Shape.Rotation)
        End Sub
    End Class
End Namespace
