Imports System.Math
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools
Imports SolidWorksTools.File
Imports SolidWorks.Interop.SWRoutingLib
Imports System.Windows.Forms
Imports System.Drawing
Imports cwEDMDUDT
Imports cwLanguage
Imports cwUDTDEF
Imports cwUDTTreeCtl
Imports cwPropertiesCtl
Imports DevComponents.DotNetBar2

Partial Public Class clsSWFunc
#Region "SW Global Variables"


#End Region

#Region "Private SW Methods"

    ''' <summary>
    ''' Takes sketch-space coordinates in metres and overwrites them with millimetres in the chosen
    ''' axis convention. With InAssy the component's placement is applied as well.
    ''' </summary>
    Private Sub SketchtoGlobalCoords(ByVal InAssy As Boolean, ByRef objCurrentComponent As Component2, ByRef objSketch As Sketch, ByRef XVal As Double, ByRef YVal As Double, ByRef ZVal As Double)
        Dim swMathUtil As MathUtility
        Dim swXform As MathTransform
        Dim swGlobalPt As MathPoint
        Dim nPt(2) As Double
        ' objSWApp is a shared field of the class. Its MathUtility builds the MathPoint objects
        ' that SolidWorks transforms can act on.
        swMathUtil = objSWApp.GetMathUtility
        nPt(0) = XVal
        nPt(1) = YVal
        nPt(2) = ZVal
        Dim swModelPt As MathPoint = swMathUtil.CreatePoint(nPt)
        Dim vPt As Object = swModelPt.ArrayData
        ' ModelToSketchTransform maps model space into this sketch's space. The incoming values
        ' are therefore treated as sketch coordinates, and its inverse is needed.
        swXform = objSketch.ModelToSketchTransform
        ' The inverse maps sketch space back to model space. The component transform below expects
        ' model coordinates, so this must run first.
        swXform = swXform.Inverse
        ' MultiplyTransform returns the transformed point as a MathPoint. Its ArrayData holds the
        ' three model-space values, still in metres.
        vPt = CType(swModelPt.MultiplyTransform(swXform), MathPoint).ArrayData
        If InAssy Then
            ' Transform2 is the component's placement in the assembly. Applying it moves the point
            ' from the part's model space into assembly space.
            swXform = objCurrentComponent.Transform2
            nPt(0) = vPt(0)
            nPt(1) = vPt(1)
            nPt(2) = vPt(2)
            swGlobalPt = swMathUtil.CreatePoint(nPt)
            swGlobalPt = swGlobalPt.MultiplyTransform(swXform)
            ' Example: a point at (0.1, 0.2, 0.3) m gives (100, 200, 300) for 1, (100, -300, 200)
            ' for 2 and (-300, 200, 100) otherwise.
            Select Case AssyAlignment
                Case eASSYAlignment.eBOARDALIGNZ
                    ' Scaling by 1000 turns metres into millimetres. This case keeps the axes
                    ' unchanged.
                    XVal = swGlobalPt.ArrayData(0) * 1000
                    YVal = swGlobalPt.ArrayData(1) * 1000
                    ZVal = swGlobalPt.ArrayData(2) * 1000
                Case eASSYAlignment.eBOARDALIGNY
                    XVal = swGlobalPt.ArrayData(0) * 1000
                    ' Y and Z swap and the new Y is negated. This is a quarter turn about X, so
                    ' the axes stay right-handed rather than mirrored.
                    YVal = -(swGlobalPt.ArrayData(2) * 1000)
                    ZVal = swGlobalPt.ArrayData(1) * 1000
                ' Every value other than 1 and 2, including 0, takes this mapping.
                Case Else
                    ' The new X is minus the old Z, and the old X moves to Z. This is a quarter
                    ' turn about Y, which also keeps handedness.
                    XVal = -(swGlobalPt.ArrayData(2) * 1000)
                    YVal = swGlobalPt.ArrayData(1) * 1000
                    ZVal = swGlobalPt.ArrayData(0) * 1000
            End Select
        Else
            ' Outside an assembly only the sketch inverse is applied, so objCurrentComponent is
            ' not read here. The same three mappings then act on the model-space point.
            Select Case AssyAlignment
                Case eASSYAlignment.eBOARDALIGNZ
                    XVal = vPt(0) * 1000
                    YVal = vPt(1) * 1000
                    ZVal = vPt(2) * 1000
                Case eASSYAlignment.eBOARDALIGNY
                    XVal = vPt(0) * 1000
                    YVal = -(vPt(2) * 1000)
                    ZVal = vPt(1) * 1000
                Case Else
                    XVal = -(vPt(2) * 1000.0)
                    YVal = vPt(1) * 1000.0
                    ZVal = vPt(0) * 1000.0
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Overwrites XVal, YVal and ZVal with millimetres. A non-zero CptOrientation overrides
    ''' AssyAlignment, but only for assembly documents.
    ''' </summary>
    Private Sub ModeltoGlobalCoords(ByRef objComponent As Component2, ByRef XVal As Double, ByRef YVal As Double, ByRef ZVal As Double, Optional ByVal CptOrientation As Byte = 0)
        ' Results go into temporaries first because the swapped mappings read XVal, YVal and ZVal
        ' after another output would already be set. With direct writes, setting X to -Z and then
        ' Z to X would read the new X.
        Dim dblX, dblY, dblZ As Double
        Dim swXform As MathTransform
        Dim swPt As MathPoint
        Dim nPt(2) As Double
        ' bytAlignment starts as the shared AssyAlignment and is only replaced in the assembly
        ' branch. The part branch below reads AssyAlignment directly.
        Dim bytAlignment As Byte = AssyAlignment
        ' objSWModel is the shared active document. Only an assembly has a component placement to
        ' apply, so objComponent is read only in this branch.
        If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
            Dim swMathUtil As MathUtility = objSWApp.GetMathUtility
            swXform = objComponent.Transform2
            nPt(0) = XVal
            nPt(1) = YVal
            nPt(2) = ZVal
            swPt = swMathUtil.CreatePoint(nPt)
            swPt = swPt.MultiplyTransform(swXform)
            ' Zero means no per-component orientation, so the shared alignment is kept. Example:
            ' with CptOrientation set to the Y alignment, a placed point at (0.01, 0.02, 0.03) m
            ' becomes (10, -30, 20) whatever AssyAlignment holds.
            If CptOrientation <> 0 Then
                bytAlignment = CptOrientation
            End If
            ' 4, 5 and 6 map like 1, 2 and 3. Any other value leaves the outputs at 0.
            Select Case bytAlignment
                Case eASSYAlignment.eBOARDALIGNZ, eASSYAlignment.eBOARDALIGNZFLIPPED
                    dblX = swPt.ArrayData(0) * 1000
                    dblY = swPt.ArrayData(1) * 1000
                    dblZ = swPt.ArrayData(2) * 1000
                Case eASSYAlignment.eBOARDALIGNY, eASSYAlignment.eBOARDALIGNYFLIPPED
                    dblX = swPt.ArrayData(0) * 1000
                    dblY = -(swPt.ArrayData(2) * 1000)
                    dblZ = swPt.ArrayData(1) * 1000
                Case eASSYAlignment.eBOARDALIGNX, eASSYAlignment.eBOARDALIGNXFLIPPED
                    dblX = -(swPt.ArrayData(2) * 1000)
                    dblY = swPt.ArrayData(1) * 1000
                    dblZ = swPt.ArrayData(0) * 1000
            End Select
        Else
            ' No transform is applied here, so XVal, YVal and ZVal are taken as already in
            ' document space. They are only swapped and scaled.
            Select Case AssyAlignment
                Case eASSYAlignment.eBOARDALIGNZ, eASSYAlignment.eBOARDALIGNZFLIPPED
                    dblX = XVal * 1000
                    dblY = YVal * 1000
                    dblZ = ZVal * 1000
                Case eASSYAlignment.eBOARDALIGNY, eASSYAlignment.eBOARDALIGNYFLIPPED
                    dblX = XVal * 1000
                    dblY = -(ZVal * 1000)
                    dblZ = YVal * 1000
                Case eASSYAlignment.eBOARDALIGNX, eASSYAlignment.eBOARDALIGNXFLIPPED
                    dblX = -(ZVal * 1000)
                    dblY = YVal * 1000
                    dblZ = XVal * 1000
            End Select
        End If
        ' The part branch has the same six cases, so an unmatched AssyAlignment also writes 0 to
        ' all three outputs there.
        XVal = dblX
        YVal = dblY
        ZVal = dblZ
    End Sub

    ''' <summary>
    ''' InCWCoords False keeps the assembly axes unchanged and only scales to millimetres. Outside
    ''' an assembly the input is only scaled, whatever InCWCoords is.
    ''' </summary>
    Private Sub ModeltoGlobalCoords2(ByRef objComponent As Component2, ByRef XVal As Double, ByRef YVal As Double, ByRef ZVal As Double, ByVal InCWCoords As Boolean)
        Dim dblX, dblY, dblZ As Double
        Dim swXform As MathTransform
        Dim swPt As MathPoint
        Dim nPt(2) As Double
        If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
            Dim swMathUtil As MathUtility = objSWApp.GetMathUtility
            swXform = objComponent.Transform2
            nPt(0) = XVal
            nPt(1) = YVal
            nPt(2) = ZVal
            swPt = swMathUtil.CreatePoint(nPt)
            ' Placement is applied before the axis swap so the swap acts on assembly coordinates.
            swPt = swPt.MultiplyTransform(swXform)
            ' With InCWCoords the same six-value mapping as ModeltoGlobalCoords is used, and an
            ' alignment matching no case leaves all outputs at 0.
            If InCWCoords Then
                Select Case AssyAlignment
                    Case eASSYAlignment.eBOARDALIGNZ, eASSYAlignment.eBOARDALIGNZFLIPPED
                        dblX = swPt.ArrayData(0) * 1000
                        dblY = swPt.ArrayData(1) * 1000
                        dblZ = swPt.ArrayData(2) * 1000
                    Case eASSYAlignment.eBOARDALIGNY, eASSYAlignment.eBOARDALIGNYFLIPPED
                        dblX = swPt.ArrayData(0) * 1000
                        dblY = -(swPt.ArrayData(2) * 1000)
                        dblZ = swPt.ArrayData(1) * 1000
                    Case eASSYAlignment.eBOARDALIGNX, eASSYAlignment.eBOARDALIGNXFLIPPED
                        dblX = -(swPt.ArrayData(2) * 1000)
                        dblY = swPt.ArrayData(1) * 1000
                        dblZ = swPt.ArrayData(0) * 1000
                End Select
            Else
                ' Example: a placed point at (0.1, 0.2, 0.3) m gives (100, 200, 300) here,
                ' whatever AssyAlignment holds.
                dblX = swPt.ArrayData(0) * 1000
                dblY = swPt.ArrayData(1) * 1000
                dblZ = swPt.ArrayData(2) * 1000
            End If
        Else
            dblX = XVal * 1000
            dblY = YVal * 1000
            dblZ = ZVal * 1000
        End If
        XVal = dblX
        YVal = dblY
        ZVal = dblZ
    End Sub

    ''' <summary>
    ''' HighlightPoint needs at least three elements. The result stays in metres and has no
    ''' component placement applied.
    ''' </summary>
    Private Sub GetHighLightPoint(ByRef ObjSketch As Sketch, ByRef CoordsInX As Double, ByRef CoordsInY As Double, ByRef CoordsInZ As Double, ByRef HighlightPoint() As Double)
        Dim swXform As MathTransform
        Dim nPt(2) As Double
        Dim swMathUtil As MathUtility = objSWApp.GetMathUtility
        nPt(0) = CoordsInX
        nPt(1) = CoordsInY
        nPt(2) = CoordsInZ
        Dim swModelPt As MathPoint = swMathUtil.CreatePoint(nPt)
        Dim vPt As Object = swModelPt.ArrayData
        ' As in SketchtoGlobalCoords, the inverse of ModelToSketchTransform takes the sketch point
        ' back to model space before the axis swap.
        swXform = ObjSketch.ModelToSketchTransform
        swXform = swXform.Inverse
        vPt = CType(swModelPt.MultiplyTransform(swXform), MathPoint).ArrayData
        ' This writes to the shared field rather than a local, so later conversion calls use this
        ' alignment.
        AssyAlignment = GetCurrentAssyAlignment()
        ' Only the Z and Y alignments have their own cases. The X alignment and every flipped
        ' alignment take the Case Else mapping.
        Select Case AssyAlignment
            Case eASSYAlignment.eBOARDALIGNZ
                HighlightPoint(0) = vPt(0)
                HighlightPoint(1) = vPt(1)
                HighlightPoint(2) = vPt(2)
            Case eASSYAlignment.eBOARDALIGNY
                HighlightPoint(0) = vPt(0)
                ' Example: a model point at (0.1, 0.2, 0.3) gives (0.1, -0.3, 0.2) for the Y
                ' alignment and (-0.3, 0.2, 0.1) in Case Else, with no scaling.
                HighlightPoint(1) = -vPt(2)
                HighlightPoint(2) = vPt(1)
            Case Else
                HighlightPoint(0) = -vPt(2)
                HighlightPoint(1) = vPt(1)
                HighlightPoint(2) = vPt(0)
        End Select
    End Sub

#End Region

End Class
