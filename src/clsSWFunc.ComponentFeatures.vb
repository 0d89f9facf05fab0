' Turns the feature tree of a SolidWorks part or assembly component into outline geometry, and
' works out which board side a keepout lies on. GetGeometryFromComponentsFeatures walks the
' features in tree order. Each unsuppressed hole wizard, pattern, sketch, extrusion or cut whose
' name FeatureTypeFromName maps becomes a clsBaseComponent holding line segments, a z range, a
' position and a rotation. A matching coordinate system feature fills the ByRef offset arguments,
' and board features widen the class-level BoardZMin and BoardZMax. GetCurrentKeepoutSide takes a
' keepout's side from a stored custom property or from bounding boxes, and
' GetLargestBodyCoordinatesManually returns the bounding box of the largest extrusion.
Imports System.Net.WebRequestMethods
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports cwDatabase
Imports cwLanguage
Imports cwOPTDEF
Imports cwPropertiesCtl
Imports cwUDTDEF
Imports DevComponents.DotNetBar
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.SWRoutingLib
Imports SolidWorksTools.File

Partial Public Class clsSWFunc

  ''' <summary>
  ''' Returns one entry per feature that produced geometry, or Nothing when none did. Outside the
  ''' board path, the offset arguments are written only when a coordinate system feature matches
  ''' clsOptions UCSName. Any exception ends the walk and returns CptGeo exactly as it stood when
  ''' the exception was raised.
  ''' </summary>
  Private Function GetGeometryFromComponentsFeatures(ByRef objCurrentComponent As Component2, ByVal CptOrientation As Byte,
                                                     ByVal IsAssy As Boolean, ByVal BoardOnly As Boolean, ByVal Lightweight As Boolean,
                                                     ByRef UserDefinedOffset As Byte, ByRef xOffset As Double, ByRef yOffset As Double,
                                                     ByRef zValue As Double, ByRef RotOffset As Double, ByRef UpsideDown As Boolean) As clsBaseComponent()

    Dim xOrigin As Double
    Dim yOrigin As Double
    Dim zMax As Double
    Dim zMin As Double
    Dim bUpsideDown As Boolean
    Dim nBlockSegments As Integer

    Dim CptGeo() As clsBaseComponent = Nothing
    Dim nCpt As Integer = 0
    Dim cptType As clsBaseComponent.ComponentType
    Dim strName As String
    Dim objFeature As Feature
    Dim LineSegs() As clsLineSegment = Nothing
    Dim objCoordSysData As CoordinateSystemFeatureData
    Dim objSketch As Sketch
    Dim objParentFeature As Feature
    Dim vBlockInstances As Object
    Dim lBlock As Long
    Dim BlockSegs() As clsLineSegment = Nothing
    Dim dRotation As Double

    ' Positions and rotations are rounded to six decimals, so 0.01234567 becomes 0.012346.
    Dim xyDecimals As Integer = 6
    Dim lstFeatures As New List(Of String)
    Dim CutSegs() As clsLineSegment = Nothing
    Dim SketchSegs() As clsLineSegment = Nothing

    Dim strFeatType As String

    Try
      ' Starts at 0, meaning no user coordinate system was found. Only the CoordSys case or the
      ' board path changes it.
      UserDefinedOffset = 0

      ' In an assembly the walk uses the component's own feature tree. Otherwise it uses the
      ' active model. strName is the label later passed to AddZHeightData.
      If IsAssy Then
        objFeature = objCurrentComponent.FirstFeature()
        strName = StripSuffix(objCurrentComponent.Name, "-", "")
      Else
        objFeature = objSWModel.FirstFeature()
        strName = objSWModel.GetTitle()
      End If

      If strName.Contains("/") Then
        StripSuffix(strName, "/", strName)
      End If

      ' Here the board path replaces the whole feature walk.
      If BoardOnly Then
        ' The board extrusion is set to a single form before its entities are read.
        ' GetGeometriesForBoardEntities then fills zMin, zMax and UserDefinedOffset itself.
        SetBoardExtrusionToSingle(objCurrentComponent, objFeature, IsAssy)
        CptGeo = GetGeometriesForBoardEntities(objCurrentComponent, objFeature, IsAssy, Lightweight, zMin, zMax, UserDefinedOffset)
      Else
        Do While objFeature IsNot Nothing
          strFeatType = objFeature.GetTypeName()

          If Not objFeature.IsSuppressed() Then
            Select Case objFeature.GetTypeName()

              Case "HoleWzd"
                ' FeatureTypeFromName returns 0 for names it does not map, and those features are
                ' skipped.
                If FeatureTypeFromName(objFeature.Name) <> 0 And Not BoardOnly Then
                  Dim bHoleClosed As Boolean = False
                  Dim objHoleData As WizardHoleFeatureData2

                  cptType = FeatureTypeFromName(objFeature.Name)
                  ' Index nCpt is the slot for this feature. nCpt advances only after the slot is
                  ' filled, so an Exit Select leaves the slot to be overwritten by the next
                  ' qualifying feature.
                  ReDim Preserve CptGeo(nCpt)
                  CptGeo(nCpt) = New clsBaseComponent
                  CptGeo(nCpt).Type = cptType
                  CptGeo(nCpt).Shape.Source = clsBaseGeometry.SourceType.Feature

                  ' GetZRange writes zMax and zMin through its ByRef arguments. Holes and patterns
                  ' always pass orientation 0.
                  GetZRange(objCurrentComponent, objFeature, cptType, IsAssy, zMax, zMin, 0, 0)

                  objHoleData = objFeature.GetDefinition()
                  LineSegs = GetLineSegmentsFromHoleWizard(objFeature, objCurrentComponent, IsAssy, bHoleClosed)
                  If LineSegs Is Nothing Then Exit Select

                  ' These shifts use whatever xOrigin and yOrigin hold at this point: 0 before any
                  ' profile feature has run, otherwise the values the last profile feature set.
                  If cptType = clsBaseComponent.ComponentType.Component Or cptType = clsBaseComponent.ComponentType.Mechanical Then
                    For iSeg As Integer = 0 To UBound(LineSegs)
                      LineSegs(iSeg).x1 = LineSegs(iSeg).x1 - xOrigin
                      LineSegs(iSeg).x2 = LineSegs(iSeg).x2 - xOrigin
                      LineSegs(iSeg).y1 = LineSegs(iSeg).y1 - yOrigin
                      LineSegs(iSeg).y2 = LineSegs(iSeg).y2 - yOrigin
                    Next
                  End If

                  CptGeo(nCpt).Shape.AddAndSortLineSegments(LineSegs, bHoleClosed, False)
                  CptGeo(nCpt).Shape.AddZHeightData(strName, zMin, zMax)

                  dRotation = ModeltoAssyRotation2(objCurrentComponent)
                  If objCurrentComponent Is Nothing Then
                    CptGeo(nCpt).ID = objSWModel.GetTitle()
                  Else
                    CptGeo(nCpt).ID = objCurrentComponent.GetPathName()
                  End If
                  CptGeo(nCpt).Name = strName
                  CptGeo(nCpt).Shape.Xpos = Math.Round(xOrigin, xyDecimals)
                  CptGeo(nCpt).Shape.Ypos = Math.Round(yOrigin, xyDecimals)
                  CptGeo(nCpt).Shape.Rotation = Math.Round(dRotation, xyDecimals)
                  ' The feature name replaces strName as the entry's name. strName still labels
                  ' the z height data added above.
                  CptGeo(nCpt).Name = objFeature.Name

                  nCpt += 1
                End If

              Case "LPattern", "CirPattern", "SketchPattern", "CurvePattern", "TablePattern", "MirrorPattern"
                If FeatureTypeFromName(objFeature.Name) <> 0 And Not BoardOnly Then
                  cptType = FeatureTypeFromName(objFeature.Name)
                  Dim bPatternClosed As Boolean = False

                  ReDim Preserve CptGeo(nCpt)
                  CptGeo(nCpt) = New clsBaseComponent
                  CptGeo(nCpt).Type = cptType
                  CptGeo(nCpt).Shape.Source = clsBaseGeometry.SourceType.Feature

                  GetZRange(objCurrentComponent, objFeature, cptType, IsAssy, zMax, zMin, 0, 0)

                  ' The pattern reader receives the whole CptGeo array, including the new slot
                  ' that is still empty.
                  LineSegs = GetLineSegmentsFromPatterns(CptGeo, objFeature, objCurrentComponent, IsAssy, bPatternClosed)
                  If LineSegs Is Nothing Then Exit Select

                  If cptType = clsBaseComponent.ComponentType.Component Or cptType = clsBaseComponent.ComponentType.Mechanical Then
                    For iSeg As Integer = 0 To UBound(LineSegs)
                      LineSegs(iSeg).x1 = LineSegs(iSeg).x1 - xOrigin
                      LineSegs(iSeg).x2 = LineSegs(iSeg).x2 - xOrigin
                      LineSegs(iSeg).y1 = LineSegs(iSeg).y1 - yOrigin
                      LineSegs(iSeg).y2 = LineSegs(iSeg).y2 - yOrigin
                    Next
                  End If

                  CptGeo(nCpt).Shape.AddAndSortLineSegments(LineSegs, bPatternClosed, False)
                  CptGeo(nCpt).Shape.AddZHeightData(strName, zMin, zMax)

                  dRotation = ModeltoAssyRotation2(objCurrentComponent)
                  If objCurrentComponent Is Nothing Then
                    CptGeo(nCpt).ID = objSWModel.GetTitle()
                  Else
                    CptGeo(nCpt).ID = objCurrentComponent.GetPathName()
                  End If
                  CptGeo(nCpt).Name = strName
                  CptGeo(nCpt).Shape.Xpos = Math.Round(xOrigin, xyDecimals)
                  CptGeo(nCpt).Shape.Ypos = Math.Round(yOrigin, xyDecimals)
                  CptGeo(nCpt).Shape.Rotation = Math.Round(dRotation, xyDecimals)
                  CptGeo(nCpt).Name = objFeature.Name

                  nCpt += 1
                End If

              Case "ProfileFeature", "Extrusion", "Cut", "Boss", "SMBaseFlange", "SketchHole"
                If FeatureTypeFromName(objFeature.Name) <> 0 And Not BoardOnly Then
                  cptType = FeatureTypeFromName(objFeature.Name)
                  Dim nSegs As Integer

                  ' Extrusions, cuts, bosses and sketch holes take their outline from their first
                  ' parent, which is the sketch. If that sketch's name maps to the same type, the
                  ' sketch already yields this geometry as a ProfileFeature of its own. The
                  ' feature is then reported and skipped.
                  If objFeature.GetTypeName() = "Extrusion" Or objFeature.GetTypeName() = "Cut" Or objFeature.GetTypeName() = "SketchHole" Or objFeature.GetTypeName() = "Boss" Then
                    objParentFeature = objFeature.GetParents()(0)
                    objSketch = objParentFeature.GetSpecificFeature2()
                    If FeatureTypeFromName(objParentFeature.Name) = cptType Then
                      RaiseEvent SendFeedback(clsLanguage.langStr(1417, objFeature.Name, objParentFeature.Name), enumPictures.Err)
                      Exit Select
                    End If
                  Else
                    objSketch = objFeature.GetSpecificFeature2()
                  End If

                  ' LineSegs and the block count are cleared for each feature, so segments from an
                  ' earlier feature never carry into this one.
                  ReDim Preserve CptGeo(nCpt) : LineSegs = Nothing : nBlockSegments = 0
                  CptGeo(nCpt) = New clsBaseComponent
                  CptGeo(nCpt).Type = cptType
                  CptGeo(nCpt).Shape.Source = clsBaseGeometry.SourceType.Feature

                  ' Component and Mechanical features measure z with orientation 0. Every other
                  ' type uses the caller's CptOrientation.
                  If cptType = clsBaseComponent.ComponentType.Component Or cptType = clsBaseComponent.ComponentType.Mechanical Then
                    GetZRange(objCurrentComponent, objFeature, cptType, IsAssy, zMax, zMin, 0, 0)
                  Else
                    GetZRange(objCurrentComponent, objFeature, cptType, IsAssy, zMax, zMin, CptOrientation, 0)
                  End If

                  ' Segments from each sketch block instance are appended in order. For example,
                  ' blocks of 3 and 4 segments fill indices 0 to 2, then 3 to 6, giving LineSegs a
                  ' length of 7.
                  vBlockInstances = objSketch.GetSketchBlockInstances()
                  If Not IsNothing(vBlockInstances) Then
                    For lBlock = 0 To UBound(vBlockInstances)
                      Dim objBlockInstance As SketchBlockInstance = Nothing
                      objBlockInstance = vBlockInstances(lBlock)
                      BlockSegs = GetLineSegmentsfromSketchBlocks(objBlockInstance, objCurrentComponent, IsAssy)
                      nBlockSegments = nBlockSegments + BlockSegs.Length
                      Dim iStart As Integer = 0
                      If Not IsNothing(LineSegs) Then
                        iStart = nBlockSegments - BlockSegs.Length
                      End If
                      ReDim Preserve LineSegs(nBlockSegments - 1)
                      BlockSegs.CopyTo(LineSegs, iStart)
                    Next
                  End If

                  ' In lightweight mode, top and bottom component areas get only an empty
                  ' extrusion carrying the z range, with no outline read from the sketch.
                  If Lightweight And (cptType = clsBaseComponent.ComponentType.ComponentTop Or cptType = clsBaseComponent.ComponentType.ComponentBottom) Then
                    CptGeo(nCpt).Shape.AddExtrusion()
                    Dim nExtrusions As Integer = CptGeo(nCpt).Shape.Extrusions.Count()
                    CptGeo(nCpt).Shape.Extrusions(nExtrusions - 1).zMax = zMax
                    CptGeo(nCpt).Shape.Extrusions(nExtrusions - 1).zMin = zMin
                  Else
                    ' For a cut whose sketch has blocks, the sketch's own segments go after the
                    ' block segments. With 7 block segments and 5 cut segments, the cut segments
                    ' fill indices 7 to 11.
                    If LineSegs IsNot Nothing And objFeature.GetTypeName() = "Cut" Then
                      CutSegs = GetLineSegmentsFromSketch(objSketch, objCurrentComponent, IsAssy)
                      If CutSegs IsNot Nothing Then
                        Dim iCutStart As Integer = 0
                        iCutStart = LineSegs.Length
                        nSegs = iCutStart + CutSegs.Length
                        ReDim Preserve LineSegs(nSegs - 1)
                        CutSegs.CopyTo(LineSegs, iCutStart)
                      End If
                    Else
                      ' Without blocks, or for any feature other than a cut, the sketch segments
                      ' are appended too. They start at index 0 when there were no block segments.
                      SketchSegs = GetLineSegmentsFromSketch(objSketch, objCurrentComponent, IsAssy)
                      If SketchSegs IsNot Nothing Then
                        Dim iSketchStart As Integer = 0
                        If LineSegs IsNot Nothing Then
                          iSketchStart = LineSegs.Length
                        End If
                        nSegs = iSketchStart + SketchSegs.Length
                        ReDim Preserve LineSegs(nSegs - 1)
                        SketchSegs.CopyTo(LineSegs, iSketchStart)
                      End If
                    End If

                    If cptType = clsBaseComponent.ComponentType.Component Or cptType = clsBaseComponent.ComponentType.Mechanical Then
                      ' Top and bottom outlines are stored relative to the sketch origin, and the
                      ' origin itself goes into Xpos and Ypos. For example, x = 0.015 with an
                      ' origin of 0.010 becomes 0.005, and Xpos becomes 0.01. The origin is the
                      ' sketch's own (0, 0), not the one left by an earlier feature.
                      xOrigin = 0 : yOrigin = 0
                      SketchtoGlobalCoords(IsAssy, objCurrentComponent, objSketch, xOrigin, yOrigin, 0)
                      If LineSegs Is Nothing Then Exit Select
                      For iSeg As Integer = 0 To UBound(LineSegs)
                        LineSegs(iSeg).x1 = LineSegs(iSeg).x1 - xOrigin
                        LineSegs(iSeg).x2 = LineSegs(iSeg).x2 - xOrigin
                        LineSegs(iSeg).y1 = LineSegs(iSeg).y1 - yOrigin
                        LineSegs(iSeg).y2 = LineSegs(iSeg).y2 - yOrigin
                      Next
                    End If
                  End If

                  ' With no segments at all, the slot stays unfilled and nCpt is not advanced.
                  If LineSegs Is Nothing Then Exit Select

                  ' Cuts and sketch holes pass False as the third AddAndSortLineSegments argument.
                  ' Extrusions, bosses, profiles and base flanges pass True.
                  If objFeature.GetTypeName() = "Cut" Or objFeature.GetTypeName() = "SketchHole" Then
                    CptGeo(nCpt).Shape.AddAndSortLineSegments(LineSegs, False, False)
                  Else
                    CptGeo(nCpt).Shape.AddAndSortLineSegments(LineSegs, False, True)
                  End If
                  CptGeo(nCpt).Shape.AddZHeightData(strName, zMin, zMax)

                  dRotation = ModeltoAssyRotation2(objCurrentComponent)
                  If objCurrentComponent Is Nothing Then
                    CptGeo(nCpt).ID = objSWModel.GetTitle()
                  Else
                    CptGeo(nCpt).ID = objCurrentComponent.GetPathName()
                  End If
                  CptGeo(nCpt).Name = strName
                  CptGeo(nCpt).Shape.Xpos = Math.Round(xOrigin, xyDecimals)
                  CptGeo(nCpt).Shape.Ypos = Math.Round(yOrigin, xyDecimals)
                  CptGeo(nCpt).Shape.Rotation = Math.Round(dRotation, xyDecimals)

                  Select Case cptType
                    ' Board, panel and pallet features widen the shared board z range. The
                    ' BoardZMax = BoardZMin test seeds BoardZMin while the range is still empty.
                    ' For example, with both values at 0, a board spanning -0.0016 to 0 sets
                    ' BoardZMin to -0.0016.
                    Case clsBaseComponent.ComponentType.Board, clsBaseComponent.ComponentType.Panel, clsBaseComponent.ComponentType.Pallet
                      If zMin < BoardZMin Or BoardZMax = BoardZMin Then BoardZMin = zMin
                      If zMax > BoardZMax Then BoardZMax = zMax
                      CptGeo(nCpt).Name = objFeature.Name
                    Case clsBaseComponent.ComponentType.Component, clsBaseComponent.ComponentType.Mechanical
                      ' Component outlines are turned back by the model-to-assembly rotation,
                      ' while that rotation itself is stored in Shape.Rotation.
                      CptGeo(nCpt).Shape.RotateExtrusions(-dRotation)
                    Case Else
                      CptGeo(nCpt).Name = objFeature.Name
                  End Select

                  ' A shape with no extrusions keeps its slot without advancing nCpt, so the next
                  ' feature reuses index nCpt.
                  If CptGeo(nCpt).Shape.nExtrusions = 0 Then
                    ReDim Preserve CptGeo(nCpt)
                  Else
                    nCpt += 1
                  End If
                End If

              Case "CoordSys"
                ' The feature name and UCSName are compared ignoring case. UserDefinedOffset becomes 1 on
                ' success and 2 on failure, and a later matching feature overrides both.
                If objFeature.Name.ToUpper() = clsOptions.Instance.UCSName.ToUpper() And Not Lightweight Then
                  objCoordSysData = objFeature.GetDefinition()
                  If ProcessUserDefinedCoordSys(objCurrentComponent, objCoordSysData, CptOrientation, xOffset, yOffset, zValue, RotOffset, bUpsideDown) Then
                    UpsideDown = bUpsideDown
                    UserDefinedOffset = 1
                  Else
                    UserDefinedOffset = 2
                    RaiseEvent SendFeedback(clsLanguage.langStr(1209, strName), enumPictures.Err)
                  End If
                End If

            End Select
          End If

          ' Suppressed features and unhandled types are passed over, and the walk continues to the
          ' next feature in the tree.
          objFeature = objFeature.GetNextFeature()
        Loop
        ' A slot left by the last feature, which gave no extrusion, is not kept either.
        If nCpt = 0 Then CptGeo = Nothing Else ReDim Preserve CptGeo(nCpt - 1)
      End If

    Catch ex As Exception
    End Try

    Return CptGeo
  End Function

    ''' <summary>
    ''' Sets BoardIndex to the side of the keepout feature named currKeepoutName. A stored exported
    ''' name gives 1 to 5. A measured result gives 1 (at or above the largest body's top) or 2
    ''' (below it). In every other case BoardIndex keeps its incoming value.
    ''' </summary>
    Private Sub GetCurrentKeepoutSide(ByRef objCurrentComponent As Component2, ByRef currKeepoutName As String, ByRef BoardIndex As Integer)

        Dim dMaxArea As Double
        Dim dKeepoutZ As Double
        Dim dBoardZ As Double
        Dim bPropFound As Boolean

        Dim dArea As Double
        Dim strModelName As String
        Dim objFeature As Feature
        Dim strFeatName As String
        Dim objModel As ModelDoc2
        Dim dBox() As Double
        Dim vOrientation As Byte
        Dim strPropName As String
        Dim objActiveDoc As ModelDoc2
        Dim strResolved As String = ""
        Dim strExportedName As String = ""
        Dim bKeepoutFound As Boolean = False

        Dim strFeatType As String
        Dim dBoardZStart As Double
        Dim dKeepoutZStart As Double

        objActiveDoc = objSWApp.ActiveDoc
        ' The property is looked up on the active document under the keepout name plus a suffix.
        ' For example, "KO1" is read as "KO1_ExportedName".
        strPropName = currKeepoutName & "_ExportedName"
        GetCustomValueFromFile(objActiveDoc, strPropName, strExportedName, strResolved)

        ' When the property resolves, its value is matched against five language strings. A value
        ' that matches none of them leaves BoardIndex unchanged.
        If strResolved = "True" Then
            If strExportedName = clsLanguage.langStr(409) Then
                BoardIndex = 1
            ElseIf strExportedName = clsLanguage.langStr(412) Then
                BoardIndex = 2
            ElseIf strExportedName = clsLanguage.langStr(441) Then
                BoardIndex = 3
            ElseIf strExportedName = clsLanguage.langStr(440) Then
                BoardIndex = 4
            ElseIf strExportedName = clsLanguage.langStr(442) Then
                BoardIndex = 5
            End If
        End If

        ' Only a "False" result leads to measurement. Any other strResolved value skips it.
        If strResolved = "False" Then
            Try
                If objCurrentComponent IsNot Nothing Then
                    objModel = objCurrentComponent.GetModelDoc2()
                Else
                    objModel = GetActiveModelDoc2()
                End If

                objFeature = objModel.FirstFeature()
                strModelName = objModel.GetTitle()
                If strModelName.Contains("/") Then
                    StripSuffix(strModelName, "/", strModelName)
                End If

                ' With no CW_Orientation property, orientation 1 is used. A value CByte cannot
                ' convert raises an exception, which is caught, and BoardIndex then stays
                ' unchanged.
                Dim strOrientation As String = GetCustomProperty("", "CW_Orientation", bPropFound)
                If strOrientation = "" Then
                    vOrientation = 1
                Else
                    vOrientation = CByte(strOrientation)
                End If

                Do While objFeature IsNot Nothing
                    strFeatType = objFeature.GetTypeName()
                    strFeatName = objFeature.Name

                    If Not objFeature.IsSuppressed() Then
                        Select Case objFeature.GetTypeName()
                            Case "Extrusion", "Boss", "ProfileFeature"
                                Dim vBox As Object = Nothing
                                ' GetBox returns the feature box as minimum x, y, z followed by
                                ' maximum x, y, z. Index 5 is therefore the top in z, index 4 the
                                ' top in y and index 3 the top in x.
                                objFeature.GetBox(vBox)
                                dBox = vBox
                                dArea = GetBoundingBoxAreaByOrientation(vBox, vOrientation)

                                ' dMaxArea starts at 0 and the test is >=, so among features with
                                ' equal area the later one becomes the board.
                                If dArea >= dMaxArea Then
                                    dMaxArea = dArea
                                    Select Case vOrientation
                                        Case eASSYAlignment.eBOARDALIGNZ, eASSYAlignment.eBOARDALIGNZFLIPPED
                                            dBoardZStart = dBox(2)
                                            ' Coordinates come back in metres and are scaled to
                                            ' millimetres, so a top at 0.0016 becomes 1.6.
                                            dBoardZ = dBox(5) * 1000
                                        Case eASSYAlignment.eBOARDALIGNY, eASSYAlignment.eBOARDALIGNYFLIPPED
                                            dBoardZStart = dBox(1)
                                            dBoardZ = dBox(4) * 1000
                                        Case eASSYAlignment.eBOARDALIGNX, eASSYAlignment.eBOARDALIGNXFLIPPED
                                            dBoardZStart = dBox(0)
                                            dBoardZ = dBox(3) * 1000
                                    End Select
                                End If

                                ' The keepout feature's top is recorded even when that same
                                ' feature is also the largest body.
                                If strFeatName = currKeepoutName Then
                                    bKeepoutFound = True
                                    Select Case vOrientation
                                        Case eASSYAlignment.eBOARDALIGNZ, eASSYAlignment.eBOARDALIGNZFLIPPED
                                            dKeepoutZStart = dBox(2)
                                            dKeepoutZ = dBox(5) * 1000
                                        Case eASSYAlignment.eBOARDALIGNY, eASSYAlignment.eBOARDALIGNYFLIPPED
                                            dKeepoutZStart = dBox(1)
                                            dKeepoutZ = dBox(4) * 1000
                                        Case eASSYAlignment.eBOARDALIGNX, eASSYAlignment.eBOARDALIGNXFLIPPED
                                            dKeepoutZStart = dBox(0)
                                            dKeepoutZ = dBox(3) * 1000
                                    End Select
                                End If
                        End Select
                    End If

                    objFeature = objFeature.GetNextFeature()
                Loop

                ' A keepout whose top is at or above the board top is side 1. For example, a
                ' keepout top of 1.6 against a board top of 1.6 gives 1, and 0.0 against 1.6 gives
                ' 2. A keepout that was not found defaults to side 1.
                If bKeepoutFound Then
                    If dKeepoutZ >= dBoardZ Then
                        BoardIndex = 1
                    Else
                        BoardIndex = 2
                    End If
                Else
                    BoardIndex = 1
                End If

            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns the six-value bounding box of the unsuppressed extrusion or boss with the largest
    ''' area under the class-level AssyAlignment. It returns Nothing when no such feature exists or
    ''' an exception occurs before one is found.
    ''' </summary>
    Private Function GetLargestBodyCoordinatesManually(ByVal objCurrentComponent As Component2) As Double()
      Dim dMaxArea As Double
      Dim dBox() As Double

      Try
        Dim dArea As Double
        Dim strModelName As String
        Dim objFeature As Feature
        Dim objModel As ModelDoc2
        Dim strFeatType As String
        Dim strFeatName As String

        If objCurrentComponent IsNot Nothing Then
          objModel = objCurrentComponent.GetModelDoc2()
        Else
          objModel = GetActiveModelDoc2()
        End If

        objFeature = objModel.FirstFeature()
        strModelName = objModel.GetTitle()
        If strModelName.Contains("/") Then
          StripSuffix(strModelName, "/", strModelName)
        End If

        Do While objFeature IsNot Nothing
          strFeatType = objFeature.GetTypeName()
          strFeatName = objFeature.Name

          If Not objFeature.IsSuppressed() Then
            Select Case objFeature.GetTypeName()
              ' Profile features are not considered here, unlike in GetCurrentKeepoutSide.
              Case "Extrusion", "Boss"
                Dim vBox As Object = Nothing
                objFeature.GetBox(vBox)
                dArea = GetBoundingBoxAreaByOrientation(vBox, AssyAlignment)
                ' With >=, a later feature of equal area replaces the earlier one.
                If dArea >= dMaxArea Then
                  dMaxArea = dArea
                  dBox = vBox
                End If
            End Select
          End If

          objFeature = objFeature.GetNextFeature()
        Loop

      Catch ex As Exception
      End Try

      Return dBox
    End Function

End Class
