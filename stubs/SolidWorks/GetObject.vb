' Stand-in for the VB runtime's GetObject(, progId), which fails on this machine: it returns the running
' host stand-in registered under the ProgID. A module in the global namespace, so unqualified calls bind here.
Imports SolidWorks.Interop.sldworks

Public Module modGetObject
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        Dim app = SldWorks.GetRunning([Class])
        If app Is Nothing Then Err.Raise(429, Nothing, "Cannot create ActiveX component.")
        Return app
    End Function
End Module
