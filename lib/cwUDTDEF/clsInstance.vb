' A placed instance of a component, and keep-outs (which are placed the same way).
Namespace cwUDTDEF

    Public Class clsInstance
        Inherits clsBaseComponent

        Public Enum InstanceChanged
            NOT_CHANGED = 0
            ADDED = 1
            POSITION_CHANGED = 2
        End Enum

        Public Enum enmFilterStatus
            FILTER_OK = 0
            FILTERED_OUT = 1
        End Enum

        Public Property RefDes As String = ""
        Public Property Rotation As Double      ' degrees
        Public Property Zpos As Double          ' mm above the reference
        Public Property OnTop As Boolean = True
        Public Property Layer As Integer
        Public Property InstanceHeight As Double
        Public Property AssociatedCADFeature As String = ""
        Public Property Changed As InstanceChanged = InstanceChanged.NOT_CHANGED

        ' Placement in the CAD host's 16-value layout: 9 rotation values (row i = image of axis i), 3 translation (m),
        ' scale, 3 unused. Board frame: rotate by Rotation about Z (counter-clockwise seen from the top; clockwise when
        ' bottomClockwise), a bottom instance turned over about the board's Y axis first, then moved to (Xpos, Ypos, Zpos).
        ' orientation gives how the board frame lies in the host: 1 XY, 2 XZ, 3 YZ plane; 4-6 the same planes
        ' viewed from the other side; 0 means 1.
        Public Function GetTransform(ByVal orientation As Integer, ByVal bottomClockwise As Boolean) As Double()
            Dim a As Double = Rotation * Math.PI / 180
            If Not OnTop AndAlso bottomClockwise Then a = -a
            Dim c As Double = Math.Cos(a), s As Double = Math.Sin(a)
            Dim f As Double = If(OnTop, 1, -1)
            ' board-frame rotation (column vectors): Rz(a) * diag(f, 1, f)
            Dim r(,) As Double = {{c * f, -s, 0}, {s * f, c, 0}, {0, 0, f}}
            Dim m(,) As Double = BoardToHost(orientation)
            Dim t() As Double = {Xpos / 1000, Ypos / 1000, Zpos / 1000}
            Dim res(15) As Double
            For i As Integer = 0 To 2
                For j As Integer = 0 To 2
                    Dim v As Double = 0
                    For k As Integer = 0 To 2
                        v += m(j, k) * r(k, i)
                    Next
                    res(3 * i + j) = v
                    res(9 + j) += m(j, i) * t(i)
                Next
            Next
            res(12) = 1
            Return res
        End Function

        ' Host axes from board axes (column vectors) for an assembly orientation.
        Private Shared Function BoardToHost(ByVal orientation As Integer) As Double(,)
            Select Case orientation
                Case 2 : Return {{1, 0, 0}, {0, 0, 1}, {0, -1, 0}}
                Case 3 : Return {{0, 0, 1}, {0, 1, 0}, {-1, 0, 0}}
                Case 4 : Return {{-1, 0, 0}, {0, 1, 0}, {0, 0, -1}}
                Case 5 : Return {{-1, 0, 0}, {0, 0, -1}, {0, -1, 0}}
                Case 6 : Return {{0, 0, -1}, {0, 1, 0}, {1, 0, 0}}
                Case Else : Return {{1, 0, 0}, {0, 1, 0}, {0, 0, 1}}
            End Select
        End Function
    End Class

    Public Class clsKeepout
        Inherits clsInstance

        Public Enum RoutingLayers
            ALL = 0
            TOP = 1 : eTop = 1
            BOTTOM = 2 : eBottom = 2
            BOTH = 3
            INNER = 4
        End Enum

        Public Enum KeepoutOwner
            eDigital_Device = 0
        End Enum

        Public Property RoutingLayerType As RoutingLayers = RoutingLayers.ALL
        Public Property Owner As KeepoutOwner

        Public ReadOnly Property Height As Double
            Get
                Return Shape.Height
            End Get
        End Property
    End Class

End Namespace
