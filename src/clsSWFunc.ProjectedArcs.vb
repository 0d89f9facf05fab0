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
        Dim Point1 As Double
        Dim Point2 As Double
        Dim Point3 As Double
        Dim Point4 As Double
        Dim Point5 As Double
        Dim Point6 As Double
        Dim c As Integer
        Dim d As Double
        Dim x As Double
        Dim i As Integer

        Dim ArcPoints As Integer
        Dim Coordinates As Integer
        Dim RoundDigital As Integer = 6

        ArcPoints = UBound(PointsIn) + 1

        ' Each pass takes points i, i+3 and i+6, then the next pass starts at the middle point, so
        ' every adjacent pair of segments is compared.
        For i = 0 To ArcPoints - 9 Step 3

Step1:
            Select Case Orientation
                Case Is = 1
                    Point1 = PointsIn(i + 0)
                    Point2 = PointsIn(i + 1)

                    Point3 = PointsIn(i + 3)
                    Point4 = PointsIn(i + 4)

                    Point5 = PointsIn(i + 6)
                    Point6 = PointsIn(i + 7)

                Case Is = 2
                    Point1 = PointsIn(i + 0)
                    Point2 = PointsIn(i + 2)

                    Point3 = PointsIn(i + 3)
                    Point4 = PointsIn(i + 5)

                    Point5 = PointsIn(i + 6)
                    Point6 = PointsIn(i + 8)

                Case Is = 3
                    Point1 = PointsIn(i + 1)
                    Point2 = PointsIn(i + 2)

                    Point3 = PointsIn(i + 4)
                    Point4 = PointsIn(i + 5)

                    Point5 = PointsIn(i + 7)
                    Point6 = PointsIn(i + 8)
            End Select

            ' The two segments lie on one line when the sine of the turn between them, their
            ' cross product over both lengths, is within 1E-6 (RoundDigital places). The points are
            ' taken unrounded, so collinear points give the same direction however close they
            ' are, and a vertical segment needs no slope. Coincident points keep the arc.
            x = (Point3 - Point1) * (Point6 - Point4) - (Point4 - Point2) * (Point5 - Point3)
            d = Sqrt(((Point3 - Point1) ^ 2 + (Point4 - Point2) ^ 2) * ((Point5 - Point3) ^ 2 + (Point6 - Point4) ^ 2))

            If Abs(x) > d * 10 ^ -RoundDigital Or d = 0 Then
                IsProjectedArcALine = False
                Exit Function
            End If

        Next

        IsProjectedArcALine = True
    End Function


#End Region


End Class
