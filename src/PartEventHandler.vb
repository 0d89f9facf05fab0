' Connects a SolidWorks part document to the add-in: each new selection and each newly added
' feature is passed to the task pane. When the task pane accepts a selected face, that face is
' given the entity name "TopFace". Init stores the part, document, app and add-in references that
' the handlers use; ClearObjects drops them again.
Imports SolidWorks.Interop.swconst

Public Class PartEventHandler
    Inherits DocumentEventHandler

    Private WithEvents iPart As SolidWorks.Interop.sldworks.PartDoc

    Public Overrides Function Init(ByVal sw As SolidWorks.Interop.sldworks.SldWorks, _
                  ByVal addin As clsSWFunc, _
                  ByVal model As SolidWorks.Interop.sldworks.ModelDoc2) As Boolean

        userAddin = addin
        iPart = model
        iDocument = iPart
        iSwApp = sw

    End Function

    Public Function PartDoc_DestroyNotify() As Integer

        userAddin.RemoveExportWizard()

        DetachEventHandlers()

    End Function

    Public Function PartDoc_NewSelectionNotify() As Integer

        NewSelectionMadeOrAdded()

    End Function

    Private Sub NewSelectionMadeOrAdded()
        Dim iSelMgr As SolidWorks.Interop.sldworks.SelectionMgr
        iSelMgr = iPart.SelectionManager
        Dim selCount As Long = iSelMgr.GetSelectedObjectCount()

        Dim i As Long

        ' Selection manager indices are 1-based, so the loop runs 1 to selCount.
        For i = 1 To selCount
            Dim selType As Long = iSelMgr.GetSelectedObjectType2(i)
            Dim selectedObject As Object = iSelMgr.GetSelectedObject5(i)
            Dim swTopFace As SolidWorks.Interop.sldworks.Face2

            Dim boolAdded As Boolean = userAddin.AddSelectionToTaskPane(selectedObject, selType)

            '--- Check and reset the TopFace, if necessary
            If (swSelectType_e.swSelFACES = selType) And boolAdded Then
                swTopFace = iPart.GetEntityByName("TopFace", swSelectType_e.swSelFACES)
                If Not IsNothing(swTopFace) Then iPart.DeleteEntityName(swTopFace)
                iPart.SetEntityName(selectedObject, "TopFace")
            End If


        Next i

    End Sub

    Public Function PartDoc_AddItemNotify(ByVal EntityType As Integer, ByVal itemName As String) As Integer

        Dim swFeat As SolidWorks.Interop.sldworks.Feature
        ' Only feature additions are forwarded, passing the feature's type name in place of a
        ' selection type.
        If EntityType = swNotifyEntityType_e.swNotifyFeature Then
            swFeat = iPart.FeatureByName(itemName)
            If Not swFeat Is Nothing Then
                userAddin.AddSelectionToTaskPane(swFeat, swFeat.GetTypeName)
            End If
        End If

    End Function

    ''' <summary>
    ''' Releases every reference that Init set.
    ''' </summary>
    Public Sub ClearObjects()

        userAddin = Nothing
        iPart = Nothing
        iDocument = Nothing
        iSwApp = Nothing

    End Sub

End Class
