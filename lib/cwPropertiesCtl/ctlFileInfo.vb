Namespace cwPropertiesCtl
    ''' <summary>File information of the loaded design: names, source file and revision count.</summary>
    Public Class ctlFileInfo
        Inherits ctlFields

        Public Sub New()
            MyBase.New("Board name", "CAD file", "Revisions", "Latest by", "Boards", "Layers")
        End Sub

        ''' <summary>mode is the host id passed by every panel load; it does not change this panel.</summary>
        Public Sub LoadUDT(ByVal objRevisions As clsECADRevisions, ByVal mode As Integer)
            Dim objECAD As clsUDTDEF = objRevisions.latest.objECAD
            ShowValues(objRevisions.BoardName, objRevisions.MCADNativeFilePath, objRevisions.Revisions.Length,
                       objRevisions.latest.Owner, objECAD.nBoards, objECAD.nLayers)
        End Sub
    End Class
End Namespace
