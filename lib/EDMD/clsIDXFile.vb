Namespace EDMD

    ''' <summary>Reads and rewrites an IDX (EDMD XML) file; shared by the IDX 2.0 and 3.x libraries.</summary>
    Friend NotInheritable Class clsIDXFile

        ''' <summary>
        ''' Points the IDX file's reference to the CAD assembly at newFile: every element text or attribute that
        ''' names a file with newFile's extension (the assembly the board was built into) gets the new name, the
        ''' full path when fullPath, else the bare file name. Numbers in the file are left as written, so the
        ''' decimal delimiter is not needed to rewrite it. Returns the number of references moved; the file is
        ''' only written when there was one. A missing IDX file moves nothing.
        ''' </summary>
        Friend Shared Function MoveCADReference(ByVal idxFile As String, ByVal newFile As String, ByVal fullPath As Boolean) As Integer
            If idxFile = "" OrElse newFile = "" OrElse Not File.Exists(idxFile) Then Return 0
            Dim ext As String = Path.GetExtension(newFile)
            If ext = "" Then Return 0
            Dim newRef As String = If(fullPath, newFile, Path.GetFileName(newFile))

            Dim doc As New XmlDocument With {.PreserveWhitespace = True}
            doc.Load(idxFile)
            Dim n As Integer
            For Each node As XmlNode In doc.SelectNodes("//text() | //@*")
                Dim v As String = node.Value.Trim()
                If v.EndsWith(ext, StringComparison.OrdinalIgnoreCase) AndAlso v.IndexOfAny(Path.GetInvalidPathChars()) < 0 _
                   AndAlso Not String.Equals(v, newRef, StringComparison.OrdinalIgnoreCase) Then
                    node.Value = newRef
                    n += 1
                End If
            Next
            If n > 0 Then doc.Save(idxFile)
            Return n
        End Function

    End Class

    ''' <summary>IDX 2.0 project access.</summary>
    Public Class EDMDMain

        ''' <summary>After the assembly built from sourceFile was saved as newFile, moves the IDX file's reference to it.</summary>
        Public Shared Sub SetExternalLocation(ByVal sourceFile As String, ByVal newFile As String, ByVal fullPath As Boolean, ByVal decimalDelimiter As String)
            clsIDXFile.MoveCADReference(sourceFile, newFile, fullPath)
        End Sub

    End Class

End Namespace

Namespace EDMD3X

    ''' <summary>IDX 3.x project access.</summary>
    Public Class EDMDMain

        ''' <summary>Same as EDMD.EDMDMain.SetExternalLocation for an IDX 3.x source file.</summary>
        Public Shared Sub SetExternalLocation2(ByVal sourceFile As String, ByVal newFile As String, ByVal fullPath As Boolean, ByVal decimalDelimiter As String)
            EDMD.clsIDXFile.MoveCADReference(sourceFile, newFile, fullPath)
        End Sub

    End Class

End Namespace
