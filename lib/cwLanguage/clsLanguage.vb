Imports System.IO

Namespace cwLanguage

    ''' <summary>Localised texts by id, read from the string table beside this assembly.</summary>
    Public Class clsLanguage

        Private Shared texts As Dictionary(Of Integer, String)
        Private Shared ReadOnly lockObj As New Object

        ''' <summary>Text of id, its %1 %2 ... filled in order from args; a trailing Boolean is a flag, not a value.</summary>
        Public Shared Function langStr(ByVal id As Integer, ByVal ParamArray args() As Object) As String
            Dim text As String = Nothing
            If Not GetTexts().TryGetValue(id, text) Then Return "#" & id.ToString()
            If args Is Nothing Then Return text
            Dim n As Integer = args.Length
            If n > 0 AndAlso TypeOf args(n - 1) Is Boolean Then n -= 1
            For i As Integer = n To 1 Step -1
                text = text.Replace("%" & i.ToString(), If(args(i - 1) Is Nothing, "", args(i - 1).ToString()))
            Next
            Return text
        End Function

        ' the table of the UI language, else the English one
        Private Shared Function GetTexts() As Dictionary(Of Integer, String)
            SyncLock lockObj
                If texts IsNot Nothing Then Return texts
                texts = New Dictionary(Of Integer, String)
                Dim folder As String = Path.GetDirectoryName(GetType(clsLanguage).Assembly.Location)
                Dim file As String = Path.Combine(folder, "cwLanguage." & Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName & ".txt")
                If Not IO.File.Exists(file) Then file = Path.Combine(folder, "cwLanguage.en.txt")
                If IO.File.Exists(file) Then
                    For Each line As String In IO.File.ReadAllLines(file)
                        Dim tab As Integer = line.IndexOf(ControlChars.Tab)
                        Dim id As Integer
                        If tab > 0 AndAlso Integer.TryParse(line.Substring(0, tab), id) Then texts(id) = line.Substring(tab + 1)
                    Next
                End If
                Return texts
            End SyncLock
        End Function

    End Class

    ''' <summary>langStr for files that import only the namespace.</summary>
    Public Module modLanguage
        Public Function langStr(ByVal id As Integer, ByVal ParamArray args() As Object) As String
            Return clsLanguage.langStr(id, args)
        End Function
    End Module

End Namespace
