Imports System.Math
Imports Microsoft.VisualBasic
Imports SolidWorks.Interop
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports SolidWorksTools
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.Win32
Imports swCADFunc.cwLanguage
Imports cwOPTDEF
Imports cwUDTDEF
Imports swCADFunc.MathUtility
Imports SolidWorks.Interop.SWRoutingLib

Partial Public Class clsSWFunc


#Region "Private Sub & Function"


    ''' <summary>
    ''' Checks whether arc samples lie on a line once projected by Orientation: 1 keeps X,Y, 2 keeps
    ''' X,Z and 3 keeps Y,Z. PointsIn is a flat X,Y,Z array, so fewer than three points skips the
    ''' loop and returns True.
    ''' </summary>
    Private Function IsProjectedArcALine(ByVal PointsIn As Object, ByVal Orientation As Byte) As Boolean
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim x3 As Double
        Dim y3 As Double
        Dim c As Integer
        Dim dLengths As Double
        Dim dCross As Double
        Dim i As Integer

        Dim nValues As Integer
        Dim Coordinates As Integer
        Dim RoundDigital As Integer = 6

        nValues = UBound(PointsIn) + 1

        ' Each pass takes points i, i+3 and i+6, then the next pass starts at the middle point, so
        ' every adjacent pair of segments is compared.
        For i = 0 To nValues - 9 Step 3

            Select Case Orientation
                Case Is = 1
                    x1 = PointsIn(i + 0)
                    y1 = PointsIn(i + 1)

                    x2 = PointsIn(i + 3)
                    y2 = PointsIn(i + 4)

                    x3 = PointsIn(i + 6)
                    y3 = PointsIn(i + 7)

                Case Is = 2
                    x1 = PointsIn(i + 0)
                    y1 = PointsIn(i + 2)

                    x2 = PointsIn(i + 3)
                    y2 = PointsIn(i + 5)

                    x3 = PointsIn(i + 6)
                    y3 = PointsIn(i + 8)

                Case Is = 3
                    x1 = PointsIn(i + 1)
                    y1 = PointsIn(i + 2)

                    x2 = PointsIn(i + 4)
                    y2 = PointsIn(i + 5)

                    x3 = PointsIn(i + 7)
                    y3 = PointsIn(i + 8)
            End Select

            ' The two segments lie on one line when the sine of the turn between them, their
            ' cross product over both lengths, is within 1E-6 (RoundDigital places). The points are
            ' taken unrounded, so collinear points give the same direction however close they
            ' are, and a vertical segment needs no slope. Coincident points keep the arc.
            dCross = (x2 - x1) * (y3 - y2) - (y2 - y1) * (x3 - x2)
            dLengths = Sqrt(((x2 - x1) ^ 2 + (y2 - y1) ^ 2) * ((x3 - x2) ^ 2 + (y3 - y2) ^ 2))

            If Abs(dCross) > dLengths * 10 ^ -RoundDigital Or dLengths = 0 Then
                IsProjectedArcALine = False
                Exit Function
            End If

        Next

        IsProjectedArcALine = True
    End Function


#End Region


End Class
