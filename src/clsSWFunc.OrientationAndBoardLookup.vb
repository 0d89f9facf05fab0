' Works out how SolidWorks assembly components sit relative to the assembly and finds the board
' component. GetComponentOrientation maps a component's axes into assembly space to pick one of
' six orientation codes. ProcessUserDefinedCoordSys uses such a code to read a user coordinate
' system's transform into millimetre offsets, a rotation angle and a flip flag.
' ApplyUserDefinedOffsetXY and ApplyUserDefinedOffsetZ move a geometry's first extrusion and its
' position by values of that kind. A board is found either by a CW_Board custom property on the
' model or by a feature named after the base-part CAD feature name, and MarkAsBoardComponent
' writes that property.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports cwUDTDEF
Imports cwOPTDEF
Imports System.Math
Imports cwDatabase
Imports cwEDMDUDT

Partial Public Class clsSWFunc


#Region "Assembly Functions"
    ''' <summary>
    ''' Reads the coordinate system's transform, where ArrayData 0 to 8 hold the rotation and 9 to
    ''' 11 the origin in metres. It returns False when the frame axis tested for the orientation is
    ''' not, after rounding, exactly parallel or antiparallel to the component axis. The orientation
    ''' code chooses which matrix element is that cosine and how the translation components map to
    ''' xOffset, yOffset and zValue. An orientation outside the six handled codes skips all of this
    ''' and still returns True.
    ''' </summary>
    Private Function ProcessUserDefinedCoordSys(ByRef objComponent As Component2, _
                                                ByRef cSysData As CoordinateSystemFeatureData, _
                                                ByVal CptOrientation As Byte, _
                                                ByRef xOffset As Double, _
                                                ByRef yOffset As Double, _
                                                ByRef zValue As Double, _
                                                ByRef Rotation As Double, _
                                                ByRef Flipped As Boolean) As Boolean
        Dim cSys As MathTransform = cSysData.Transform
        Dim axisCos As Double
        Dim originX, originY, originZ As Double

        ' Selection access is released straight after the transform is fetched, and the rest of
        ' the function reads only cSys.
        cSysData.ReleaseSelectionAccess()

        Select Case CptOrientation
            Case swCompOrientation.swComp_X_Y_N, swCompOrientation.swComp_X_N_Y ' X-Y plane
                ' Rounding to four places lets a cosine such as 0.99999 count as exactly 1, so
                ' numerical noise does not reject an aligned frame.
                axisCos = Math.Round(CDbl(cSys.ArrayData(8)), 4)
                If axisCos = 1 Then
                    xOffset = cSys.ArrayData(9) * 1000
                    yOffset = cSys.ArrayData(10) * 1000
                    zValue = cSys.ArrayData(11) * 1000
                    ' Rotation is the angle of the frame's X axis taken from the ArrayData(0)
                    ' cosine; for example, a cosine of 0 gives 90, and the sign test below turns
                    ' that into 270 when ArrayData(1) is negative.
                    Rotation = ArcCos(cSys.ArrayData(0))
                    ' The arc cosine has no sign: a frame turned clockwise gives 360 less the angle.
                    If cSys.ArrayData(1) < 0 Then Rotation = 360 - Rotation
                    ' With an aligned frame only the X_N_Y code reports Flipped; the opposed
                    ' branch below reverses this.
                    If CptOrientation = swCompOrientation.swComp_X_Y_N Then
                        Flipped = False
                    Else
                        Flipped = True
                    End If
                ElseIf axisCos = -1 Then
                    ' An opposed frame changes the sign of xOffset and zValue while yOffset keeps
                    ' its sign, and the angle is read from ArrayData(4) instead of ArrayData(0).
                    xOffset = -cSys.ArrayData(9) * 1000
                    yOffset = cSys.ArrayData(10) * 1000
                    zValue = -cSys.ArrayData(11) * 1000
                    Rotation = ArcCos(cSys.ArrayData(4))
                    If cSys.ArrayData(1) < 0 Then Rotation = 360 - Rotation
                    If CptOrientation = swCompOrientation.swComp_X_Y_N Then
                        Flipped = True
                    Else
                        Flipped = False
                    End If
                Else
                    Return False
                End If

            Case swCompOrientation.swComp_X_Z_N, swCompOrientation.swComp_X_N_Z ' Y-Z plane
                ' For this pair ArrayData(7) is the tested cosine, and the translation's Y and Z
                ' swap roles: yOffset is minus the Z translation and zValue is the Y translation.
                axisCos = Math.Round(CDbl(cSys.ArrayData(7)), 4)
                If axisCos = 1 Then
                    xOffset = cSys.ArrayData(9) * 1000
                    yOffset = -cSys.ArrayData(11) * 1000
                    zValue = cSys.ArrayData(10) * 1000
                    Rotation = ArcCos(cSys.ArrayData(0))
                    ' The sign test here uses ArrayData(2) and turns the angle when it is
                    ' positive, unlike the X-Y case.
                    If cSys.ArrayData(2) > 0 Then Rotation = 360 - Rotation
                    If CptOrientation = swCompOrientation.swComp_X_Z_N Then
                        Flipped = False
                    Else
                        Flipped = True
                    End If
                ElseIf axisCos = -1 Then
                    xOffset = -cSys.ArrayData(9) * 1000
                    yOffset = -cSys.ArrayData(11) * 1000
                    zValue = -cSys.ArrayData(10) * 1000
                    ' The opposed frame adds 180 to the angle; a cosine of 1 gives 180, and a
                    ' negative ArrayData(2) then yields 360 minus 180, which is also 180.
                    Rotation = 180 + ArcCos(cSys.ArrayData(0))
                    If cSys.ArrayData(2) < 0 Then Rotation = 360 - Rotation
                    If CptOrientation = swCompOrientation.swComp_X_Z_N Then
                        Flipped = True
                    Else
                        Flipped = False
                    End If
                Else
                    Return False
                End If

            Case swCompOrientation.swComp_Y_Z_N, swCompOrientation.swComp_Y_N_Z ' Z-X plane
                ' ArrayData(6) is the tested cosine here; xOffset is minus the Z translation and
                ' zValue is the X translation.
                axisCos = Math.Round(CDbl(cSys.ArrayData(6)), 4)
                If axisCos = 1 Then
                    xOffset = -cSys.ArrayData(11) * 1000
                    yOffset = cSys.ArrayData(10) * 1000
                    zValue = cSys.ArrayData(9) * 1000
                    Rotation = ArcCos(cSys.ArrayData(4))
                    If cSys.ArrayData(1) < 0 Then Rotation = 360 - Rotation
                    If CptOrientation = swCompOrientation.swComp_Y_Z_N Then
                        Flipped = False
                    Else
                        Flipped = True
                    End If
                ElseIf axisCos = -1 Then
                    xOffset = cSys.ArrayData(11) * 1000
                    yOffset = cSys.ArrayData(10) * 1000
                    zValue = -cSys.ArrayData(9) * 1000
                    ' The opposed frame reads its angle from ArrayData(2) rather than
                    ' ArrayData(4).
                    Rotation = ArcCos(cSys.ArrayData(2))
                    If cSys.ArrayData(1) < 0 Then Rotation = 360 - Rotation
                    If CptOrientation = swCompOrientation.swComp_Y_Z_N Then
                        Flipped = True
                    Else
                        Flipped = False
                    End If
                Else
                    Return False
                End If
        End Select

        ' Get the actual component coordinates
        originX = cSys.ArrayData(9)
        originY = cSys.ArrayData(10)
        originZ = cSys.ArrayData(11)
        ' zValue is returned as the frame origin's Z after ModeltoGlobalCoords2 maps it into
        ' assembly space, while xOffset and yOffset stay as the component-space millimetre values
        ' chosen above.
        ModeltoGlobalCoords2(objComponent, originX, originY, originZ, True)
        zValue = originZ
        Return True
    End Function

    ''' <summary>
    ''' Shifts the first extrusion's outline by minus the offset in its own frame, and moves the
    ''' geometry's position by the same offset turned through Rotation. The outline's placement in
    ''' the assembly therefore stays the same while its local origin moves to the user frame. Only
    ''' Extrusions(0) is changed, a geometry with no extrusions is left alone, and the function
    ''' always returns True.
    ''' </summary>
    Private Function ApplyUserDefinedOffsetXY(ByRef objGeometry As cwUDTDEF.clsBaseGeometry, _
                                              ByVal xOffset As Double, _
                                              ByVal yOffset As Double, _
                                              ByVal RotOffset As Double, _
                                              ByVal UpsideDown As Boolean) As Boolean
        Dim i As Integer

        If objGeometry.nExtrusions <= 0 Then Return True

        For i = 0 To objGeometry.Extrusions(0).nLineSegments - 1
            objGeometry.Extrusions(0).LineSegments(i).x1 -= xOffset
            objGeometry.Extrusions(0).LineSegments(i).x2 -= xOffset
            objGeometry.Extrusions(0).LineSegments(i).y1 -= yOffset
            objGeometry.Extrusions(0).LineSegments(i).y2 -= yOffset
        Next

        ' Example: with Rotation 90, xOffset 10 and yOffset 0, Ypos grows by 10 and Xpos by 0, so
        ' a local X shift points along assembly Y.
        objGeometry.Ypos += (Cos(DegToRad(objGeometry.Rotation)) * yOffset) + _
                             (Sin(DegToRad(objGeometry.Rotation)) * xOffset)
        ' An upside-down geometry takes the X part of the turned offset with the opposite sign;
        ' the Y part is the same either way.
        If UpsideDown Then
            objGeometry.Xpos -= (Cos(DegToRad(objGeometry.Rotation)) * xOffset) - _
                                  Sin(DegToRad(objGeometry.Rotation)) * yOffset
        Else
            objGeometry.Xpos += (Cos(DegToRad(objGeometry.Rotation)) * xOffset) - _
                                  Sin(DegToRad(objGeometry.Rotation)) * yOffset
        End If

        ' Adjust for component rotation
        If RotOffset <> 0 Then
            ' Points are turned by minus RotOffset so the outline is expressed in the rotated user
            ' frame, and the geometry's Rotation then changes by RotOffset to match.
            For i = 0 To objGeometry.Extrusions(0).nLineSegments - 1
                RotatePoint(objGeometry.Extrusions(0).LineSegments(i).x1, _
                                objGeometry.Extrusions(0).LineSegments(i).y1, -RotOffset)
                RotatePoint(objGeometry.Extrusions(0).LineSegments(i).x2, _
                                objGeometry.Extrusions(0).LineSegments(i).y2, -RotOffset)
            Next

            ' The sign of the Rotation change follows the parent's orientation code: the three
            ' codes ending in N add RotOffset and the three with N in the middle subtract it. Any
            ' other code leaves Rotation unchanged, although the points have already been turned.
            If (objGeometry.parentComponent.Orientation = swCompOrientation.swComp_X_Y_N Or _
                    objGeometry.parentComponent.Orientation = swCompOrientation.swComp_X_Z_N Or _
                    objGeometry.parentComponent.Orientation = swCompOrientation.swComp_Y_Z_N) Then
                objGeometry.Rotation += RotOffset
            ElseIf (objGeometry.parentComponent.Orientation = swCompOrientation.swComp_X_N_Y Or _
                    objGeometry.parentComponent.Orientation = swCompOrientation.swComp_X_N_Z Or _
                    objGeometry.parentComponent.Orientation = swCompOrientation.swComp_Y_N_Z) Then
                objGeometry.Rotation -= RotOffset
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sets the height of the first extrusion from zValue, as its top when upside down and
    ''' otherwise as its bottom. The other limit is not touched, and a shape with no extrusions is
    ''' left as is.
    ''' </summary>
    Private Function ApplyUserDefinedOffsetZ(ByRef objGeometry As cwUDTDEF.clsBaseComponent, _
                                            ByVal zValue As Double, _
                                            ByVal UpsideDown As Boolean) As Boolean
        If objGeometry.Shape.nExtrusions <= 0 Then Return True

        If UpsideDown Then
            objGeometry.Shape.Extrusions(0).zMax = zValue
        Else
            objGeometry.Shape.Extrusions(0).zMin = zValue
        End If

        Return True
    End Function

    ''' <summary>
    ''' Maps the component's origin and the tips of its three unit axes into assembly space, then
    ''' checks which two tips share the origin's Z, which tells which component plane lies flat.
    ''' With Use6Axis, whether the remaining tip lies above or below that level picks the normal
    ''' code or the N-middle code; in a matched branch without Use6Axis the normal code is chosen.
    ''' For example, a component turned 180 degrees about assembly X gives X_N_Y. If no plane lies
    ''' flat, as with a 45 degree tilt about X, the result stays at the Byte default of 0.
    ''' </summary>
    Private Function GetComponentOrientation(ByVal objComponent As Component2, ByVal Use6Axis As Boolean) As Byte
        Dim x1 As Double = 0
        Dim y1 As Double = 0
        Dim z1 As Double = 0
        Dim x2 As Double = 1
        Dim y2 As Double = 0
        Dim z2 As Double = 0
        Dim x3 As Double = 0
        Dim y3 As Double = 1
        Dim z3 As Double = 0
        Dim x4 As Double = 0
        Dim y4 As Double = 0
        Dim z4 As Double = 1
        Dim CptOrientation As Byte

        If objComponent Is Nothing Then Return AssyAlignment

        ' translate the model's datum points to the corresponding global assembly
        ' coordinates to determine the component orientation
        ModeltoGlobalCoords2(objComponent, x1, y1, z1, True)
        ModeltoGlobalCoords2(objComponent, x2, y2, z2, True)
        ModeltoGlobalCoords2(objComponent, x3, y3, z3, True)
        ModeltoGlobalCoords2(objComponent, x4, y4, z4, True)

        ' Rounding to six places lets tips that differ only by floating noise compare as level.
        x1 = Math.Round(x1, 6)
        y1 = Math.Round(y1, 6)
        z1 = Math.Round(z1, 6)
        x2 = Math.Round(x2, 6)
        y2 = Math.Round(y2, 6)
        z2 = Math.Round(z2, 6)
        x3 = Math.Round(x3, 6)
        y3 = Math.Round(y3, 6)
        z3 = Math.Round(z3, 6)
        x4 = Math.Round(x4, 6)
        y4 = Math.Round(y4, 6)
        z4 = Math.Round(z4, 6)

        If (z1 = z2 And z1 = z3) Then
            If (z4 > z1 Or Not (Use6Axis)) Then
                CptOrientation = swCompOrientation.swComp_X_Y_N
            Else
                CptOrientation = swCompOrientation.swComp_X_N_Y
            End If
        ElseIf (z1 = z2 And z1 = z4) Then
            If (z3 > z1 Or Not (Use6Axis)) Then
                CptOrientation = swCompOrientation.swComp_X_Z_N
            Else
                CptOrientation = swCompOrientation.swComp_X_N_Z
            End If
        ElseIf (z1 = z3 And z1 = z4) Then
            If (z2 > z1 Or Not (Use6Axis)) Then
                CptOrientation = swCompOrientation.swComp_Y_Z_N
            Else
                CptOrientation = swCompOrientation.swComp_Y_N_Z
            End If
        End If

        Return CptOrientation
    End Function

    ''' <summary>
    ''' Writes the file-level CW_Board custom property as Yes, adding it if it is absent, and flags
    ''' the document for saving. It returns False only when the component has no model document.
    ''' </summary>
    Private Function MarkAsBoardComponent(ByVal ComponentIn As Component2) As Boolean
        Dim modDocIn As ModelDoc2 = ComponentIn.GetModelDoc

        If modDocIn Is Nothing Then Return False

        Try
            ' An existing property (for example set to No) is not added again, so its value is set.
            If Not modDocIn.AddCustomInfo3("", "CW_Board", swCustomInfoType_e.swCustomInfoYesOrNo, "Yes") Then modDocIn.CustomInfo2("", "CW_Board") = "Yes"
            SetSaveFlag(modDocIn)
        Catch excp As Exception
            ' If adding the property throws, its value is set directly. An error here is not
            ' caught.
            modDocIn.CustomInfo2("", "CW_Board") = "Yes"
            SetSaveFlag(modDocIn)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the name of the first top-level assembly component recognised as the board, either
    ''' through IsBoardComponent or by an exact base-part feature name, and passes that component
    ''' out through boardCmp. For a non-assembly document the title is returned and boardCmp is left
    ''' unchanged. No active document, no match or any exception gives an empty string. The shared
    ''' objSWModel and objSWAssy fields are reassigned on the way.
    ''' </summary>
    Public Function GetBoardComponentName(Optional ByRef boardCmp As Object = Nothing) As String
        Try
            objSWModel = objSWApp.ActiveDoc
            If objSWModel Is Nothing Then Return ""

            If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                Dim comps As Object
                objSWAssy = objSWModel
                comps = objSWAssy.GetComponents(True)
                If Not comps Is Nothing Then
                    For Each swComp As SolidWorks.Interop.sldworks.Component2 In comps
                        ' check custom property or search for CW_Board feature
                        If IsBoardComponent(swComp) Then
                            boardCmp = swComp
                            Return swComp.Name2
                        ElseIf swComp.FeatureByName(clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.BasePart)) IsNot Nothing Then
                            boardCmp = swComp
                            Return swComp.Name2
                        End If
                    Next
                End If

                Return ""
            Else
                Return objSWModel.GetTitle
            End If
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Walks the active document's feature tree from FirstFeature, comparing names without regard
    ''' to case, and sets Found on the first match. No active document, or any API error, leaves
    ''' Found False.
    ''' </summary>
    Public Sub FindFeatureName(ByVal featureNameIn As String, ByRef Found As Boolean)
        Dim currentFeature As Feature

        Try
            currentFeature = CType(objSWApp.ActiveDoc, ModelDoc2).FirstFeature
            While (currentFeature IsNot Nothing)
                If String.Compare(currentFeature.Name, featureNameIn, True) = 0 Then
                    Found = True
                    Exit Sub
                End If
                currentFeature = currentFeature.GetNextFeature
            End While
            Found = False
        Catch
            Found = False
        End Try
    End Sub

    ''' <summary>
    ''' Collects every feature whose name matches featName as a Like pattern, whose case handling
    ''' follows Option Compare. No match, a null document or an empty name gives Nothing rather than
    ''' an empty array, so callers must test for Nothing.
    ''' </summary>
    Private Function GetFeaturesByName(ByVal modDoc As ModelDoc2, ByVal featName As String) As Feature()
        Dim arrFeatures() As Feature = Nothing
        Dim currentFeature As Feature
        Dim nFound As Integer = 0
        Dim features As Object

        If (modDoc IsNot Nothing) And (featName <> "") Then
            features = modDoc.FeatureManager.GetFeatures(False)
            If features IsNot Nothing Then
                For Each currentFeature In features
                    If currentFeature.Name Like featName Then
                        ' After the resize the upper bound equals nFound, so the new match goes in
                        ' the last slot.
                        ReDim Preserve arrFeatures(0 To nFound)
                        arrFeatures(nFound) = currentFeature
                        nFound += 1
                    End If
                Next
            End If
        End If

        Return arrFeatures
    End Function

    ''' <summary>
    ''' Returns the first matching feature. Names that hold an asterisk are matched as a Like
    ''' pattern and all others by plain equality, so a name with only ? or # in it is compared
    ''' literally. A null document or an empty name returns Nothing.
    ''' </summary>
    Private Function GetFeatureByName(ByVal modDoc As ModelDoc2, ByVal featName As String) As Feature
        Dim currentFeature As Feature
        Dim features As Object

        If (modDoc IsNot Nothing) And (featName <> "") Then
            features = modDoc.FeatureManager.GetFeatures(False)
            If features IsNot Nothing Then
                For Each currentFeature In features
                    If featName.Contains("*") Then
                        If currentFeature.Name Like featName Then Return currentFeature
                    Else
                        ' featName does not contain wildcard
                        If currentFeature.Name = featName Then Return currentFeature
                    End If
                Next
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Treats a component as the board if its model has the file-level CW_Board property set to
    ''' Yes, or a feature named like the base-part CAD feature name followed by anything. A Nothing
    ''' component counts as the board. No model document, or any error while reading it, counts as
    ''' not the board.
    ''' </summary>
    Private Function IsBoardComponent(ByVal ComponentIn As Component2) As Boolean
        Dim modDocIn As ModelDoc2

        If ComponentIn Is Nothing Then Return True

        modDocIn = ComponentIn.GetModelDoc
        If modDocIn IsNot Nothing Then
            Try
                ' Check for the existence of the CW_Board property first
                If modDocIn.CustomInfo2("", "CW_Board") = "Yes" Then
                    Return True
                End If
                ' backwards compatibility - for existing CW_Board features
                If GetFeatureByName(modDocIn, clsOptions.Instance.GetCADFeatureName(clsBaseComponent.ComponentType.BasePart) & "*") IsNot Nothing Then Return True

            Catch ex As Exception
            End Try
        End If

        Return False
    End Function

#End Region

End Class
