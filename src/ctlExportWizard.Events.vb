' Declares the public events that ctlExportWizard, a UserControl, offers to its host for feature
' highlighting, wizard completion, board face selection, filling the modified holes list,
' generating hole feature names and reading a stored custom name or check box.
Partial Public Class ctlExportWizard
    Inherits System.Windows.Forms.UserControl
    '************************************************************************
    '* MODULE: ctlExportWizard                                               
    '* 
    '************************************************************************

    Private WithEvents grdEditFeatureInstances As System.Windows.Forms.DataGridView

#Region "Events"
    '*********************************************************************
    Public Event HighlighFeature As HighlighFeatureEventHandler
    Public Event WizardCompleted As WizardCompletedEventHandler

    Public Event BoardFaceSelected As BoardFaceSelectedEventHandler

    Public Event FillModifiedHolesList As FillModifiedHolesListEventHandler
    Public Event GenerateNamesForHoleFeatures As GenerateNamesForHoleFeaturesEventHandler


    ''' <summary>
    ''' In Visual Basic, RaiseEvent does nothing when no handler is attached, so code raising these
    ''' events cannot count on any handler having run.
    ''' </summary>
    Public Event GetCustomNameFromStorage As GetCustomNameFromStorageEventHandler
    Public Event GetCheckBoxFromStorage As GetCheckBoxFromStorageEventHandler


#End Region

#Region "Variables"
    '*********************************************************************

#End Region

End Class
