Namespace cwPropertiesCtl
    ''' <summary>
    ''' A component (package). Name and part number can be edited once EnableControl(True) is called;
    ''' UpdateComponentObject writes them into the component last shown.
    ''' </summary>
    Public Class ctlComponent
        Inherits ctlFields

        Public Enum PropDisplayStyle
            ciFlat
        End Enum

        Private Shared ReadOnly EditFields() As String = {"Name", "Part number"}
        Private Shared ReadOnly LibraryFields() As String = {"Library ID", "CAD file", "CAD configuration"}
        Private objComponent As clsComponent
        Private bEnabled As Boolean

        Public Sub New()
            MyBase.New("Name", "Part number", "Type", "Height", "RefDes prefix", "Instances", "Library ID", "CAD file", "CAD configuration")
        End Sub

        ''' <summary>The grid is the flat layout, the only one there is.</summary>
        Public Sub SetDisplayMode(ByVal style As PropDisplayStyle)
        End Sub

        Public Sub EnableControl(ByVal enable As Boolean)
            bEnabled = enable
            SetEditable(enable, EditFields)
        End Sub

        Public Sub HideCWLibrarySpecificControls()
            SetFieldsVisible(False, LibraryFields)
        End Sub

        ''' <summary>bReadOnly locks the fields for this component only.</summary>
        Public Sub ShowComponent(ByVal comp As clsComponent, ByVal bReadOnly As Boolean)
            objComponent = comp
            SetEditable(bEnabled AndAlso Not bReadOnly AndAlso comp IsNot Nothing, EditFields)
            If comp Is Nothing Then ShowValues() : Exit Sub
            ShowValues(comp.Name, comp.PartNumber, comp.Type, comp.Height, comp.RefDesPrefix, comp.nInstances, comp.ID, comp.CADPath, comp.CADConfig)
        End Sub

        Public Sub UpdateComponentObject()
            If objComponent Is Nothing Then Exit Sub
            objComponent.Name = FieldText("Name")
            objComponent.PartNumber = FieldText("Part number")
        End Sub
    End Class
End Namespace
