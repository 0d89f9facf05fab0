Namespace cwOPTDEF

    ''' <summary>The per-user copy of the options: the ecadopt.xml in clsOptions.OptionsFolder, held by clsOptions.Instance.</summary>
    Public Class clsLocalOptions

        Private Shared m_Instance As clsLocalOptions

        Public Shared Function Instance() As clsLocalOptions
            If m_Instance Is Nothing Then m_Instance = New clsLocalOptions
            Return m_Instance
        End Function

        ''' <summary>Takes every option found in an admin (shared) ecadopt.xml into the options in use.</summary>
        Public Sub CopyAdminOptionsToLocalInstanceObject(ByVal adminFile As String)
            clsOptions.Instance.LoadFrom(adminFile)
        End Sub

        ''' <summary>Writes the options in use to the per-user ecadopt.xml.</summary>
        Public Sub Save()
            clsOptions.Instance.Save()
        End Sub

    End Class

    ''' <summary>Board face picked for the alignment; clsOptions.SelectBoardFace = swUnknown means "don't ask".</summary>
    Public Class ctlBoardFace
        Public Enum etlBoardFace
            swUnknown = 0
        End Enum
    End Class

End Namespace
