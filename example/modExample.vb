Imports SolidWorks.Interop.sldworks
Imports cwUDTDEF
Imports swCADFunc

' Plays the CAD host's part: starts the host stand-in, creates the library on it, builds a small board
' part from an ECAD model made here, exports it back and prints what came back.
Module modExample

    Sub Main()
        cwOPTDEF.clsOptions.OptionsFolder = IO.Path.Combine(IO.Path.GetTempPath(), "swCADFunc-example")
        IO.Directory.CreateDirectory(cwOPTDEF.clsOptions.OptionsFolder)

        Dim swApp As New SldWorks() With {.Visible = False}
        Dim f = clsSWFunc.CreateInstance(swApp)
        AddHandler f.SendFeedback, Sub(m, i) Console.WriteLine("  feedback: " & m)
        Console.WriteLine("host " & swApp.RevisionNumber() & ", library started")

        ' A 100 x 80 mm board, 1.6 mm thick, with a 3 mm hole.
        Dim board As New clsBoard With {.Name = "Board", .Type = clsBaseComponent.ComponentType.Board}
        Dim outline = board.Shape.AddExtrusion()
        outline.zMax = 1.6 : outline.ClosedProfile = True
        Dim pts = {{0, 0}, {100, 0}, {100, 80}, {0, 80}, {0, 0}}
        For i As Integer = 0 To 3
            outline.AddExistingLineSegment(New clsLineSegment With {.x1 = pts(i, 0), .y1 = pts(i, 1), .x2 = pts(i + 1, 0), .y2 = pts(i + 1, 1)})
        Next
        Dim hole = board.Shape.AddExtrusion()
        hole.zMax = 1.6 : hole.ClosedProfile = True : hole.ExtrudeType = clsExtrusion.enmExtrudeType.enmCut
        hole.AddExistingLineSegment(New clsLineSegment With {.x1 = 10, .y1 = 10, .Diameter = 3, .IncludeAngle = 360, .segType = clsLineSegment.enumsegType.Circle})

        Dim built As Boolean = Run("CreateCADPart", Function() f.CreateCADPart())
        If built Then built = Run("ModelGeometry", Function() f.ModelGeometry(board, 1, 1, "Board", 0, 128, 0, 0, False))
        Dim part As ModelDoc2 = swApp.ActiveDoc
        If part IsNot Nothing Then
            Dim feat As Feature = part.FirstFeature()
            While feat IsNot Nothing
                Console.WriteLine("  feature " & feat.Name & " (" & feat.GetTypeName() & ")")
                feat = feat.GetNextFeature()
            End While
        End If

        Dim boardFile As String = IO.Path.Combine(cwOPTDEF.clsOptions.OptionsFolder, "Board.SLDPRT")
        If built Then Run("SaveActivePartDoc " & boardFile, Function() f.SaveActivePartDoc(boardFile, False, "", True))

        Dim ok As Boolean
        Dim revisions As clsECADRevisions = Nothing
        Run("ExportAssembly", Function()
                                  revisions = f.ExportAssembly(ok, True)
                                  Return ok
                              End Function)
        If revisions IsNot Nothing AndAlso revisions.objECAD IsNot Nothing AndAlso revisions.objECAD.nBoards > 0 Then
            Dim b = revisions.objECAD.Boards(0)
            Console.WriteLine("  board " & revisions.BoardName & ": " & b.Shape.nExtrusions & " extrusion(s), " &
                              b.nPlatedHoles + b.nNonPlatedHoles & " hole(s), " & b.nComponents & " component(s)")
        End If
        swApp.ExitApp()
    End Sub

    ' Runs one job of the library and prints its result.
    Private Function Run(name As String, job As Func(Of Boolean)) As Boolean
        Try
            Dim result = job()
            Console.WriteLine(name & ": " & result)
            Return result
        Catch ex As Exception
            Console.WriteLine(name & ": " & ex.GetType().Name & " " & ex.Message)
            Return False
        End Try
    End Function

End Module
