Imports System.IO
Imports Xunit

''' <summary>
''' Writes a one-item dataset to a temporary file, moves its assembly reference to a new path, and
''' checks that the file attribute and Location change while the Value stays as written.
''' </summary>
Public Class EDMDTests

    <Fact>
    Public Sub SaveAsMovesTheAssemblyReferenceOnly()
        Dim idx As String = Path.GetTempFileName()
        File.WriteAllText(idx, "<DataSet><Item name=""Board"" file=""C:\old\board.SLDASM""><Location>C:\old\board.SLDASM</Location><Value>1,6</Value></Item></DataSet>")
        Try
            EDMD.EDMDMain.SetExternalLocation(idx, "new/board2.SLDASM", True, ",")
            Assert.Equal("<DataSet><Item name=""Board"" file=""new/board2.SLDASM""><Location>new/board2.SLDASM</Location><Value>1,6</Value></Item></DataSet>", File.ReadAllText(idx))
        Finally
            ' Deleting in Finally removes the temporary file even when the assertion fails.
            File.Delete(idx)
        End Try
    End Sub

End Class
