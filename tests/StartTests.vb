Imports SolidWorks.Interop.sldworks
Imports Xunit
Imports swCADFunc

<Collection("host")>
Public Class StartTests

    ''' <summary>
    ''' A part opened after CreateInstance gets its handler: with the export wizard shown, a face picked
    ''' in it reaches AddSelectionToTaskPane, which takes it (the handler then names it "TopFace").
    ''' </summary>
    <Fact>
    Public Sub DocumentOpenedAfterCreateInstanceFeedsSelectionsToTaskPane()
        Dim app As New SldWorks("StartTests.Host") With {.Visible = False}
        Dim f = clsSWFunc.CreateInstance(app)
        Dim part As ModelDoc2 = app.NewPart()
        part.Extension.SelectByID2("Front Plane", "PLANE", 0, 0, 0, False, 0, Nothing, 0)
        part.SketchManager.InsertSketch(True)
        part.SketchManager.CreateCircleByRadius(0, 0, 0, 0.01)
        part.SketchManager.InsertSketch(True)
        Dim boss As Feature = part.FeatureManager.FeatureExtrusion2(True, False, False, 0, 0, 0.002, 0, False, False, False, False, 0, 0, False, False, False, False, True, True, True, 0, 0, False)
        Dim face As Object = boss.GetFaces()(0)
        Try
            Assert.True(f.ShowExportWizard(False))
            face.Select2(False, 0)
            Assert.Same(face, CType(part, PartDoc).GetEntityByName("TopFace", 2))
        Finally
            f.RemoveExportWizard()
            app.ExitApp()
        End Try
    End Sub

    ''' <summary>
    ''' Instance() without CreateInstance finds the running host by its ProgID and uses it.
    ''' </summary>
    <Fact>
    Public Sub InstanceConnectsToRunningHost()
        GetType(clsSWFunc).GetField("mInstance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        Dim app As New SldWorks() With {.Visible = False}
        Dim part As ModelDoc2 = app.NewPart()
        Try
            Assert.Equal(part.GetTitle(), clsSWFunc.Instance().GetActiveDocName())
        Finally
            app.ExitApp()
        End Try
    End Sub

    ''' <summary>
    ''' Instance() with no host running and none that can be started (its executable is missing) gives up
    ''' after its minute of polling instead of waiting for ever.
    ''' </summary>
    <Fact>
    Public Sub InstanceGivesUpWhenNoHostCanBeStarted()
        GetType(clsSWFunc).GetField("mInstance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        Dim progId As String = cwOPTDEF.clsOptions.OEMProgId
        cwOPTDEF.clsOptions.OEMProgId = "StartTests.NoHost"
        cwOPTDEF.clsOptions.Instance.CADExecPath = IO.Path.Combine(IO.Path.GetTempPath(), "nohost", "nohost.exe")
        Dim t As New Threading.Thread(Sub() clsSWFunc.Instance()) With {.IsBackground = True}
        Try
            t.Start()
            Assert.True(t.Join(120000))
        Finally
            cwOPTDEF.clsOptions.OEMProgId = progId
            cwOPTDEF.clsOptions.Instance.CADExecPath = ""
        End Try
    End Sub

End Class
