Imports Xunit
Imports swCADFunc
Imports cwOPTDEF
Imports cwUDTDEF
Imports SolidWorks.Interop.sldworks
Imports CT = swCADFunc.Tests.ComponentsTests

<Collection("host")>
Public Class ViewNotesTests

    ' an assembly aligned 1 (board in XY) with R1-1 and U1-1 on top and C1-1 below, its host names kept; then a
    ' fresh library instance, as when the saved assembly is opened again
    Private Shared Function Board(ByRef f As clsSWFunc, Optional ByRef app As SldWorks = Nothing) As Object
        app = New SldWorks()
        f = clsSWFunc.CreateInstance(app)
        Dim comps As clsBaseComponent() = {CT.Comp("RES", CT.MakePart(app, "R1.sldprt", ""), "R1", 10, 20, True, 0),
                                           CT.Comp("IC", CT.MakePart(app, "U1.sldprt", ""), "U1", 30, 40, True, 90),
                                           CT.Comp("CAP", CT.MakePart(app, "C1.sldprt", ""), "C1", 50, 10, False, 0)}
        Dim asm As Object = app.NewAssembly()
        Dim naming = clsOptions.Instance.FeatureTreeName
        clsOptions.Instance.FeatureTreeName = 0
        Try
            Assert.True(f.AddComponentsToAssembly(comps, "", False, "", False, False))
        Finally
            clsOptions.Instance.FeatureTreeName = naming
        End Try
        f = clsSWFunc.CreateInstance(app)
        Return asm
    End Function

    Private Shared Function Notes(asm As Object) As List(Of String)
        Dim l As New List(Of String)
        Dim a = asm.GetFirstAnnotation2()
        Do Until a Is Nothing
            l.Add(a.GetSpecificAnnotation().GetText() & " " & String.Join(" ", CType(a.GetPosition(), Double()).Select(Function(v) Math.Round(v * 10000) / 10)))
            a = a.GetNext()
        Loop
        Return l
    End Function

    <Fact>
    Public Sub ZoomsAndSelectsByNameAndByTheStoredAlignment()
        Dim f As clsSWFunc = Nothing
        Dim asm = Board(f)
        Dim views As List(Of String) = asm.ViewLog

        Assert.True(f.ZoomByName("U1-1", True, False))
        Assert.Equal("U1-1", asm.SelectionManager.GetSelectedObject5(1).Name2)
        Assert.Equal({"View swFrontView", "ZoomToFit", "ZoomToSelection 1"}, views)
        Assert.False(f.ZoomByName("Q9-1", True, False))

        views.Clear()
        Assert.True(f.ZoomToBack() And f.ZoomToFront() And f.ZoomIsometric() And f.ZoomExtents() And f.ZoomToSelection())
        Assert.Equal({"View swBackView", "ZoomToFit", "View swFrontView", "ZoomToFit", "View *Isometric", "ZoomToFit", "ZoomToFit", "ZoomToSelection 1"}, views)
        ' a bottom component turns the view to the back
        views.Clear()
        Assert.True(f.ZoomByName("R1-1", False, False))
        Assert.Equal("View swBackView", views(0))
        f.ClearComponentSelection()
        Assert.Equal(0, asm.SelectionManager.GetSelectedObjectCount())
    End Sub

    <Fact>
    Public Sub AnnotatesOneBoardSideAndDeletesTheNotes()
        Dim f As clsSWFunc = Nothing, app As SldWorks = Nothing
        Dim asm = Board(f, app)
        Dim err = ""
        ' top side by reference designator, at the centre of each component's box (mm)
        Assert.Equal(0, CInt(f.AddAssyAnnotations(0, 0, 0, False, True, err)))
        Assert.Equal({"R1 12 21 0.5", "U1 29 42 0.5"}, Notes(asm))
        ' bottom side by name and part number, read from the part's properties
        Dim cap = asm.GetComponentByName("C1-1").GetModelDoc2()
        cap.AddCustomInfo3("", "CW_Name", 30, "CAP") : cap.AddCustomInfo3("", "CW_Number", 30, "C-100")
        Assert.Equal(0, CInt(f.AddAssyAnnotations(1, 3, 3, True, False, err)))
        Assert.Equal("CAP(C-100) 48 11 -0.5", Notes(asm)(2))

        Assert.True(f.DeleteAnnotations())
        Assert.Empty(Notes(asm))
        ' a cancelled scan places nothing and is reset for the next one
        f.CancelledScan = True
        Assert.Equal(0, CInt(f.AddAssyAnnotations(0, 0, 0, False, True, err)))
        Assert.Empty(Notes(asm))
        Assert.False(f.CancelledScan)
        ' a component without a box (an empty part) is passed over, the others still get their notes
        Dim empty As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".sldprt")
        Dim part As ModelDoc2 = app.NewPart()
        part.SaveAs4(empty, 0, 1, 0, 0)
        app.CloseDoc(part.GetTitle())
        app.ActivateDoc(asm.GetTitle())
        asm.AddComponents3({empty}, New Double() {}, Nothing)
        Assert.Equal(0, CInt(f.AddAssyAnnotations(0, 0, 0, False, True, err)))
        Assert.Equal(2, Notes(asm).Count)
    End Sub

    <Fact>
    Public Sub AddsANoteAtAPointAndAnECADNote()
        Dim app As New SldWorks()
        Dim f = clsSWFunc.CreateInstance(app)
        Dim asm As Object = app.NewAssembly()
        Assert.True(f.AddAnnotation(1, 2, 3, "TP1", True))
        Assert.True(f.AddAnnotation(New clsNote With {.Text = "REV A", .Xpos = 5, .Ypos = 6, .Height = 2}, False))
        Assert.True(f.AddAnnotation(New clsNote With {.Text = "HIDDEN", .filterStatus = clsInstance.enmFilterStatus.FILTERED_OUT}, False))
        Assert.Equal({"TP1 1 2 3", "REV A 5 6 0"}, Notes(asm))
        Dim a = asm.GetFirstAnnotation2().GetNext()
        Assert.Equal(0.002, a.GetTextFormat(0).CharHeight, 9)
    End Sub

End Class
