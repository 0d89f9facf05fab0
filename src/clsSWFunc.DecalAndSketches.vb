' Builds sketch geometry and features in the shared objSWModel document from component shapes, and
' places a bitmap decal on the top or bottom face. ModelGeometry turns each kept extrusion's line
' segments (millimetres, shifted by the caller offset and the shape position) into sketch lines,
' arcs and circles. It then extrudes either one sketch per extrusion or one sketch for the whole
' shape through ExtrudeAndColour. SketchShape draws the same way but leaves the sketch open.
' Circle IDs are stored on plated and non-plated holes and collected into pipe-separated
' ID=sketchId strings, which GetSketchId later parses from a sketch attribute. InsertSketch must
' open a sketch before the draw helpers run, and ExitSketch closes it when nothing was drawn.
Option Strict Off
Option Explicit On

Imports SolidWorks.Interop.sldworks
Imports System.Linq
Imports SolidWorks.Interop.swconst
Imports System.IO
Imports System.Drawing

Imports cwUDTDEF
Imports cwUDTDEF.clsBaseGeometry
Imports cwOPTDEF

Partial Public Class clsSWFunc

    ' Create decal and add to top surface  - if ISTOP is true else to bottom surface
    Public Function CreateTracesDecal(ByVal tracesBMP As String, ByVal isTop As Boolean) As Boolean
        ' Makes the active document objSWModel, which the other methods here use. It opens the
        ' bitmap only to read its width-to-height ratio and picks the outward top or bottom face
        ' by the Z sign of its normal. It then centres the decal on the bounding box, sizes it
        ' from the box and the ratio, and adds it. Returns False when the image cannot be found or
        ' any step throws.
        objSWModel = CType(objSWApp.ActiveDoc, ModelDoc2)

        Dim blnFlg As Boolean

        Dim objFace As Face = Nothing
        Dim objdecal As Decal
        Dim longstatus As Long = 0
        Dim boxValues As Object = Nothing

        Try

            Dim width As Double
            Dim height As Double
            Dim bmp As Bitmap
            Dim aspectRatio As Double


            ' Attributes are reset to Normal before the file is opened. The Bitmap is disposed
            ' right after reading its size so the file is not held open when the decal references
            ' it. For example, a 2000 x 1000 pixel image gives aspectRatio 2.0.
            If File.Exists(tracesBMP) Then
                File.SetAttributes(tracesBMP, FileAttributes.Normal)
                bmp = New Bitmap(tracesBMP)
                aspectRatio = bmp.Width / bmp.Height
                bmp.Dispose()
            Else
                Dim tracesBMPTemp As String
                Dim tempPath As String = System.IO.Path.GetTempPath()
                ' Falls back to a file of the same name in the temp folder and copies it to the
                ' requested path, overwriting, so the decal still points at tracesBMP. For
                ' dir\traces.bmp the temp path plus traces.bmp is checked. A path with no
                ' backslash gives LastIndexOf -1, so the whole string is used as the name.
                Dim lastSeparator As Integer = tracesBMP.LastIndexOf("\"c)
                tracesBMPTemp = tracesBMP.Substring(lastSeparator + 1)
                tracesBMPTemp = tempPath & tracesBMPTemp
                If File.Exists(tracesBMPTemp) Then
                    File.SetAttributes(tracesBMPTemp, FileAttributes.Normal)
                    File.Copy(tracesBMPTemp, tracesBMP, True)
                    bmp = New Bitmap(tracesBMP)
                    aspectRatio = bmp.Width / bmp.Height
                    bmp.Dispose()
                Else
                    ' Neither location holds the image, so no decal is made.
                    Return False
                End If
            End If

            ' Preference toggle 438 is written only when storeDecalsInModel is set and the toggle
            ' is currently off.
            If storeDecalsInModel Then
                If Not objSWModel.GetUserPreferenceToggle(438) Then
                    objSWModel.SetUserPreferenceToggle(438, True)
                End If
            End If

            Dim objModelDocExtension As ModelDocExtension = objSWModel.Extension
            Dim objSelMgr As SelectionMgr = objSWModel.SelectionManager

            ' The Decal is also used as its RenderMaterial: texture, mapping and size are set
            ' through rm, and the same object is then passed to AddDecal.
            objdecal = objModelDocExtension.CreateDecal
            Dim rm As RenderMaterial = objdecal

            Dim vFaceArr As Object
            If isTop = True Then
                ' Add to top 

                If clsOptions.Instance.PADSOnlyTopAndBottomLayers = True Then
                    ' With PADSOnlyTopAndBottomLayers on, the top decal face is taken from
                    ' objBottomFace as well. Of its first two faces, index 0 is used unless its
                    ' normal Z component is negative, in which case index 1 is used.
                    vFaceArr = objBottomFace.GetFaces
                    objFace = vFaceArr(0)
                    If objFace.Normal(2) < 0 Then
                        objFace = vFaceArr(1)
                    End If
                Else
                    ' Same rule on objTopFace's faces: index 0 unless its normal points down, then
                    ' index 1.
                    vFaceArr = objTopFace.GetFaces
                    objFace = vFaceArr(0)
                    If objFace.Normal(2) < 0 Then
                        objFace = vFaceArr(1)
                    End If
                End If



                rm.AddEntity(objFace)

            Else
                ' Add to bottom face

                vFaceArr = objBottomFace.GetFaces
                ' Bottom uses the reverse rule: index 1 is kept unless its normal Z component is
                ' positive, in which case index 0 is used.
                objFace = vFaceArr(1)
                If objFace.Normal(2) > 0 Then
                    objFace = vFaceArr(0)
                End If

                rm.AddEntity(objFace)
            End If


            rm.FileName = ""
            rm.TextureFilename = tracesBMP
            rm.MappingType = 1
            rm.ProjectionReference = 3

            If isTop = True Then

                ' The box comes from objTopFace, or from objBottomFace when there is no top
                ' object. Below, indices 0 and 1 are read as the X and Y minima and 3 and 4 as the
                ' maxima.
                If IsNothing(objTopFace) Then
                    'Get the faces dimension for decal projection
                    objBottomFace.GetBox(boxValues)

                Else
                    'Get the faces dimension for decal projection
                    objTopFace.GetBox(boxValues)
                End If

            Else
                'Get the faces dimension for decal projection
                objBottomFace.GetBox(boxValues)
                ' Bottom decals are mirrored across their width, since that face is seen from the
                ' opposite side.
                rm.WidthMirror = True
            End If

            ' The decal centre is the midpoint of the box in X and Y. For example, X from 0.02 to
            ' 0.12 gives XPosition 0.07 and width 0.10.
            rm.XPosition = (boxValues(3) - boxValues(0)) / 2 + boxValues(0)
            rm.YPosition = (boxValues(4) - boxValues(1)) / 2 + boxValues(1)
            width = boxValues(3) - boxValues(0)
            height = boxValues(4) - boxValues(1)

            ' The longer board side is enlarged by 10% and the other side follows from the bitmap
            ' ratio. For example, a 0.10 x 0.05 board with aspectRatio 2.0 gives Width 0.11 and Height
            ' 0.055. A square board takes the height branch.
            If height >= width Then

                rm.Height = height * 1.1
                rm.Width = rm.Height * aspectRatio

            ElseIf width > height Then

                rm.Width = width * 1.1
                rm.Height = rm.Width / aspectRatio

            End If

            ' With a fixed ratio and fitting off, the Width and Height set above are kept as given
            ' rather than stretched to the face.
            rm.FixedAspectRatio = True
            rm.FitHeight = False
            rm.FitWidth = False

            'add decal to swm
            blnFlg = objModelDocExtension.AddDecal(objdecal, longstatus)

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Places the geometry at the shape's own position, with xOffset, yOffset and zOffset all 0.
    ''' </summary>
    Public Function ModelGeometry(ByRef GeometryIn As clsBaseComponent, _
                                            ByVal InsertNewSketch As Byte, _
                                            ByVal OrientationIn As Byte, _
                                            ByVal NameIn As String, _
                                            ByVal Rval As Byte, _
                                            ByVal Gval As Byte, _
                                            ByVal Bval As Byte, _
                                            ByVal Tval As Byte, _
                                            ByVal ForceNegative As Boolean, Optional ByRef platedHoleString As String = "", Optional ByRef unplatedHoleString As String = "") As Boolean

        Return ModelGeometry(GeometryIn, InsertNewSketch, OrientationIn, NameIn, Rval, Gval, Bval, Tval, 0, 0, 0, ForceNegative, platedHoleString, unplatedHoleString)

    End Function

    ''' <summary>
    ''' Draws every extrusion, not only cuts, by passing onlyCuts as False to the full overload.
    ''' </summary>
    Public Function ModelGeometry(ByRef GeometryIn As clsBaseComponent, _
                                            ByVal InsertNewSketch As Byte, _
                                            ByVal OrientationIn As Byte, _
                                            ByVal NameIn As String, _
                                            ByVal Rval As Byte, _
                                            ByVal Gval As Byte, _
                                            ByVal Bval As Byte, _
                                            ByVal Tval As Byte, _
                                            ByVal xOffset As Double, _
                                            ByVal yOffset As Double, _
                                            ByVal zOffset As Double, _
                                            ByVal ForceNegative As Boolean, Optional ByRef platedHoleString As String = "", Optional ByRef unplatedHoleString As String = "") As Boolean

        Return ModelGeometry(GeometryIn, InsertNewSketch, OrientationIn, NameIn, Rval, Gval, Bval, Tval, xOffset, yOffset, zOffset, ForceNegative, False, platedHoleString, unplatedHoleString)



    End Function

    ''' <summary>
    ''' Draws each kept extrusion's segments into a sketch and turns them into features.
    ''' InsertNewSketch 1 opens one sketch for all extrusions and extrudes it once at the end.
    ''' InsertNewSketch 2 opens and extrudes a sketch per extrusion. Any other value draws into
    ''' whatever sketch is open and extrudes nothing. Returns False when nothing was drawn or an
    ''' exception occurs.
    ''' </summary>
    Public Function ModelGeometry(ByRef GeometryIn As clsBaseComponent, _
                                            ByVal InsertNewSketch As Byte, _
                                            ByVal OrientationIn As Byte, _
                                            ByVal NameIn As String, _
                                            ByVal Rval As Byte, _
                                            ByVal Gval As Byte, _
                                            ByVal Bval As Byte, _
                                            ByVal Tval As Byte, _
                                            ByVal xOffset As Double, _
                                            ByVal yOffset As Double, _
                                            ByVal zOffset As Double, _
                                            ByVal ForceNegative As Boolean, _
                                            ByVal onlyCuts As Boolean, _
                                            ByRef platedHoleString As String, _
                                            ByRef unplatedHoleString As String) As Boolean


        'Draws the by GeometryIn (as passed) at the plane and orientation specified by the graphics controls on the form
        Dim X1 As Double
        Dim Y1 As Double
        Dim X2 As Double
        Dim Y2 As Double
        Dim CtrX As Double
        Dim CtrY As Double
        Dim Constrain As Boolean
        Dim Found As Boolean
        ' DrawCircle sets this to the ID of the last circle created; holes record it through
        ' SetSketchId.
        Dim sketchId As Object = Nothing

        ' Suffix counter for feature names when a shape has several extrusions; it advances only
        ' when a numbered feature is made.
        Dim extrusionNumber As Integer = 1

        Try

            'Whether to add sketch constraints to the sketch
            Constrain = clsOptions.Instance.ConstrainGeometry

            'This will insert a new sketch - existing geometry in the sketch for iteration 0 will determine the orientation
            If InsertNewSketch = 1 Then
                ' A flat first extrusion (zero height) above z=0 gets a new plane at its zMin,
                ' named like z=1.6. The sketch is then opened without reselecting the default
                ' plane.
                If GeometryIn.Shape.Extrusions(0).Height = 0 And GeometryIn.Shape.Extrusions(0).zMin > 0 Then
                    CreateZOffsetPlane(GeometryIn.Shape.Extrusions(0).zMin, "z=" & GeometryIn.Shape.Extrusions(0).zMin)
                    InsertSketch(OrientationIn, False)
                Else
                    InsertSketch(OrientationIn, True)
                End If
            End If

            For Each Extrusion As clsExtrusion In GeometryIn.Shape.Extrusions

                ' With onlyCuts set, only extrusions of type etNegative pass; otherwise all do.
                If onlyCuts = False OrElse Extrusion.ExtrudeType = clsExtrusion.enmExtrudeType.etNegative Then


                    If Not Extrusion.IsFilteredOut() Then

                        If InsertNewSketch = 2 Then
                            'Case of the feature being created for each extrusion
                            ' As above, the offset plane is not replaced by the default plane.
                            If GeometryIn.Shape.Extrusions(0).Height = 0 And GeometryIn.Shape.Extrusions(0).zMin > 0 Then
                                CreateZOffsetPlane(GeometryIn.Shape.Extrusions(0).zMin, "z=" & GeometryIn.Shape.Extrusions(0).zMin)
                                InsertSketch(OrientationIn, False)
                            Else
                                InsertSketch(OrientationIn, True)
                            End If
                        End If

                        'Lets check whether the geometry is rotated and has to be rotated first before being modelled.
                        'We can't end up manipulating the rotation of the filtered shape directly as we will destroy those rotation values for later use - particularly when the geometry is circular
                        'Therefore, we create a shape within and employ these rotation values

                        If (Extrusion.Rotation <> 0) Then
                            Extrusion.Rotate(Extrusion.Rotation)
                        End If


                        ' Each segment end is shifted by the caller offset and the shape position,
                        ' then divided by 1000 to turn millimetres into metres. For example, x1
                        ' 12.5 with xOffset 0 and Xpos 10 gives X1 0.0225.
                        For j As Integer = 0 To Extrusion.nLineSegments - 1

                            X1 = (Extrusion.LineSegments(j).x1 + xOffset + GeometryIn.Shape.Xpos) / 1000
                            Y1 = (Extrusion.LineSegments(j).y1 + yOffset + GeometryIn.Shape.Ypos) / 1000
                            X2 = (Extrusion.LineSegments(j).x2 + xOffset + GeometryIn.Shape.Xpos) / 1000
                            Y2 = (Extrusion.LineSegments(j).y2 + yOffset + GeometryIn.Shape.Ypos) / 1000
                            Select Case Extrusion.LineSegments(j).segType
                                Case clsLineSegment.enumsegType.st_lin
                                    DrawLine(X1, Y1, X2, Y2, Constrain)
                                Case clsLineSegment.enumsegType.st_arc
                                    ' The sign of IncludeAngle picks the side. Negative passes -1
                                    ' to ArcCentre and draws a clockwise arc; zero or positive
                                    ' passes 1 and draws counter-clockwise. Only the magnitude is
                                    ' passed as the included angle.
                                    If Extrusion.LineSegments(j).IncludeAngle < 0 Then
                                        Call ArcCentre(X1, Y1, X2, Y2, Math.Abs(Extrusion.LineSegments(j).IncludeAngle), -1, CtrX, CtrY)
                                        DrawArc(X1, Y1, X2, Y2, CtrX, CtrY, True, Constrain)
                                    Else
                                        Call ArcCentre(X1, Y1, X2, Y2, Math.Abs(Extrusion.LineSegments(j).IncludeAngle), 1, CtrX, CtrY)
                                        DrawArc(X1, Y1, X2, Y2, CtrX, CtrY, False, Constrain)
                                    End If
                                Case clsLineSegment.enumsegType.st_circle
                                    ' Circles use the start point as centre. Zero or negative
                                    ' diameters draw nothing but still set Found.
                                    If Extrusion.LineSegments(j).Diameter > 0 Then
                                        DrawCircle(X1, Y1, Extrusion.LineSegments(j).Diameter, Constrain, sketchId)
                                    End If
                            End Select
                            ' Found stays True once any segment of any extrusion has been
                            ' processed; nothing in this loop sets it back.
                            Found = True
                        Next
                        ' For hole components, the last circle ID is stored on the hole and
                        ' appended to the plated or non-plated string; other types leave both
                        ' strings unchanged. This runs once per extrusion, so a hole with several
                        ' extrusions is appended once for each.
                        If GeometryIn.Type = clsBaseComponent.ComponentType.Platedhole Then
                            SetSketchId(GeometryIn, sketchId, platedHoleString)
                        ElseIf GeometryIn.Type = clsBaseComponent.ComponentType.NonPlatedHole Then
                            SetSketchId(GeometryIn, sketchId, unplatedHoleString)
                        End If
                        If InsertNewSketch = 2 Then
                            If Found = True Then
                                'Case of the feature being created for each extrusion
                                Dim extrName As String
                                ' A single-extrusion shape uses NameIn as it is. Otherwise names
                                ' are numbered in drawing order, e.g. Pad 1, Pad 2, and
                                ' filtered-out extrusions use no number.
                                If GeometryIn.Shape.nExtrusions = 1 Then
                                    extrName = NameIn
                                Else
                                    extrName = NameIn & " " & extrusionNumber
                                    extrusionNumber = extrusionNumber + 1
                                End If
                                ExtrudeAndColour(extrName, Extrusion, Rval, Gval, Bval, Tval, zOffset, ForceNegative)
                            Else
                                'exit sketch if an extrusion wasn't drawn
                                ExitSketch()
                                ' An empty per-extrusion sketch is closed and the call returns at
                                ' once, so later extrusions are not drawn.
                                Return False
                            End If
                        End If
                    End If

                End If
            Next

            If InsertNewSketch = 1 Then
                'Case of the feature being created at the end of this routine on exit
                If Found = True Then
                    ' The combined sketch takes its extrusion settings from the first extrusion,
                    ' whether or not that one passed the filters.
                    ExtrudeAndColour(NameIn, GeometryIn.Shape.Extrusions(0), Rval, Gval, Bval, Tval, zOffset, ForceNegative)
                Else
                    'exit sketch if an extrusion wasn't drawn
                    ExitSketch()
                    Return False
                End If


            End If

            Return True

        Catch ex As Exception

            Return False
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Finds the sketch ID saved for a hole in the pipe-separated ID=sketchId list read from the
    ''' plated or non-plated sketch attribute. The ID must be followed by =, so H1 does not match an
    ''' entry H10=4. With H1=5|H2=7, hole H2 gives 7. Returns an empty string when the hole, its ID,
    ''' the attribute or the list is missing, or when no entry matches.
    ''' </summary>
    Public Function GetSketchId(h As clsHole) As String
        If h Is Nothing Then Return ""
        If h.ID = "" Then Return ""

        Dim isPlated As Boolean = (h.Type = clsBaseComponent.ComponentType.Platedhole)

        Dim sketchIdString As String
        Dim attr As SolidWorks.Interop.sldworks.Attribute
        Dim sketch As Sketch = Nothing

        attr = GetSketchAttribute(isPlated, sketch) ' we are looking for the naming attribute on the sketch isPlated = pad sketches 

        If attr Is Nothing Then Return ""

        sketchIdString = GetSketchIdsFromAttribute(attr)

        If sketchIdString = "" Then Return ""

        Dim sa() As String = sketchIdString.Split("|")
        For Each s In sa
            If s.StartsWith(h.ID & "=") Then
                ' The value is taken after the last =, so an entry such as H1=a=b yields b.
                Dim sb() As String = s.Split("=")
                Return sb(sb.Length - 1)
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Appends ID=SWSketchId, adding a | separator only when the string is not empty. For example,
    ''' an empty string plus H1 with 5 gives H1=5, then H2 with 7 gives H1=5|H2=7. A hole with no ID
    ''' or no sketch ID is not added, and the method returns False.
    ''' </summary>
    Private Function AddSketchId(h As clsHole, ByRef sketchStr As String) As Boolean
        If h Is Nothing Then Return False
        If h.ID = "" Or h.SWSketchId = "" Then Return False

        If sketchStr <> "" Then
            sketchStr = sketchStr & "|"
        End If
        sketchStr = sketchStr & h.ID & "=" & h.SWSketchId

        Return True
    End Function

    ''' <summary>
    ''' A String ID is stored directly; any other object type is handed to the hole's own
    ''' SetSketchId. A Nothing ID leaves the hole's current SWSketchId, which is still appended if
    ''' it is set.
    ''' </summary>
    Public Function SetSketchId(h As clsHole, sketchId As Object, ByRef sketchStr As String) As Boolean
        If sketchId IsNot Nothing Then
            If sketchId.GetType() Is GetType(String) Then
                h.SWSketchId = CStr(sketchId)
            Else
                h.SetSketchId(sketchId)
            End If
        End If

        Return AddSketchId(h, sketchStr)
    End Function

    ''' <summary>
    ''' Draws a shape's extrusions into sketches the same way ModelGeometry does, but never extrudes
    ''' and records no circle IDs. The sketch is left open for the caller. Here the offset is added
    ''' after the shape position, which gives the same sum.
    ''' </summary>
    Public Function SketchShape(ByRef ShapeIn As clsBaseGeometry, _
                                            ByVal InsertNewSketch As Byte, _
                                            ByVal OrientationIn As Byte, _
                                            ByVal NameIn As String, _
                                            ByVal Rval As Byte, _
                                            ByVal Gval As Byte, _
                                            ByVal Bval As Byte, _
                                            ByVal Tval As Byte, _
                                            ByVal xOffset As Double, _
                                            ByVal yOffset As Double, _
                                            ByVal zOffset As Double, _
                                            ByVal ForceNegative As Boolean) As Boolean

        Dim CtrX As Double
        Dim CtrY As Double
        Dim Found As Boolean

        Try

            Dim X1 As Double
            Dim Y1 As Double
            Dim X2 As Double
            Dim Y2 As Double
            Dim Constrain As Boolean = clsOptions.Instance.ConstrainGeometry

            If InsertNewSketch = 1 Then
                ' A shape whose first extrusion has zMax 0 but that sits at a positive zOffset is
                ' sketched on the face matching the orientation. When no such face is found, a
                ' plane at zOffset is selected instead.
                If zOffset > 0 And ShapeIn.Extrusions(0).zMax = 0 Then
                    If Not SelectBoardFace(OrientationIn) Then
                        SelectBoardTopPlane(zOffset)
                    End If
                    InsertSketch(OrientationIn, False)
                Else
                    InsertSketch(OrientationIn, True)
                End If
            End If

            For Each Extrusion As clsExtrusion In ShapeIn.Extrusions

                If Not Extrusion.IsFilteredOut() Then

                    If InsertNewSketch = 2 Then
                        ' Mode 2 opens a fresh sketch on the default plane for each extrusion;
                        ' InsertSketch closes the previous one without extruding it.
                        InsertSketch(OrientationIn, True)
                    End If

                    If (Extrusion.Rotation <> 0) Then
                        Extrusion.Rotate(Extrusion.Rotation)
                    End If

                    For j As Integer = 0 To Extrusion.nLineSegments - 1

                        X1 = (Extrusion.LineSegments(j).x1 + ShapeIn.Xpos + xOffset) / 1000
                        Y1 = (Extrusion.LineSegments(j).y1 + ShapeIn.Ypos + yOffset) / 1000
                        X2 = (Extrusion.LineSegments(j).x2 + ShapeIn.Xpos + xOffset) / 1000
                        Y2 = (Extrusion.LineSegments(j).y2 + ShapeIn.Ypos + yOffset) / 1000
                        Select Case Extrusion.LineSegments(j).segType
                            Case clsLineSegment.enumsegType.st_lin
                                DrawLine(X1, Y1, X2, Y2, Constrain)
                            Case clsLineSegment.enumsegType.st_arc
                                If Extrusion.LineSegments(j).IncludeAngle < 0 Then
                                    Call ArcCentre(X1, Y1, X2, Y2, Math.Abs(Extrusion.LineSegments(j).IncludeAngle), -1, CtrX, CtrY)
                                    DrawArc(X1, Y1, X2, Y2, CtrX, CtrY, True, Constrain)
                                Else
                                    Call ArcCentre(X1, Y1, X2, Y2, Math.Abs(Extrusion.LineSegments(j).IncludeAngle), 1, CtrX, CtrY)
                                    DrawArc(X1, Y1, X2, Y2, CtrX, CtrY, False, Constrain)
                                End If
                            Case clsLineSegment.enumsegType.st_circle
                                If Extrusion.LineSegments(j).Diameter > 0 Then
                                    DrawCircle(X1, Y1, Extrusion.LineSegments(j).Diameter, Constrain)
                                End If
                        End Select
                        Found = True
                    Next

                    If InsertNewSketch = 2 Then
                        If Not Found Then
                            'exit sketch if an extrusion wasn't drawn
                            ExitSketch()
                            Return False
                        End If
                    End If
                End If
            Next

            If InsertNewSketch = 1 Then
                If Not Found Then
                    'exit sketch if an extrusion wasn't drawn
                    ExitSketch()
                    Return False
                End If
            End If

            Return True

        Catch ex As Exception

            Return False
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Selects the face GetFaceFromOrientation finds, with the append flag off. Returns False when
    ''' there is none, so the caller can fall back to a plane.
    ''' </summary>
    Private Function SelectBoardFace(ByRef Orientation As Byte) As Boolean
        Dim boardFace As Entity = GetFaceFromOrientation(Orientation, objSWModel)

        If boardFace IsNot Nothing Then
            boardFace.Select(False)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Scans the faces of the body that GetLargestBodyByExtents returns and gives back the first
    ''' whose normal equals the target vector in every component. The comparison is exact, so a face
    ''' tilted by any amount is skipped. Faces whose normal cannot be read are passed over by the
    ''' empty Catch. Returns Nothing if there is no body, no faces or no match.
    ''' </summary>
    Private Function GetFaceFromOrientation(ByVal Orientation As Byte, ByVal part As PartDoc) As Entity
        Dim body As Body2 = GetLargestBodyByExtents(part, Orientation)
        Dim faces As Object
        Dim targetNormal As Double() = GetNormalFromOrientation(Orientation)

        If body IsNot Nothing Then
            faces = body.GetFaces()
            If faces IsNot Nothing Then
                For Each bodyFace As Face2 In faces
                    Dim faceNormal As Object
                    faceNormal = bodyFace.Normal
                    Try
                        If faceNormal(0) = targetNormal(0) And faceNormal(1) = targetNormal(1) And faceNormal(2) = targetNormal(2) Then
                            Return bodyFace
                        End If
                    Catch ex As Exception

                    End Try
                Next
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Maps orientation codes 1 to 6 to the unit normals +Z, +Y, +X, -Z, -Y and -X. Any other value
    ''' returns the zero vector.
    ''' </summary>
    Private Function GetNormalFromOrientation(ByVal Orientation As Byte) As Double()
        Dim normal(2) As Double

        Select Case Orientation
            Case 1
                normal(0) = 0
                normal(1) = 0
                normal(2) = 1
            Case 2
                normal(0) = 0
                normal(1) = 1
                normal(2) = 0
            Case 3
                normal(0) = 1
                normal(1) = 0
                normal(2) = 0
            Case 4
                normal(0) = 0
                normal(1) = 0
                normal(2) = -1
            Case 5
                normal(0) = 0
                normal(1) = -1
                normal(2) = 0
            Case 6
                normal(0) = -1
                normal(1) = 0
                normal(2) = 0
        End Select

        Return normal
    End Function

    ''' <summary>
    ''' SketchManager.InsertSketch toggles sketch mode, so any active sketch is closed first. It
    ''' then optionally selects the default plane, whose name is set from the Orientation option
    ''' when empty, and opens the new sketch on the current selection. With SelectDefaultPlane
    ''' False, the caller must have selected a face or plane beforehand. The selection is cleared
    ''' afterwards so it does not affect later drawing.
    ''' </summary>
    Public Function InsertSketch(ByVal OrientationIn As Byte, ByVal SelectDefaultPlane As Boolean) As Boolean
        Try
            If objSWModel.GetActiveSketch2() IsNot Nothing Then
                objSWModel.SketchManager.InsertSketch(False)
            End If

            If SelectDefaultPlane Then
                If SketchPlaneName = "" Then
                    SetSketchPlaneName(clsOptions.Instance.Orientation)
                End If
                SelectPlaneByName(SketchPlaneName)
            End If

            objSWModel.SketchManager.InsertSketch(True)
            objSWModel.ClearSelection2(True)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sketch coordinates are metres in the sketch plane, so z is always 0.
    ''' </summary>
    Private Sub DrawLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Constrain As Boolean)
        ' only called by ModelGeometry

        objSWModel.SketchManager.CreateLine(x1, y1, 0, x2, y2, 0)

        ' Adds a fixed relation so the segment keeps its position as later segments are added to
        ' the same sketch.
        If Constrain = True Then objSWModel.SketchAddConstraints("sgFIXED")

    End Sub

    ''' <summary>
    ''' Creates an arc from its centre, start and end points; in the SolidWorks API, direction -1 is
    ''' clockwise and 1 is counter-clockwise.
    ''' </summary>
    Private Sub DrawArc(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, _
                         ByVal CtrX As Double, ByVal CtrY As Double, ByVal Clockwise As Boolean, ByVal Constrain As Boolean)


        ' only called by ModelGeometry

        If Clockwise = True Then
            objSWModel.SketchManager.CreateArc(CtrX, CtrY, 0, x1, y1, 0, x2, y2, 0, -1)
        Else
            objSWModel.SketchManager.CreateArc(CtrX, CtrY, 0, x1, y1, 0, x2, y2, 0, 1)
        End If

        If Constrain = True Then objSWModel.SketchAddConstraints("sgFIXED")

    End Sub

    ''' <summary>
    ''' DiameterIn is halved and divided by 1000, e.g. 1.0 gives a radius of 0.0005 m. The created
    ''' segment's ID is written to sketchId; if creation fails, sketchId keeps its earlier value.
    ''' </summary>
    Private Sub DrawCircle(CtrX As Double, CtrY As Double, DiameterIn As Double, Constrain As Boolean, Optional ByRef sketchId As Object = Nothing)

        Dim sketchSeg As SketchSegment = objSWModel.SketchManager.CreateCircleByRadius(CtrX, CtrY, 0, DiameterIn / 2000) ' input to CreateCircleByRadius is radius in meters 
        If Not sketchSeg Is Nothing Then
            sketchId = sketchSeg.GetID
        End If

        If Constrain = True Then objSWModel.SketchAddConstraints("sgFIXED")


    End Sub


    ''' <summary>
    ''' Toggles sketch mode with a rebuild to close the open sketch. Callers use it when nothing was
    ''' drawn, so no feature is made from an empty sketch. Does nothing when no document is set.
    ''' </summary>
    Public Sub ExitSketch()


        If Not objSWModel Is Nothing Then
            objSWModel.SketchManager.InsertSketch(True)
        End If



    End Sub

End Class
