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
                    Point1 = Round(PointsIn(i + 0), RoundDigital)
                    Point2 = Round(PointsIn(i + 1), RoundDigital)

                    Point3 = Round(PointsIn(i + 3), RoundDigital)
                    Point4 = Round(PointsIn(i + 4), RoundDigital)

                    Point5 = Round(PointsIn(i + 6), RoundDigital)
                    Point6 = Round(PointsIn(i + 7), RoundDigital)

                Case Is = 2
                    Point1 = Round(PointsIn(i + 0), RoundDigital)
                    Point2 = Round(PointsIn(i + 2), RoundDigital)

                    Point3 = Round(PointsIn(i + 3), RoundDigital)
                    Point4 = Round(PointsIn(i + 5), RoundDigital)

                    Point5 = Round(PointsIn(i + 6), RoundDigital)
                    Point6 = Round(PointsIn(i + 8), RoundDigital)

                Case Is = 3
                    Point1 = Round(PointsIn(i + 1), RoundDigital)
                    Point2 = Round(PointsIn(i + 2), RoundDigital)

                    Point3 = Round(PointsIn(i + 4), RoundDigital)
                    Point4 = Round(PointsIn(i + 5), RoundDigital)

                    Point5 = Round(PointsIn(i + 7), RoundDigital)
                    Point6 = Round(PointsIn(i + 8), RoundDigital)
            End Select

            ' The slopes are compared exactly after rounding to 6 places, so 0.5000004 and
            ' 0.4999996 both become 0.5 and match. A vertical segment divides by zero and gives an
            ' infinite slope.
            x = Round((Point4 - Point2) / (Point3 - Point1), RoundDigital)
            d = Round((Point6 - Point4) / (Point5 - Point3), RoundDigital)

            If x <> d Then
                IsProjectedArcALine = False
                Exit Function
            End If

        Next

        IsProjectedArcALine = True
    End Function


#End Region


End Class
