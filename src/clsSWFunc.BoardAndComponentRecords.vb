Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Xml.Serialization
Imports System.Reflection
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools
Imports SolidWorksTools.File
Imports System.Runtime.InteropServices.Marshal
Imports cwOPTDEF
Imports cwUDTDEF
Imports cwDatabase
Imports cwLanguage
Imports SolidWorks.Interop.SWRoutingLib

Partial Public Class clsSWFunc

#Region "Private Function"
    'Input:
    'IN: objCurrentComponent, which is the part or subassembly being processed
    'IN: swFeature which will exist for extruded surface bodies, which will exist as features
    'IN: GeometryType, indicates whether geometry type is a cut or a board
    'IN: IsAssy is true when the part processed is nested in an assembly
    'Output:
    'Out: RangeMax and RangeMin represent the top and bottom of the surface or SMT cutouts in the SWV (-ve is downwards while facing the SWV)
    Private Function GetZRange(ByRef objCurrentComponent As Component2, _
                             ByRef swFeature As Feature, _
                            ByVal GeometryType As clsBaseComponent.ComponentType, _
                            ByVal IsAssy As Boolean, _
                            ByRef ZMaxVal As Double, _
                            ByRef ZMinVal As Double, _
                            Optional ByVal CptOrientation As Byte = 0, _
                            Optional ByVal BoardOrientation As Byte = 0) As Boolean

        Dim boxValues As Object = Nothing
        Dim xMaxVal As Double
        Dim xMinVal As Double
        Dim yMaxVal As Double
        Dim yMinVal As Double
        Dim zMaxCoord As Double
        Dim zMinCoord As Double
        Dim numRound As Integer = 6
        Dim ownerFeature As Feature

        If IsAssy = True And (GeometryType = clsBaseComponent.ComponentType.Connector Or GeometryType = clsBaseComponent.ComponentType.Component Or GeometryType = clsBaseComponent.ComponentType.Mechanical Or GeometryType = clsBaseComponent.ComponentType.Outline) Then
            boxValues = objCurrentComponent.GetBox(False, True)
            ' With no box (Nothing or DBNull) there is nothing to index, so stop before reading the
            ' six coordinates.
            If boxValues Is Nothing OrElse boxValues Is DBNull.Value Then
                Return False
            End If

            ' The SOLIDWORKS box is {xmin, ymin, zmin, xmax, ymax, zmax} in metres. AssyAlignment
            ' picks which axis is normal to the board, and * 1000 gives millimetres, e.g. 0.0016 m
            ' -> 1.6 mm. Any other alignment leaves both values at 0.
            Select Case AssyAlignment
                Case eASSYAlignment.eBOARDALIGNY, eASSYAlignment.eBOARDALIGNYFLIPPED
                    zMinCoord = boxValues(1) * 1000
                    zMaxCoord = boxValues(4) * 1000
                Case eASSYAlignment.eBOARDALIGNX, eASSYAlignment.eBOARDALIGNXFLIPPED
                    zMinCoord = boxValues(0) * 1000
                    zMaxCoord = boxValues(3) * 1000
                Case eASSYAlignment.eBOARDALIGNZ, eASSYAlignment.eBOARDALIGNZFLIPPED
                    zMinCoord = boxValues(2) * 1000
                    zMaxCoord = boxValues(5) * 1000
            End Select
            If zMaxCoord < zMinCoord Then
                Dim tmpVal As Double = zMaxCoord
                zMaxCoord = zMinCoord
                zMinCoord = tmpVal
            End If
        ElseIf Not swFeature Is Nothing Then
            ' A sketch profile has no depth of its own, so the box comes from the owning feature
            ' when that is an extrusion, cut, boss or base flange. Otherwise the profile's own box
            ' is used.
            If swFeature.GetTypeName = "ProfileFeature" Then
                ownerFeature = swFeature.GetOwnerFeature
                If ownerFeature IsNot Nothing Then
                    If ownerFeature.GetTypeName = "ProfileFeature" = True Then
                        ownerFeature = swFeature.GetParents()(0)
                    End If
                End If
                If ownerFeature Is Nothing Then
                    swFeature.GetBox(boxValues)
                Else
                    If ownerFeature.GetTypeName = "Extrusion" Or ownerFeature.GetTypeName = "Cut" Or ownerFeature.GetTypeName = "Boss" Or ownerFeature.GetTypeName = "SMBaseFlange" = True Then
                        ownerFeature.GetBox(boxValues)
                    Else
                        swFeature.GetBox(boxValues)
                    End If
                End If
                ownerFeature = Nothing
            Else
                swFeature.GetBox(boxValues)
            End If 'end check on swFeature being a profile
            If boxValues Is Nothing Then : Return False : End If
            xMinVal = boxValues(0)
            yMinVal = boxValues(1)
            zMinCoord = boxValues(2)
            xMaxVal = boxValues(3)
            yMaxVal = boxValues(4)
            zMaxCoord = boxValues(5)
            If CptOrientation <> 0 Then
                ' Change the x, y based on CptOrientation 
                ModeltoGlobalCoords(objCurrentComponent, xMinVal, yMinVal, zMinCoord, CptOrientation)
                ModeltoGlobalCoords(objCurrentComponent, xMaxVal, yMaxVal, zMaxCoord, CptOrientation)
            ElseIf BoardOrientation <> 0 Then
                ' Change the x, y based on BoardOrientation 
                ModeltoGlobalCoords(objCurrentComponent, xMinVal, yMinVal, zMinCoord, BoardOrientation)
                ModeltoGlobalCoords(objCurrentComponent, xMaxVal, yMaxVal, zMaxCoord, BoardOrientation)
            Else
                ModeltoGlobalCoords(objCurrentComponent, xMinVal, yMinVal, zMinCoord, 0)
                ModeltoGlobalCoords(objCurrentComponent, xMaxVal, yMaxVal, zMaxCoord, 0)
            End If
            'now take care of the top and bottom of the surface body
            'The max ZMin and minimum Zmax need to be taken to the board/cut bottom and top
            If zMaxCoord < zMinCoord Then
                Dim tmpVal As Double = zMaxCoord
                zMaxCoord = zMinCoord
                zMinCoord = tmpVal
            End If
        End If 'end check on assy
        ZMaxVal = Math.Round(zMaxCoord, numRound)
        ZMinVal = Math.Round(zMinCoord, numRound)
        Return True

    End Function

#End Region

#Region "Private Functions"
    'Input:
    'IN: GeometryType, indicates whether geometry type is a cut or a board
    'IN: IsAssy is true when the part processed is nested in an assembly
    'Output:
    'Out: RangeMax and RangeMin represent the top and bottom of the surface or SMT cutouts in the SWV (-ve is downwards while facing the SWV)
    Private Function GetZRange2(ByRef objCurrentComponent As Component2, _
                            ByVal GeometryType As clsBaseComponent.ComponentType, _
                            ByVal IsAssy As Boolean, _
                            ByRef ZMaxVal As Double, _
                            ByRef ZMinVal As Double, _
                            ByRef Coords() As Double, _
                            Optional ByVal BoardOrientation As Byte = 0) As Boolean

        Dim xMinVal As Double
        Dim xMaxVal As Double
        Dim yMinVal As Double
        Dim yMaxVal As Double
        Dim zMinCoord As Double
        Dim zMaxCoord As Double
        Dim numRound As Integer = 4

        ' Component is not in this list, so for that type ZMaxVal and ZMinVal come back as 0.
        If GeometryType = clsBaseComponent.ComponentType.Connector Or GeometryType = clsBaseComponent.ComponentType.Outline Or GeometryType = clsBaseComponent.ComponentType.Mechanical Or GeometryType = clsBaseComponent.ComponentType.Hole Then
            Dim sldswPartDoc As PartDoc
            ' Coords is ByRef. When the caller passes Nothing it is filled here and handed back,
            ' so a later call can reuse the same box.
            If IsNothing(Coords) = True Then
                Try
                    If objCurrentComponent Is Nothing Then
                        ' With no component, the active document is read as a part. If it is not a
                        ' part, the cast fails and the Catch returns False.
                        sldswPartDoc = objSWApp.ActiveDoc
                        Coords = sldswPartDoc.GetPartBox(True)
                    Else
                        Coords = objCurrentComponent.GetBox(False, True)
                    End If
                Catch
                    Return False
                End Try
            End If
            If Coords Is Nothing = True Then : Return False : End If
            xMinVal = Coords(0)
            yMinVal = Coords(1)
            zMinCoord = Coords(2)
            xMaxVal = Coords(3)
            yMaxVal = Coords(4)
            zMaxCoord = Coords(5)

            If BoardOrientation = 0 Then ' Convert the Z value based on orientation of Board
                Select Case AssyAlignment
                    Case eASSYAlignment.eBOARDALIGNY, eASSYAlignment.eBOARDALIGNYFLIPPED
                        zMinCoord = yMinVal * 1000
                        zMaxCoord = yMaxVal * 1000
                    Case eASSYAlignment.eBOARDALIGNX, eASSYAlignment.eBOARDALIGNXFLIPPED
                        zMinCoord = xMinVal * 1000
                        zMaxCoord = xMaxVal * 1000
                    Case eASSYAlignment.eBOARDALIGNZ, eASSYAlignment.eBOARDALIGNZFLIPPED
                        zMinCoord = zMinCoord * 1000
                        zMaxCoord = zMaxCoord * 1000
                End Select
            Else ' BoardOrientation= eRIGHT90Degree, eLEFT90Degree, ePXPCLOCKWISE, ePXPCOUNTERCLOCKWISE, 
                ' With an explicit BoardOrientation, the selected axis is taken as it stands, with
                ' no * 1000 scaling in this branch.
                Select Case BoardOrientation
                    Case eASSYAlignment.eBOARDALIGNY, eASSYAlignment.eBOARDALIGNYFLIPPED
                        zMinCoord = yMinVal
                        zMaxCoord = yMaxVal
                    Case eASSYAlignment.eBOARDALIGNX, eASSYAlignment.eBOARDALIGNXFLIPPED
                        zMinCoord = xMinVal
                        zMaxCoord = xMaxVal
                    Case eASSYAlignment.eBOARDALIGNZ, eASSYAlignment.eBOARDALIGNZFLIPPED
                        zMinCoord = zMinCoord
                        zMaxCoord = zMaxCoord
                End Select
            End If 'end check on assy

            If zMaxCoord < zMinCoord Then
                Dim tmpVal As Double = zMaxCoord
                zMaxCoord = zMinCoord
                zMinCoord = tmpVal
            End If
        End If 'end check on hole and component
        If GeometryType = clsBaseComponent.ComponentType.Hole And BoardOrientation <> 0 Then 'only the branch above without scaling leaves the hole values in meter
            zMinCoord = zMinCoord * 1000
            zMaxCoord = zMaxCoord * 1000
        End If

        ZMaxVal = Math.Round(zMaxCoord, numRound)
        ZMinVal = Math.Round(zMinCoord, numRound)
        Return True

    End Function
    Private Function ModeltoAssyRotation2(ByRef objComponent As Component2) As Double

        Dim Xpos1 As Double
        Dim Ypos1 As Double
        Dim Zpos1 As Double
        Dim Xpos2 As Double
        Dim Ypos2 As Double
        Dim Zpos2 As Double
        Dim rOrientation As Byte
        Dim CPTAngle As Double

        Dim linAngle As New clsLineSegment
        ModeltoAssyRotation2 = 0

        ' Only orientations 1 to 3 set a direction point. For any other value both points stay at
        ' the origin.
        rOrientation = GetComponentOrientation(objComponent, False)

        On Error GoTo MORErr

        Select Case rOrientation  'SWV coords
            Case swCompOrientation.swComp_X_Y_N ' this is Ok to stay constant even when flipping from top to bottom
                Xpos1 = 0
                Ypos1 = 0
                Zpos1 = 0
                Xpos2 = 0
                Ypos2 = 1
                Zpos2 = 0
            Case swCompOrientation.swComp_X_Z_N
                Xpos1 = 0
                Ypos1 = 0
                Zpos1 = 0
                Xpos2 = 0
                Ypos2 = 0
                Zpos2 = -1
            Case swCompOrientation.swComp_Y_Z_N
                Xpos1 = 0
                Ypos1 = 0
                Zpos1 = 0
                Xpos2 = 0
                Ypos2 = 1
                Zpos2 = 0
        End Select

        Dim tmpName As String
        tmpName = objComponent.Name
        Call ModeltoGlobalCoords2(objComponent, Xpos1, Ypos1, Zpos1, True)
        Call ModeltoGlobalCoords2(objComponent, Xpos2, Ypos2, Zpos2, True)

        ' Rounding to 6 places drops transform noise so axis-aligned parts give exact angles. The
        ' segment runs from the transformed direction tip back to the transformed origin.
        linAngle.x1 = Math.Round(Xpos2, 6)
        linAngle.y1 = Math.Round(Ypos2, 6)
        linAngle.x2 = Math.Round(Xpos1, 6)
        linAngle.y2 = Math.Round(Ypos1, 6)

        ' The segment points back along the direction, so it is turned by 180 to measure the angle
        ' counter-clockwise. Worked numbers: AbsAngle 270 (not turned) -> 270 + 180 - 90 = 360 -> 0,
        ' AbsAngle 0 -> 90 after the wrap below.
        CPTAngle = linAngle.AbsAngle + 180

        CPTAngle = CPTAngle - 90

        If CPTAngle < 0 Then : CPTAngle = CPTAngle + 360 : End If
        If CPTAngle > 359 Then : CPTAngle = CPTAngle - 360 : End If

        ModeltoAssyRotation2 = CPTAngle
        Exit Function

' Any runtime error in the transform or angle step yields rotation 0 instead of raising.
MORErr:
        ModeltoAssyRotation2 = 0

    End Function
    'Add new or Append to board
    Private Sub AddBoardtoObjECAD(ByRef objECAD As clsUDTDEF, ByRef objGeometryIn As clsBaseComponent)
        Dim numRound As Integer = 4
        objGeometryIn.parentobjECAD = objECAD
        'add board layer if necessary     
        If objECAD.nLayers = 0 Then
            Dim boardLayer As clsLayer = objECAD.AddLayer
            boardLayer.type = clsLayer.layerType.eMASK
            boardLayer.name = clsLanguage.langStr(1501) & " " & objECAD.nLayers
            boardLayer.number = objECAD.nLayers
            ' The board layer thickness is the board's Z span, e.g. 1.6 - 0 = 1.6. When both
            ' limits are still 0, the shape height is used instead.
            boardLayer.height = Math.Round(BoardZMax - BoardZMin, numRound)
            If BoardZMax = 0 And BoardZMin = 0 Then
                If IsNothing(objGeometryIn.Shape) = False Then
                    boardLayer.height = objGeometryIn.Shape.Height
                End If
            End If
        End If
        Dim ecadBoard As clsBoard
        'add the board/caseoutline if it doesn't exist
        If objECAD.nBoards = 0 Then
            ecadBoard = objECAD.AddBoard
            ' The last 7 characters are stripped as the file extension, e.g. "PCB.SLDPRT" (10
            ' chars) -> "PCB".
            If objGeometryIn.ID.ToLower.Contains(".sld") And Len(objGeometryIn.ID) > 7 Then
                objGeometryIn.ID = Left(objGeometryIn.ID, Len(objGeometryIn.ID) - 7)
            End If
            ecadBoard.Name = objGeometryIn.ID
            ecadBoard.AddInstance()
            ecadBoard.Shape = objGeometryIn.Shape
            ecadBoard.Shape.Zpos = 0
            ecadBoard.Shape.OnTop = True
        Else
            ecadBoard = objECAD.Boards(0)
            Dim boardInstance As clsInstance = ecadBoard.Instances(0)
            Dim lastExtrusion As Integer
            lastExtrusion = objGeometryIn.Shape.nExtrusions - 1
            For k As Integer = 0 To lastExtrusion
                ecadBoard.Shape.AddExistingExtrusion(objGeometryIn.Shape.Extrusions(k))
            Next k
        End If

        ' Cached holes are flushed only here, once a board exists, and then cleared so a later
        ' call does not add them again. objModifiedHolesList must be set whenever a cache is
        ' non-null.
        If cachedUnplatedHoles IsNot Nothing Then
            Call AddHolestoObjECAD(objECAD, cachedUnplatedHoles, objModifiedHolesList.listNonPlatedHoles, False)
            cachedUnplatedHoles = Nothing
        End If

        If cachedPlatedHoles IsNot Nothing Then
            Call AddHolestoObjECAD(objECAD, cachedPlatedHoles, objModifiedHolesList.listPlatedHoles, True)
            cachedPlatedHoles = Nothing
        End If


    End Sub
#End Region
    'Function to add a new ECAD layer to the output file
    Private Sub AddLayertoObjECAD(ByRef objECAD As clsUDTDEF, ByRef objGeometryIn As clsBaseComponent)

        Dim newLayer As New clsLayer
        Dim layerName As String
        'discard the layerIndex information, and add the rest
        layerName = Replace(objGeometryIn.Name, cwOPTDEF.clsOptions.Instance.GetCADFeatureName(objGeometryIn.Type), "")
        layerName = layerName.TrimStart(" ")
        ' + binds before &, so with 2 layers the fallback name ends in " 3".
        If layerName = "" Then layerName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(objGeometryIn.Type) & " " & objECAD.nLayers + 1
        ' This requires at least one extrusion on the shape.
        newLayer.height = Math.Round(objGeometryIn.Shape.Extrusions(0).zMax, 6)

        Select Case objGeometryIn.Type
            Case cwUDTDEF.clsBaseComponent.ComponentType.SolderPaste
                newLayer.type = cwUDTDEF.clsLayer.layerType.ePASTE
                newLayer.name = layerName
            Case cwUDTDEF.clsBaseComponent.ComponentType.SolderMask
                newLayer.type = cwUDTDEF.clsLayer.layerType.eMASK
                newLayer.name = layerName
            Case Else
                newLayer.type = cwUDTDEF.clsLayer.layerType.eALL
                newLayer.name = layerName
        End Select
        objECAD.AddLayerAtHeight(newLayer)
    End Sub
    
    Private Function IsPADSProperty(ByVal ECADPropName As String) As Boolean
        ' An empty name is not PADS. Otherwise the prefix match ignores case.
        If ECADPropName = "" Then Return False
        'Added PCB property to the check
        Return ECADPropName.ToUpper.StartsWith("PARTTYPE.") Or ECADPropName.ToUpper.StartsWith("PART.") _
            Or ECADPropName.ToUpper.StartsWith("DECAL.") Or ECADPropName.ToUpper.StartsWith("PCB.")
    End Function
    Private Sub SetUDTPropertiesFromThermalOptions(ByVal objComponent As clsBaseComponent, ByVal swComp As Component2)
        Dim eCADPropNames() As String = Nothing
        Dim eCADDefaultValues() As String = Nothing
        Dim eCADUnits() As String = Nothing
        Dim SWPropNames() As String = Nothing
        Dim SWSwitchNames() As String = Nothing
        Dim propValue As String = ""
        Dim curSWMdl As ModelDoc2 = Nothing

        Call cwOPTDEF.clsOptions.Instance.GetThermalPropertyOptions(objComponent.Type = clsBaseComponent.ComponentType.Hole, eCADPropNames, SWPropNames, SWSwitchNames, eCADDefaultValues, eCADUnits)
        If eCADPropNames Is Nothing = False Then
            ' The option arrays are parallel and indexed together by k. Only rows with both a
            ' property name and a switch name, and not a PADS property, are copied.
            For k As Integer = 0 To eCADPropNames.Length - 1
                If SWPropNames(k) <> "" And SWSwitchNames(k) <> "" And IsPADSProperty(SWPropNames(k)) = False Then
                    propValue = ""
                    ' A part's own component (no assembly component) takes the defaults.
                    If swComp IsNot Nothing Then curSWMdl = swComp.GetModelDoc2
                    If curSWMdl Is Nothing = False Then
                        propValue = curSWMdl.CustomInfo2("", SWSwitchNames(k))
                    End If
                    If propValue = "" Then
                        propValue = eCADDefaultValues(k)
                    End If
                    ' Units are appended only to a non-empty value, e.g. "2.5" & "mm" -> "2.5mm".
                    If propValue <> "" Then propValue = propValue & eCADUnits(k)
                    objComponent.AddProperty(SWPropNames(k), propValue)
                End If
            Next
        End If
    End Sub
    'Add the component to the processing object and add ots instances
    Private Sub AddComponenttoObjECAD(ByRef objECAD As clsUDTDEF, ByRef objCurrentComponent As Component2, ByRef objGeometryIn As clsBaseComponent, _
                                   ByVal IsAssy As Boolean, ByVal ApplyOffset As Boolean, ByVal xOffset As Double, ByVal yOffset As Double, ByVal RotOffset As Double, ByVal UpsideDown As Boolean)

        Dim ecadComponent As clsComponent
        Dim ecadInstance As clsInstance
        Dim numRound As Integer = 4

        Dim isCptFound As Boolean
        Dim cptIndex As Integer
        Dim instIndex As Integer
        Dim cptName As String = ""
        Dim cptPartNumber As String = ""
        Dim cptRefDes As String = ""
        Dim sAttrib As String = ""
        Dim cptSWName As String = ""
        Dim cptConfiguration As String = ""
        Dim zMax As Double
        Dim zMin As Double

        Try
            If IsAssy = True Then Call GetComponentAttribute(objCurrentComponent, cptName, cptPartNumber, cptRefDes, sAttrib)
            Call GetComponentDetailsFromSWName(objGeometryIn.Name, cptSWName, cptConfiguration)
            If cptName = "" Then cptName = cptSWName
            If cptPartNumber = "" Then cptPartNumber = cptConfiguration
            If cwOPTDEF.clsOptions.Instance.UseConfigNames = True Then
                ' With UseConfigNames, the referenced configuration replaces any attribute or
                ' name-derived part number, so component matching below uses it.
                cptPartNumber = objCurrentComponent.ReferencedConfiguration
            End If
            'Find out if the component is already there... if not, add a new component
            ecadComponent = objECAD.Boards(0).GetComponentByName(cptName, cptPartNumber, True, isCptFound, cptIndex)

            ' Type, orientation and thermal properties are set only when the component is first
            ' created, not for each instance.
            If isCptFound = False Then
                ecadComponent = objECAD.Boards(0).AddComponent
                cptIndex = objECAD.Boards(0).nComponents - 1
                ecadComponent.Name = cptName
                ecadComponent.PartNumber = cptPartNumber
                ecadComponent.CADPath = objGeometryIn.ID
                ecadComponent.Type = objGeometryIn.Type
                ecadComponent.Orientation = objGeometryIn.Orientation

                'Added to pick-up eCAD properties from the Thermal model properties (Ex: Height).
                Call SetUDTPropertiesFromThermalOptions(ecadComponent, objCurrentComponent)
            End If

            'Create a new instance of the component
            ecadInstance = ecadComponent.AddInstance
            instIndex = ecadComponent.nInstances - 1
            ecadInstance.ID = instIndex

            Call SetZHeightAndLayer(objECAD, objGeometryIn, ecadInstance, zMax, zMin, IsAssy)
            ' The offset is applied to the shape before its position is copied, so the instance
            ' gets the shifted coordinates.
            If ApplyOffset Then Call ApplyUserDefinedOffsetXY(objGeometryIn.Shape, xOffset, yOffset, RotOffset, UpsideDown)
            ecadInstance.Xpos = objGeometryIn.Shape.Xpos
            ecadInstance.Ypos = objGeometryIn.Shape.Ypos
            ecadInstance.Rotation = objGeometryIn.Shape.Rotation
            'set the height of the instance For EMN use
            'can be changed in the future to cover other designs based on a flag
            'This intend to set the instance height only if the shape height is defined in the SW model configuration
            If IsAssy And bringCompInstanceHeight = True And objGeometryIn.Shape.Height > 0 AndAlso (objCurrentComponent.ReferencedConfiguration.Length <> 0) Then
                ecadInstance.InstanceHeight = Math.Round(objGeometryIn.Shape.Height, 2)
            End If
            ecadComponent.Shape = objGeometryIn.Shape

            'Reset instance location information in the cpt shape
            ecadComponent.Shape.Rotation = 0
            ecadComponent.Shape.Xpos = 0
            ecadComponent.Shape.Ypos = 0
            If objGeometryIn.Shape.nExtrusions > 0 Then
                ' The first extrusion is rebased to start at 0, e.g. zMax 3.2 and zMin 1.6 give 0
                ' to 1.6.
                ecadComponent.Shape.Extrusions(0).zMax = Math.Round(Math.Abs(zMax - zMin), numRound)
                ecadComponent.Shape.Extrusions(0).zMin = 0
            End If
            ' A single subtraction handles values in the 360 to 719 range.
            If ecadInstance.Rotation >= 360 Then : ecadInstance.Rotation = ecadInstance.Rotation - 360 : End If

            ecadInstance.PartNumber = cptPartNumber

            If IsAssy Then ecadInstance.AssociatedCADFeature = objCurrentComponent.Name

            Dim objLib As clsLibrary = clsLibrary.Instance
            If cptRefDes <> "" Then
                Dim compRef As New RefDesData
                compRef.RefDes1 = cptRefDes
                compRef.RefDes2 = cptRefDes
                compRef.CompName = ecadComponent.Name
                compRef.InstanceNum = instIndex
                RefDesList.Add(compRef)

                ecadInstance.RefDes = cptRefDes 'This has not been added properly: only works if the design only has altium names. Otherwise: KA01 vs KA2 conflicts!!!!!
                ' The first character is the refdes letter and the rest is parsed as its index,
                ' e.g. "R12" -> "R" and 12.
                Dim cptRefDesLetter As String = cptRefDes(0)
                Dim isKnownRefDesLetter As Boolean = False
                'set indexer list for explicit refDes for specific letter
                If IsNothing(IndexerList) = False Then
                    For Each testIndex As RefDesIndexer In IndexerList
                        If testIndex.RefDesLetter = cptRefDesLetter Then
                            isKnownRefDesLetter = True
                            Dim indexerVal As String = cptRefDes.Substring(1)
                            Dim intIndexerVal As Integer = 0
                            Integer.TryParse(indexerVal, intIndexerVal)
                            ' A refdes with no numeric part, or index 0, bumps the counter by one.
                            ' Otherwise HighestIndex only rises, e.g. 5 with "R3" stays 5, and 5
                            ' with "R9" becomes 9.
                            If intIndexerVal = 0 Then
                                testIndex.HighestIndex = testIndex.HighestIndex + 1
                                Exit For
                            Else
                                If testIndex.HighestIndex + 1 > intIndexerVal Then Exit For
                                testIndex.HighestIndex = intIndexerVal
                                Exit For
                            End If
                        End If
                    Next
                    If Not isKnownRefDesLetter Then
                        Dim newSearchIndex As New RefDesIndexer
                        Dim indexerVal As String = cptRefDes.Substring(1)

                        newSearchIndex.RefDesLetter = cptRefDesLetter
                        Integer.TryParse(indexerVal, newSearchIndex.HighestIndex)
                        ' A new letter with no numeric part starts its counter at 1.
                        If newSearchIndex.HighestIndex = 0 Then newSearchIndex.HighestIndex = 1
                        IndexerList.Add(newSearchIndex)
                    End If
                End If
            End If

            'Replace the instance coords with the Center of Mass coords if the component is in library and has default shape
            'Elsewise, keep the instance coords values (Default to component origin)
            Dim hasDefaultGeom As Boolean = False
            ' For a library component, the instance is made relative to the library shape's offset
            ' and rotation, and its ID becomes "<componentID>::<instance count>".
            If objLib.IsComponentInLibrary(ecadComponent, cwOPTDEF.clsOptions.Instance.AddOnExport, True, False, hasDefaultGeom) = True Then
                ecadInstance.Xpos = ecadInstance.Xpos - ecadComponent.Shape.Xpos
                ecadInstance.Ypos = ecadInstance.Ypos - ecadComponent.Shape.Ypos
                ecadInstance.Rotation = ecadInstance.Rotation - ecadComponent.Shape.Rotation
                ecadInstance.ID = ecadComponent.ID & "::" & ecadComponent.Instances.Count.ToString
            End If
            'Added a default refdes for UK
            If ecadInstance.RefDes = "" Then
                ecadInstance.RefDes = "UK"

                'Add UK to refDesList
                Dim compRef As New RefDesData
                compRef.RefDes1 = "UK"
                compRef.RefDes2 = "UK"
                compRef.CompName = ecadComponent.Name
                compRef.InstanceNum = instIndex
                RefDesList.Add(compRef)

                Dim ukRef As New RefDesData
                ukRef.RefDes1 = "UK"
                ukRef.RefDes2 = "UK"
                ukRef.CompName = ecadComponent.Name
                ukRef.InstanceNum = instIndex
                RefDesList.Add(ukRef)
            Else
                Dim curCompRef As New RefDesData
                curCompRef.RefDes1 = ecadInstance.RefDes
                curCompRef.RefDes2 = ecadInstance.RefDes
                curCompRef.CompName = ecadComponent.Name
                curCompRef.InstanceNum = instIndex
                ' Entries are unique by component name and refdes. The entry added above for a
                ' non-empty cptRefDes matches here, so it is not added twice.
                Dim isKnownRefDesItem As Boolean = False
                For Each testRefDesData As RefDesData In RefDesList
                    If testRefDesData.CompName = curCompRef.CompName And testRefDesData.RefDes1 = curCompRef.RefDes1 _
                    And testRefDesData.RefDes2 = curCompRef.RefDes2 Then
                        isKnownRefDesItem = True
                        Exit For
                    End If
                Next
                If Not isKnownRefDesItem Then
                    RefDesList.Add(curCompRef)
                End If
            End If
            If IsAssy = True Then
                ' The component and instance indices are stored on the model, e.g. "CO,2,0" for
                ' the first instance of the third component.
                sAttrib = "CO," & cptIndex & "," & instIndex
                Call SetComponentProperties(objSWModel, objCurrentComponent, cptName, cptPartNumber, cptRefDes, sAttrib)
                ' Lets the UI repaint between components during long assemblies.
                System.Windows.Forms.Application.DoEvents()
            End If
        Catch ex As System.Exception
            MsgBox("AddComponenttoObjECAD error: " & ex.ToString)
        End Try
    End Sub
End Class
