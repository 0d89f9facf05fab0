Imports System.IO
Imports Xunit
Imports swCADFunc
Imports cwOPTDEF
Imports cwUDTDEF
Imports SolidWorks.Interop.sldworks
Imports CT = cwUDTDEF.clsBaseComponent.ComponentType
Imports ST = cwUDTDEF.clsLineSegment.enumsegType

''' <summary>
''' The assembly of the export and update tests: a board part built by the library's build jobs
''' (outline 100 x 80 x 1.6 mm, two plated holes and one unplated, one keep-out on top) and two
''' component parts (R1 at 20,30 on top, U1 at 60,40), all placed by the host stand-in.
''' </summary>
Public Class ExportStand
    Public ReadOnly App As New SldWorks()
    Public ReadOnly Func As clsSWFunc
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Feedback As New List(Of String)
    Public Assy As ModelDoc2
    Public BoardPath As String

    Public Sub New()
        Directory.CreateDirectory(Dir)
        clsOptions.OptionsFolder = Dir
        Func = clsSWFunc.CreateInstance(App)
        AddHandler Func.SendFeedback, Sub(m, i) Feedback.Add(m)
    End Sub

    Public Shared Function Rect(x1 As Double, y1 As Double, x2 As Double, y2 As Double, zMin As Double, zMax As Double, Optional ext As clsExtrusion = Nothing) As clsExtrusion
        If ext Is Nothing Then ext = New clsExtrusion
        Dim p = {x1, y1, x2, y1, x2, y2, x1, y2}
        For i = 0 To 3
            ext.AddExistingLineSegment(New clsLineSegment With {.x1 = p(2 * i), .y1 = p(2 * i + 1), .x2 = p((2 * i + 2) Mod 8), .y2 = p((2 * i + 3) Mod 8), .segType = ST.Line})
        Next
        ext.zMin = zMin : ext.zMax = zMax : ext.ClosedProfile = True
        Return ext
    End Function

    Public Shared Function Geometry(type As CT, ParamArray exts() As clsExtrusion) As clsBaseComponent
        Dim g As clsBaseComponent = If(type = CT.Hole Or type = CT.NonPlatedHole, New clsHole With {.ID = "H" & CInt(type)}, New clsBaseComponent)
        g.Type = type
        For Each e In exts
            g.Shape.AddExistingExtrusion(e)
        Next
        Return g
    End Function

    Public Shared Function Circle(x As Double, y As Double, d As Double) As clsExtrusion
        Dim e As New clsExtrusion With {.zMin = 0, .zMax = 1.6, .ExtrudeType = clsExtrusion.enmExtrudeType.etNegative, .ClosedProfile = True}
        e.AddExistingLineSegment(New clsLineSegment With {.x1 = x, .y1 = y, .segType = ST.Circle, .Diameter = d, .IncludeAngle = 360})
        Return e
    End Function

    ''' <summary>Builds and saves a part by the library's jobs; named features from (geometry, name).</summary>
    Public Function BuildPart(name As String, board As Boolean, ParamArray feats() As Tuple(Of clsBaseComponent, String)) As String
        Assert.True(Func.CreateCADPart())
        Dim ph As String = "", uh As String = ""
        For Each f In feats
            Assert.True(Func.ModelGeometry(f.Item1, 1, 1, f.Item2, 0, 128, 0, 0, False, ph, uh), f.Item2)
        Next
        If board Then CType(App.ActiveDoc, ModelDoc2).AddCustomInfo3("", "CW_Board", 11, "Yes")
        Dim p As String = Path.Combine(Dir, name & ".SLDPRT")
        Assert.True(Func.SaveActivePartDoc(p, True, ""))
        Return p
    End Function

    Public Function BuildBoard(Optional named As Boolean = True) As String
        Return BuildPart("PCB", True,
            Tuple.Create(Geometry(CT.Board, Rect(0, 0, 100, 80, 0, 1.6)), If(named, "Board", "Boss")),
            Tuple.Create(Geometry(CT.Hole, Circle(10, 10, 3), Circle(90, 10, 3)), "Holes"),
            Tuple.Create(Geometry(CT.NonPlatedHole, Circle(50, 70, 4)), "UnplatedHoles"),
            Tuple.Create(Geometry(CT.ecadKO, Rect(40, 20, 60, 40, 1.6, 6.6)), "Keepout"))
    End Function

    ''' <summary>The assembly: the board, and one part per (name, refdes, x, y, named) at those mm.</summary>
    Public Function BuildAssembly(board As String, ParamArray comps() As Tuple(Of String, String, Double, Double, Boolean)) As ModelDoc2
        Dim paths As New List(Of String) From {board}
        Dim xf As New List(Of Double)(Identity(0, 0))
        For Each c In comps
            paths.Add(BuildPart(c.Item1, False, Tuple.Create(Geometry(CT.Component, Rect(-1, -0.5, 1, 0.5, 1.6, 2.1)), If(c.Item5, "IC", "Boss"))))
            xf.AddRange(If(c.Item2.StartsWith("U"), {1, 0, 0, 0, -1, 0, 0, 0, -1, c.Item3 / 1000, c.Item4 / 1000, 0.0016, 1, 0, 0, 0}, Identity(c.Item3, c.Item4)))
        Next
        Assert.True(Func.CreateCADAssembly("Assy"))
        Assy = App.ActiveDoc
        Dim placed As Object() = CType(Assy, AssemblyDoc).AddComponents3(paths.ToArray(), xf.ToArray(), Nothing)
        Assy.AddCustomInfo3("", "CW_Orientation", 30, "1")
        Dim def As AttributeDef = App.DefineAttribute("2010_CWX_data")
        For Each p In {"CWX_Refdes", "CWX_PartNo", "CWX_PartName", "CWX_Ident"}
            def.AddParameter(p, 3, 0, 0)
        Next
        def.Register()
        For i = 0 To comps.Length - 1
            If comps(i).Item2 = "" Then Continue For
            Dim att As Attribute = def.CreateInstance5(Assy, placed(i + 1), "CWX_" & i, 0, 0)
            CType(att.GetParameter("CWX_Refdes"), Parameter).SetStringValue2(comps(i).Item2, 1, "")
            CType(placed(i + 1), Component2).ComponentReference = comps(i).Item2
        Next
        BoardPath = board
        Func.SetActiveDoc(Assy)
        Return Assy
    End Function

    Private Shared Function Identity(x As Double, y As Double) As Double()
        Return {1, 0, 0, 0, 1, 0, 0, 0, 1, x / 1000, y / 1000, 0, 1, 0, 0, 0}
    End Function

    Public Shared Function Comp(name As String, refDes As String, x As Double, y As Double, Optional named As Boolean = True) As Tuple(Of String, String, Double, Double, Boolean)
        Return Tuple.Create(name, refDes, x, y, named)
    End Function

    ''' <summary>A coordinate system named name at (x, y, z) in m, its axes the part's x and y turned by angle degrees.</summary>
    Public Shared Sub AddCoordinateSystem(part As ModelDoc2, x As Double, y As Double, z As Double, name As String, Optional angle As Double = 0)
        Dim sm As SketchManager = part.SketchManager
        Dim c = Math.Cos(angle * Math.PI / 180) * 0.001, sn = Math.Sin(angle * Math.PI / 180) * 0.001
        sm.Insert3DSketch(True)
        Dim o As Object = sm.CreatePoint(x, y, z)
        Dim xAxis As Object = sm.CreateLine(x, y, z, x + c, y + sn, z)
        Dim yAxis As Object = sm.CreateLine(x, y, z, x - sn, y + c, z)
        sm.Insert3DSketch(True)
        part.FeatureManager.CreateCoordinateSystem(o, xAxis, yAxis, Nothing).Name = name
    End Sub
End Class

<Collection("host")>
Public Class ExportTests

    Friend Shared Function Export(s As ExportStand, lightweight As Boolean) As clsBoard
        Dim ok As Boolean
        Dim rev As clsECADRevisions = s.Func.ExportAssembly(ok, lightweight)
        Assert.True(ok, String.Join(vbLf, s.Feedback))
        Return rev.objECAD.Boards(0)
    End Function

    Friend Shared Function Instances(b As clsBoard) As List(Of Tuple(Of clsComponent, clsInstance))
        Return b.Components.Take(b.nComponents).SelectMany(Function(c) c.Instances.Take(c.nInstances).Select(Function(i) Tuple.Create(c, i))).ToList()
    End Function

    ''' <summary>The board built by the library's jobs comes back as it went in: outline, holes, keep-out, instances.</summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ExportGivesBoardHolesKeepoutAndInstances(lightweight As Boolean)
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("R0603", "R1", 20, 30), ExportStand.Comp("SOIC8", "U1", 60, 40))
        Dim b As clsBoard = Export(s, lightweight)

        Assert.Equal(1, b.Shape.nExtrusions)
        Dim outline = b.Shape.Extrusions(0)
        Assert.Equal({0.0, 1.6}, {outline.zMin, outline.zMax})
        Assert.Equal("0,0 100,0 100,80 0,80", String.Join(" ", outline.LineSegments.Take(outline.nLineSegments).Select(Function(l) $"{l.x1},{l.y1}")))
        Assert.Equal({"10,10 d3", "90,10 d3"}, b.PlatedHoles.Take(b.nPlatedHoles).Select(Function(h) $"{h.Xpos},{h.Ypos} d{h.Shape.Extrusions(0).LineSegments(0).Diameter}"))
        Assert.Equal({"50,70 d4"}, b.NonPlatedHoles.Take(b.nNonPlatedHoles).Select(Function(h) $"{h.Xpos},{h.Ypos} d{h.Shape.Extrusions(0).LineSegments(0).Diameter}"))
        Assert.All(b.PlatedHoles.Take(b.nPlatedHoles).Concat(b.NonPlatedHoles.Take(b.nNonPlatedHoles)), Sub(h) Assert.Equal(clsExtrusion.enmExtrudeType.cwExtrusion_Thru_All, h.Shape.Extrusions(0).ExtrudeType))
        Assert.Equal(1, b.nRouteKeepOuts)
        Dim ko = b.RouteKeepOuts(0)
        Assert.True(ko.Shape.OnTop)
        Assert.Equal(clsKeepout.RoutingLayers.TOP, ko.RoutingLayerType)
        Assert.Equal({1.6, 6.6}, {ko.Shape.Extrusions(0).zMin, ko.Shape.Extrusions(0).zMax})
        Assert.Equal({"R0603 R1 20,30 top", "SOIC8 U1 60,40 bottom"}, Instances(b).Select(Function(t) $"{t.Item1.Name} {t.Item2.RefDes} {t.Item2.Xpos},{t.Item2.Ypos} {If(t.Item2.OnTop, "top", "bottom")}"))
    End Sub

    ''' <summary>A board placed 5 mm above the assembly origin keeps that height and its thickness, its keep-out on it.</summary>
    <Fact>
    Public Sub BoardAboveOriginKeepsItsPlacementHeight()
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("R0603", "R1", 20, 30))
        Dim boardComp As Component2 = CType(s.Assy, AssemblyDoc).GetComponents(True)(0)
        boardComp.Transform2 = New MathUtility().CreateTransform(New Double() {1, 0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0.005, 1, 0, 0, 0})
        Dim b As clsBoard = Export(s, False)
        Assert.Equal({5.0, 6.6}, {b.Shape.Extrusions(0).zMin, b.Shape.Extrusions(0).zMax})
        Assert.Equal({6.6, 11.6}, {b.RouteKeepOuts(0).Shape.Extrusions(0).zMin, b.RouteKeepOuts(0).Shape.Extrusions(0).zMax})
        ' its thickness stays 1.6 and its holes still go through
        Assert.Equal({5.0, 1.6}, {b.BoardZMin, Math.Round(b.Height, 6)})
        Assert.All(b.PlatedHoles.Take(b.nPlatedHoles), Sub(h) Assert.Equal(clsExtrusion.enmExtrudeType.cwExtrusion_Thru_All, h.Shape.Extrusions(0).ExtrudeType))
    End Sub

    ''' <summary>
    ''' The same assembly exported at the origin, then raised 10 mm: R1 stays on top and the
    ''' flipped U1 on the bottom, the side taken from this export's board.
    ''' </summary>
    <Fact>
    Public Sub ComponentSideFollowsThisExportsBoard()
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("R0603", "R1", 20, 30), ExportStand.Comp("SOIC8", "U1", 60, 40))
        Dim sides = Function() Instances(Export(s, False)).Select(Function(t) t.Item2.RefDes & " " & t.Item2.OnTop)
        Assert.Equal({"R1 True", "U1 False"}, sides())
        For Each c As Component2 In CType(s.Assy, AssemblyDoc).GetComponents(True)
            Dim xf As Double() = c.Transform2.ArrayData
            xf(11) += 0.01
            c.Transform2 = New MathUtility().CreateTransform(xf)
        Next
        Assert.Equal({"R1 True", "U1 False"}, sides())
    End Sub

    ''' <summary>
    ''' A component without a designator gets the next free one of its prefix, or is dropped with
    ''' IgnoreWithoutRefDes.
    ''' </summary>
    <Fact>
    Public Sub ComponentWithoutRefDesGetsOneOrIsDropped()
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("R0603", "R1", 20, 30), ExportStand.Comp("R0805", "", 40, 30))
        Assert.Equal({"R1", "R2"}, Instances(Export(s, True)).Select(Function(t) t.Item2.RefDes))
        clsOptions.Instance.IgnoreWithoutRefDes = True
        Try
            Assert.Equal({"R1"}, Instances(Export(s, True)).Select(Function(t) t.Item2.RefDes))
        Finally
            clsOptions.Instance.IgnoreWithoutRefDes = False
        End Try
    End Sub

    ''' <summary>
    ''' Components placed by AddComponentsToAssembly (C1 at 0, C2 at 90, U1 at 180 degrees on top, the last one left
    ''' selected) come back with their name, part number, rotation and own outline; the export names the assembly, and a
    ''' second export gives the same.
    ''' </summary>
    <Fact>
    Public Sub PlacedComponentsComeBackWithNamePartNumberAndRotation()
        Dim s As New ExportStand()
        Dim files = {s.BuildBoard(), s.BuildPart("CAP0805", False, Tuple.Create(ExportStand.Geometry(CT.Component, ExportStand.Rect(0, 0, 2, 1, 0, 0.5)), "IC")),
                     s.BuildPart("SOIC8", False, Tuple.Create(ExportStand.Geometry(CT.Component, ExportStand.Rect(0, 0, 4, 3, 0, 1.5)), "IC"))}
        Dim comps As clsBaseComponent() = {New clsComponent With {.Name = "PCB", .PartNumber = "PCB", .CADPath = files(0)},
            New clsComponent With {.Name = "CAP0805", .PartNumber = "PN-CAP", .CADPath = files(1)}, New clsComponent With {.Name = "SOIC8", .PartNumber = "PN-SOIC", .CADPath = files(2)}}
        ' the part the library saved last is closed: it cannot be saved again
        Assert.False(s.Func.SaveActivePartDoc(Path.Combine(s.Dir, "again.SLDPRT"), False, ""))
        For Each p In {Tuple.Create(0, "PCB", 0.0, 0.0, 0.0), Tuple.Create(1, "C1", 20.0, 30.0, 0.0), Tuple.Create(1, "C2", 40.0, 30.0, 90.0), Tuple.Create(2, "U1", 60.0, 40.0, 180.0)}
            Dim inst = CType(comps(p.Item1), clsComponent).AddInstance()
            inst.RefDes = p.Item2 : inst.Xpos = p.Item3 : inst.Ypos = p.Item4 : inst.Rotation = p.Item5 : inst.Zpos = If(p.Item1 = 0, 0, 1.6)
        Next
        Assert.True(s.Func.CreateCADAssembly("Assy"))
        s.Assy = s.App.ActiveDoc
        Assert.True(s.Func.AddComponentsToAssembly(comps, "", False, "PCB.emn", False, False))
        Dim file As String = Path.Combine(s.Dir, "Assy.SLDASM")
        s.Assy.SaveAs4(file, 0, 1, 0, 0)
        For Each lightweight In {False, True}
            Dim ok As Boolean
            Dim rev As clsECADRevisions = s.Func.ExportAssembly(ok, lightweight)
            Assert.True(ok, String.Join(vbLf, s.Feedback))
            Assert.Equal(file, rev.MCADNativeFilePath)
            Assert.Equal({"CAP0805 PN-CAP C1 20,30 r0 0,0 2,0 2,1 0,1", "CAP0805 PN-CAP C2 40,30 r90 0,0 2,0 2,1 0,1", "SOIC8 PN-SOIC U1 60,40 r180 0,0 4,0 4,3 0,3"},
                Instances(rev.objECAD.Boards(0)).Select(Function(t) $"{t.Item1.Name} {t.Item1.PartNumber} {t.Item2.RefDes} {t.Item2.Xpos},{t.Item2.Ypos} r{t.Item2.Rotation} " &
                    String.Join(" ", t.Item1.Shape.Extrusions(0).LineSegments.Take(4).Select(Function(l) $"{Math.Round(l.x1, 6)},{Math.Round(l.y1, 6)}"))).OrderBy(Function(x) x))
        Next
    End Sub

    ''' <summary>The assembly's designators, its board component and a feature looked up by name.</summary>
    <Fact>
    Public Sub RefDesListBoardNameAndFeatureLookup()
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("R0603", "R1", 20, 30), ExportStand.Comp("SOIC8", "U1", 60, 40))
        Dim refDes As New List(Of String)
        s.Func.GetComponentsRefDesList(refDes)
        Assert.Equal({"R1", "U1"}, refDes)
        Dim boardComp As Object = Nothing
        Assert.Equal("PCB-1", s.Func.GetBoardComponentName(boardComp))
        Assert.Equal(s.BoardPath, CType(boardComp, Component2).GetPathName())
        Dim found As Boolean
        s.Func.FindFeatureName("front plane", found)
        Assert.True(found)
        s.Func.FindFeatureName("Board", found)
        Assert.False(found)
    End Sub

    ''' <summary>With Number_Name naming, "0603_RES" gives the part number 0603 and the name RES.</summary>
    <Fact>
    Public Sub NumberNameNamingSplitsNumberAndName()
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("0603_RES", "R1", 20, 30))
        clsOptions.Instance.PrimaryName = 1 : clsOptions.Instance.SecondaryName = 1
        Try
            Dim c = Instances(Export(s, False)).Single().Item1
            Assert.Equal("RES 0603", c.Name & " " & c.PartNumber)
        Finally
            clsOptions.Instance.PrimaryName = 0 : clsOptions.Instance.SecondaryName = 0
        End Try
    End Sub

    ''' <summary>
    ''' A part without named features comes back by its silhouette; without an open model the
    ''' export reports and gives Nothing.
    ''' </summary>
    <Fact>
    Public Sub UnnamedPartFallsBackToSilhouetteAndNoModelGivesNothing()
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("R0603", "R1", 20, 30, False))
        Dim t = Instances(Export(s, False)).Single()
        Dim e = t.Item1.Shape.Extrusions(0)
        Assert.Equal("R1 20,30", $"{t.Item2.RefDes} {t.Item2.Xpos},{t.Item2.Ypos}")
        Assert.Equal(4, e.nLineSegments)
        Assert.Equal(0.5, t.Item1.Shape.Height, 6)

        Dim empty As New ExportStand()
        Dim ok As Boolean = True
        Assert.Null(empty.Func.ExportAssembly(ok, True))
        Assert.False(ok)
        Assert.NotEmpty(empty.Feedback)
    End Sub

    ''' <summary>A coordinate system named as the UCS option, in mixed case, gives the instance its origin.</summary>
    <Fact>
    Public Sub MixedCaseUcsGivesTheInstanceItsOrigin()
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("R0603", "R1", 20, 30))
        Dim part As ModelDoc2 = CType(CType(s.Assy, AssemblyDoc).GetComponents(True)(1), Component2).GetModelDoc2()
        ExportStand.AddCoordinateSystem(part, 0.001, 0.0005, 0.0016, "MyCS")
        Dim old As String = clsOptions.Instance.UCSName
        clsOptions.Instance.UCSName = "MyCS"
        Try
            Dim i = Instances(Export(s, False)).Single().Item2
            Assert.Equal("21,30.5", $"{i.Xpos},{i.Ypos}")
        Finally
            clsOptions.Instance.UCSName = old
        End Try
    End Sub

    ''' <summary>An unnamed round part placed upside down comes back by its silhouette with its centre mirrored, as the view mirrors its lines.</summary>
    <Fact>
    Public Sub UpsideDownRoundPartKeepsItsCentreMirrored()
        Dim s As New ExportStand()
        Dim e As New clsExtrusion With {.zMin = 0, .zMax = 1, .ClosedProfile = True}
        e.AddExistingLineSegment(New clsLineSegment With {.x1 = 3, .y1 = 2, .segType = ST.Circle, .Diameter = 2, .IncludeAngle = 360})
        Dim part = s.BuildPart("ROUND", False, Tuple.Create(ExportStand.Geometry(CT.Component, e), "Boss"))
        s.BuildAssembly(s.BuildBoard())
        CType(s.Assy, AssemblyDoc).AddComponents3({part}, {1, 0, 0, 0, -1, 0, 0, 0, -1, 0.06, 0.04, 0, 1, 0, 0, 0}, Nothing)
        Dim l = Instances(Export(s, False)).Single().Item1.Shape.Extrusions(0).LineSegments(0)
        Assert.Equal("Circle -3,2 d2", $"{l.segType} {Math.Round(l.x1, 6)},{Math.Round(l.y1, 6)} d{l.Diameter}")
    End Sub

    ''' <summary>
    ''' Sketches named as the component but without an outline, one before and one after its extrusion, leave the
    ''' component as it is: one instance at its place with its own outline.
    ''' </summary>
    <Fact>
    Public Sub ComponentNamedSketchesWithoutOutlineChangeNothing()
        Dim s As New ExportStand()
        Dim file = s.BuildPart("MARKED", False, Tuple.Create(ExportStand.Geometry(CT.Component, ExportStand.Rect(-1, -0.5, 1, 0.5, 0, 0.5)), "IC"))
        Dim part As ModelDoc2 = s.App.OpenDoc6(file, 1, 1, "", 0, 0)
        For Each name In {"IC Notes", "IC Marks"}
            ' the first before the extrusion (rollback bar before it), the second at the end
            If name = "IC Notes" Then part.FeatureManager.EditRollback(3, "IC")
            part.Extension.SelectByID2("Front Plane", "PLANE", 0, 0, 0, False, 0, Nothing, 0)
            part.SketchManager.InsertSketch(True)
            part.SketchManager.CreatePoint(0, 0, 0)
            part.SketchManager.InsertSketch(True)
            CType(CType(part.SelectionManager, SelectionMgr).GetSelectedObject5(1), Feature).Name = name
            part.FeatureManager.EditRollback(1, "")
        Next
        part.Save3(1, 0, 0)
        s.BuildAssembly(s.BuildBoard())
        CType(s.Assy, AssemblyDoc).AddComponents3({file}, {1, 0, 0, 0, 1, 0, 0, 0, 1, 0.02, 0.03, 0.0016, 1, 0, 0, 0}, Nothing)
        Dim t = Instances(Export(s, False)).Single()
        Assert.Equal("R1 20,30 -1,-0.5 1,-0.5 1,0.5 -1,0.5", $"{t.Item2.RefDes} {t.Item2.Xpos},{t.Item2.Ypos} " &
            String.Join(" ", t.Item1.Shape.Extrusions(0).LineSegments.Take(4).Select(Function(l) $"{Math.Round(l.x1, 6)},{Math.Round(l.y1, 6)}")))
    End Sub

    ''' <summary>A suppressed component, whose model is not loaded, is passed over by both walks.</summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub SuppressedComponentIsPassedOver(lightweight As Boolean)
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("R0603", "R1", 20, 30), ExportStand.Comp("SOIC8", "U1", 60, 40))
        CType(CType(s.Assy, AssemblyDoc).GetComponents(True)(2), Component2).SetSuppression2(0)
        Assert.Equal({"R1"}, Instances(Export(s, lightweight)).Select(Function(t) t.Item2.RefDes))
    End Sub

    ''' <summary>After an export found its board, the wizard's board search in an assembly without one finds none and shows the wizard.</summary>
    <Fact>
    Public Sub BoardSearchAfterAnExportKeepsNoBoardOfIt()
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("R0603", "R1", 20, 30))
        Export(s, False)
        Dim part = s.BuildPart("C0603", False, Tuple.Create(ExportStand.Geometry(CT.Component, ExportStand.Rect(-1, -0.5, 1, 0.5, 0, 0.5)), "IC"))
        Assert.True(s.Func.CreateCADAssembly("NoBoard"))
        Dim asm As ModelDoc2 = s.App.ActiveDoc
        CType(asm, AssemblyDoc).AddComponents3({part}, New Double() {1, 0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0}, Nothing)
        asm.AddCustomInfo3("", "CW_Orientation", 30, "1")
        Dim completed As Integer = 0
        AddHandler s.Func.WizardCompleted, Sub() completed += 1
        Dim old As Integer = clsOptions.Instance.SelectBoardFace
        clsOptions.Instance.SelectBoardFace = 0
        Try
            Assert.True(s.Func.ShowExportWizard(False))
            Assert.Equal(0, completed)
            Assert.Single(s.App.TaskPanes)
        Finally
            clsOptions.Instance.SelectBoardFace = old
            s.Func.RemoveExportWizard()
        End Try
    End Sub

    ''' <summary>A board part exported alone gives its board; a part with no geometry to transfer (silhouettes off) gives Nothing and failure.</summary>
    <Fact>
    Public Sub PartExportReportsAFailedTransfer()
        Dim s As New ExportStand()
        Dim ok As Boolean
        s.Func.SetActiveDoc(s.App.OpenDoc6(s.BuildBoard(), 1, 0, "", 0, 0))
        Assert.Equal(2, s.Func.ExportAssembly(ok, False).objECAD.Boards(0).nPlatedHoles)
        Assert.True(ok)
        Dim old As Byte = clsOptions.Instance.SilhouetteEdges
        clsOptions.Instance.SilhouetteEdges = clsOptions.eComponentSilhouetteEdges.NoComponents
        Try
            s.Func.SetActiveDoc(s.App.OpenDoc6(s.BuildPart("BLOCK", False, Tuple.Create(ExportStand.Geometry(CT.Board, ExportStand.Rect(0, 0, 100, 80, 0, 1.6)), "Boss")), 1, 0, "", 0, 0))
            Assert.Null(s.Func.ExportAssembly(ok, False))
            Assert.False(ok)
        Finally
            clsOptions.Instance.SilhouetteEdges = old
        End Try
    End Sub

    ''' <summary>
    ''' A board part exported alone gives its component feature as a component, each thermal property from its own row's
    ''' default (an empty default stays empty).
    ''' </summary>
    <Fact>
    Public Sub PartExportGivesItsComponentWithEachRowsDefault()
        Dim s As New ExportStand()
        Dim p = s.BuildPart("PCBC", True, Tuple.Create(ExportStand.Geometry(CT.Board, ExportStand.Rect(0, 0, 100, 80, 0, 1.6)), "Board"),
                            Tuple.Create(ExportStand.Geometry(CT.Component, ExportStand.Rect(10, 10, 20, 20, 1.6, 3)), "IC"))
        Dim old = clsOptions.Instance.ThermalProperties
        clsOptions.Instance.ThermalProperties = "C|Power dissipation|POWER|Power|2|W;C|Junction to case resistance|THETA_JC|ThetaJC||K/W"
        Try
            s.Func.SetActiveDoc(s.App.OpenDoc6(p, 1, 0, "", 0, 0))
            Dim t = Instances(Export(s, False)).Single()
            Assert.Equal({"2W", ""}, {t.Item1.Properties("POWER"), t.Item1.Properties("THETA_JC")})
        Finally
            clsOptions.Instance.ThermalProperties = old
        End Try
    End Sub

    ''' <summary>A component part whose named feature is a sketch without a body (no box) still comes back with its outline.</summary>
    <Fact>
    Public Sub ComponentSketchWithoutBodyKeepsItsOutline()
        Dim s As New ExportStand()
        Dim part As ModelDoc2 = s.App.NewPart()
        part.Extension.SelectByID2("Front Plane", "PLANE", 0, 0, 0, False, 0, Nothing, 0)
        part.SketchManager.InsertSketch(True)
        Dim p = {-0.001, -0.001, 0.001, -0.001, 0.001, 0.001, -0.001, 0.001, -0.001, -0.001}
        For i = 0 To 6 Step 2
            part.SketchManager.CreateLine(p(i), p(i + 1), 0, p(i + 2), p(i + 3), 0)
        Next
        part.SketchManager.InsertSketch(True)
        part.FeatureByName("Sketch1").Name = "IC"
        Dim file As String = Path.Combine(s.Dir, "SKT.SLDPRT")
        part.SaveAs4(file, 0, 1, 0, 0)
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("R0603", "R1", 20, 30))
        CType(s.Assy, AssemblyDoc).AddComponents3({file}, New Double() {1, 0, 0, 0, 1, 0, 0, 0, 1, 0.07, 0.05, 0.0016, 1, 0, 0, 0}, Nothing)
        Dim t = Instances(Export(s, False)).Single(Function(x) x.Item1.Name = "SKT")
        Assert.Equal("70,50 4", $"{t.Item2.Xpos},{t.Item2.Ypos} {t.Item1.Shape.Extrusions(0).nLineSegments}")
    End Sub

    ''' <summary>A UCS turned about the board normal turns the instance the same way: clockwise 30 gives 330.</summary>
    <Theory>
    <InlineData(30.0, 30.0)>
    <InlineData(-30.0, 330.0)>
    Public Sub UcsTurnedClockwiseTurnsTheInstanceClockwise(angle As Double, expected As Double)
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("R0603", "R1", 20, 30))
        Dim part As ModelDoc2 = CType(CType(s.Assy, AssemblyDoc).GetComponents(True)(1), Component2).GetModelDoc2()
        ExportStand.AddCoordinateSystem(part, 0, 0, 0.0016, clsOptions.Instance.UCSName, angle)
        Dim i = Instances(Export(s, False)).Single().Item2
        Assert.Equal(expected, Math.Round(i.Rotation, 4))
    End Sub

    ''' <summary>
    ''' An unknown designator takes the whole prefix of its component's other designator ("LED2") or a one-letter part
    ''' number ("H1"); a designator whose number is no whole number ("R1_2") is left out of the count.
    ''' </summary>
    <Fact>
    Public Sub UnknownDesignatorsTakeTheirWholePrefix()
        Dim s As New ExportStand()
        s.BuildAssembly(s.BuildBoard(), ExportStand.Comp("LED", "LED1", 20, 30), ExportStand.Comp("LED", "", 30, 30), ExportStand.Comp("H", "", 40, 30),
                        ExportStand.Comp("R0603", "R1_2", 50, 30), ExportStand.Comp("R0805", "", 60, 30))
        Assert.Equal({"H1", "LED1", "LED2", "R1", "R1_2"}, Instances(Export(s, True)).Select(Function(t) t.Item2.RefDes).OrderBy(Function(r) r))
    End Sub

End Class
