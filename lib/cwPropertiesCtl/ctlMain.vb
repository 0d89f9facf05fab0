Namespace cwPropertiesCtl
    ''' <summary>Container type of the properties panel kept by the CAD-side functions.</summary>
    Public Class ctlMain
        Inherits UserControl
    End Class
End Namespace
