' The revisions of one ECAD design and the items picked in the ECAD tree.
Namespace cwUDTDEF

    Public Class clsECADRevisions

        ' committed/eBuildOK: the build goes on; cancelled/eBuildCancelledByUser: the user stopped it.
        Public Enum eBuildStage
            committed = 0
            eBuildOK = 0
            failed = 1
            cancelled = 2
            eBuildCancelledByUser = 2
            eBuildCancelledDubugging = 3
        End Enum

        Public Property Revisions As clsRevision()
        Public Property BoardName As String = ""
        Public Property MCADNativeFilePath As String = ""
        Public Property BuildStage As eBuildStage = eBuildStage.committed
        Public Property selectedItems As New List(Of clsSelectedItem)

        Public Sub New()
            Revisions = {New clsRevision}
        End Sub

        ' Newest revision.
        Public ReadOnly Property latest As clsRevision
            Get
                Return Revisions(Revisions.Length - 1)
            End Get
        End Property

        ' Model of the newest revision.
        Public Property objECAD As clsUDTDEF
            Get
                Return latest.objECAD
            End Get
            Set(value As clsUDTDEF)
                latest.objECAD = value
            End Set
        End Property

        Public ReadOnly Property nSelectedItems As Integer
            Get
                Return If(selectedItems Is Nothing, 0, selectedItems.Count)
            End Get
        End Property
    End Class

    Public Class clsRevision
        Public Enum RevisionOwner
            ECAD = 0
            MCAD = 1
        End Enum

        Public Property objECAD As New clsUDTDEF
        Public Property Owner As RevisionOwner = RevisionOwner.ECAD
    End Class

    ' One node picked in the ECAD tree: nodeType is the two-letter node code, cptID and instID are 1-based (0 = group/component).
    Public Class clsSelectedItem
        Public Property revisionID As Integer
        Public Property nodeType As String = ""
        Public Property cptID As Integer
        Public Property instID As Integer
    End Class

End Namespace
