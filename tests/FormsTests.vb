Imports Xunit
Imports swCADFunc

<Collection("host")>
Public Class FormsTests

    ''' <summary>
    ''' The export wizard (in a host form), the properties form and the orientation prompt open and
    ''' show on this display: no exception and no message box (a timer closes and records any other
    ''' form that opens, a modal box included).
    ''' </summary>
    <Fact>
    Public Sub FormsOpenWithoutErrorOrMessageBox()
        Dim problems As New List(Of String)
        Dim ours As New List(Of Form)
        Dim onError As Threading.ThreadExceptionEventHandler = Sub(s, e) problems.Add(e.Exception.ToString())
        AddHandler Application.ThreadException, onError
        Dim watch As New Timer With {.Interval = 200}
        AddHandler watch.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If Not ours.Contains(f) Then problems.Add("message box: " & f.Text) : f.Close()
                                   Next
                               End Sub
        watch.Start()
        Try
            ' The properties form asks the library for the host window on load.
            clsSWFunc.CreateInstance(Nothing)

            Dim host As New Form
            host.Controls.Add(New ctlExportWizard())
            For Each f As Form In {host, New frmSWProperties(), New frmOrientation2()}
                ours.Add(f)
                f.Show()
                For i As Integer = 1 To 5
                    Application.DoEvents()
                    Threading.Thread.Sleep(50)
                Next
                Assert.True(f.Visible, f.GetType().Name & " is not shown")
                f.Close()
            Next
        Finally
            watch.Stop()
            RemoveHandler Application.ThreadException, onError
        End Try
        Assert.Empty(problems)
    End Sub

End Class
