Namespace cwPropertiesCtl
    ''' <summary>
    ''' A placed instance of a component. The reference designator can be edited; UpdateObjECAD
    ''' writes it into the instance last loaded.
    ''' </summary>
    Public Class ctlInstance
        Inherits ctlFields

        Private objInstance As clsInstance
        Private objComponent As clsComponent

        Public Sub New()
            MyBase.New("Reference designator", "Component", "Part number", "X", "Y", "Z", "Rotation", "Side", "Height", "CAD feature")
        End Sub

        ''' <summary>cptIndex/instIndex are 0-based; bReadOnly locks the reference designator; b2 does not change this panel.</summary>
        Public Sub LoadObjECAD(ByVal objRevision As clsRevision, ByVal cptIndex As Integer, ByVal instIndex As Integer,
                               ByVal bReadOnly As Boolean, ByVal b2 As Boolean, ByVal mode As Integer)
            objComponent = GetItem(objRevision.objECAD, "CO", cptIndex)
            objInstance = Nothing
            If objComponent IsNot Nothing AndAlso instIndex >= 0 AndAlso instIndex < objComponent.nInstances Then
                objInstance = objComponent.Instances(instIndex)
            End If
            SetEditable(Not bReadOnly AndAlso objInstance IsNot Nothing, "Reference designator")
            ShowInstance()
        End Sub

        Private Sub ShowInstance()
            If objInstance Is Nothing Then ShowValues() : Exit Sub
            With objInstance
                ShowValues(.RefDes, objComponent.Name, objComponent.PartNumber, .Xpos, .Ypos, .Zpos, .Rotation,
                           SideText(.OnTop), .InstanceHeight, .AssociatedCADFeature)
            End With
        End Sub

        ''' <summary>bRefresh shows the instance again after writing, as the model now holds it.</summary>
        Public Sub UpdateObjECAD(ByVal bRefresh As Boolean)
            If objInstance Is Nothing Then Exit Sub
            Dim refDes As String = FieldText("Reference designator").Trim()
            ' an empty designator is refused, as the tree's rename refuses it, and the one held is shown again
            If refDes = "" Then ShowInstance() : Exit Sub
            objInstance.RefDes = refDes
            If bRefresh Then ShowInstance()
        End Sub
    End Class
End Namespace
