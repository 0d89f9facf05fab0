Option Strict Off
Option Explicit On

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.SWRoutingLib
Imports cwLanguage.clsLanguage
Imports cwUDTDEF
Imports cwUDTDEF.clsUDTDEF
Imports cwOPTDEF.clsOptions
Imports System.Math
Imports System.Reflection
Imports SolidWorksTools


Partial Public Class clsSWFunc

#Region "Export"

#Region "3DM data transfer"

#End Region

    Private Function AddComponentsGeometryToObjECAD(ByRef objECAD As clsUDTDEF, ByRef objCurrentComponent As SolidWorks.Interop.sldworks.Component2, ByVal BoardOnly As Boolean, ByVal Lightweight As Boolean, ByVal SilhouetteEdges As Byte) As Boolean
        'if geometry generation fails, use silhouette method now depends on global assembly export setting
        Dim sComponentName As String = ""
        Dim nCurrentOrientation As Byte
        Dim IsComponent As Boolean
        Dim FeatureAdded As Boolean = False

        Dim IsBoardComp As Boolean
        Dim UserDefinedOffset As Byte
        Dim xOffset As Double
        Dim yOffset As Double
        Dim zValue As Double
        Dim RotOffset As Double
        Dim bUpsideDown As Boolean
        Dim bApplyOffset As Boolean
        Dim aGeometries() As clsBaseComponent
        Try

            '----------------------
            If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                ' For an assembly the name comes from the component with its "-" instance suffix
                ' removed. Lightweight components are resolved, and suppressed ones are skipped
                ' with the return value still False.
                Dim sTmp As String = ""
                sComponentName = StripSuffix(objCurrentComponent.Name2, "-", sTmp)
                IsComponent = True
                Select Case objCurrentComponent.GetSuppression
                    Case swComponentSuppressionState_e.swComponentLightweight
                        RaiseEvent SendFeedback(langStr(607), 0)
                        ' This resolves every lightweight component in the assembly, not only the
                        ' current one, so later components of the same pass find them already
                        ' resolved.
                        objSWModel.ResolveAllLightWeightComponents(False)
                        If Not (BoardOnly) Then RaiseEvent SendFeedback(langStr(1202, sComponentName), 15)
                    Case swComponentSuppressionState_e.swComponentFullyResolved
                        If Not (BoardOnly) Then RaiseEvent SendFeedback(langStr(1202, sComponentName), 15)
                    Case Else
                        If Not (BoardOnly) Then RaiseEvent SendFeedback(langStr(608, sComponentName), 13)
                        'removes the suppressed components from the file
                        Exit Function
                End Select

                ' The assembly branch takes the orientation from the component itself. The part
                ' branch below uses the assembly alignment instead.
                nCurrentOrientation = GetComponentOrientation(objCurrentComponent, True)
            Else
                Dim sTmp As String = ""
                sComponentName = StripSuffix(objSWModel.GetTitle, ".sldprt", sTmp)
                nCurrentOrientation = GetCurrentAssyAlignment()
                'there is no orientation for the root component
                IsComponent = False
            End If

            'get geometry from component

            'extract geometry from board geometry
            '-----------------------
            aGeometries = GetGeometryFromComponentsFeatures(objCurrentComponent, nCurrentOrientation, IsComponent, BoardOnly, Lightweight, UserDefinedOffset, xOffset, yOffset, zValue, RotOffset, bUpsideDown)
            '-----------------------
            If UserDefinedOffset = 2 Then Return False

            ' The board component is only recorded during the board-only pass. IsBoardComp is set
            ' in either pass and drives the silhouette fallback below.
            If IsBoardComponent(objCurrentComponent) Then
                If BoardOnly Then
                    'declaring board component
                    objBoardComponent = objCurrentComponent
                End If
                IsBoardComp = True
            End If

            'if no geometry can be extracted switch to silhouette mode
            'MakingSilhouette--------------------------------------------------
            If (aGeometries Is Nothing) Or (IsBoardComp And Not ContainsBoardFeature(aGeometries)) Then
                'special case: boards may not be exported using this algorithm
                'therefore, the following flag is used, to initiate delivering board
                'geometry using silhouette
                'operation should be invisible to the user
                'Therefore, message display is suppressed in case of bBoardOnly
                Select Case SilhouetteEdges
                    ' AllComponents always reports the fallback. NotForBoardComponents still
                    ' builds the silhouette but hides the message during the board-only pass. Any
                    ' other setting only reports, so aGeometries stays Nothing and the call
                    ' returns False.
                    Case eComponentSilhouetteEdges.AllComponents
                        RaiseEvent SendFeedback(langStr(1205, sComponentName), 0)
                        GetGeometryFromComponentsSilhouette(aGeometries, objCurrentComponent, nCurrentOrientation, IsComponent, IsBoardComp, Lightweight)
                    Case eComponentSilhouetteEdges.NotForBoardComponents
                        If Not (BoardOnly) Then RaiseEvent SendFeedback(langStr(1205, sComponentName), 0)
                        GetGeometryFromComponentsSilhouette(aGeometries, objCurrentComponent, nCurrentOrientation, IsComponent, IsBoardComp, Lightweight)
                    Case Else
                        RaiseEvent SendFeedback(langStr(609, sComponentName), 0)
                End Select
            End If
            '------------------------------------------------------------------
            If Not (aGeometries Is Nothing) Then
                'prior to writing geometry names to GST file, each element needs a unique name
                AssignNamesTolineSegments(aGeometries)

                ' The board-only pass writes only board and layer features. The other pass writes
                ' components, holes and outlines. A feature that belongs to the other pass is
                ' skipped and does not set the return flag.
                For Each ftr In aGeometries
                    Select Case ftr.Type
                        'Board and Assembly geometry (fixed origin)
                        Case clsBaseComponent.ComponentType.eBoard
                            If BoardOnly Then
                                objBoardComponent = objCurrentComponent
                                AddBoardtoObjECAD(objECAD, ftr)
                                FeatureAdded = True
                            End If
                        Case clsBaseComponent.ComponentType.eComponent, clsBaseComponent.ComponentType.eMechanicalComponent
                            'the creation sequence is important
                            'For example, if boards are created in GST and translated in CADSTAR, the assembly board has to be already created
                            If Not (BoardOnly) Then
                                'switch to silhouette at user request only
                                'handled features will appear regardless
                                If UserDefinedOffset = 1 And Not (Lightweight) Then
                                    ' This branch runs only when the user coordinate system gave
                                    ' offsets and lightweight export was not requested. The Z
                                    ' offset then comes from that system, and an inconsistent
                                    ' result drops this feature.
                                    RaiseEvent SendFeedback(langStr(1207, sComponentName), 0)
                                    'if no z-rules are defined, do not use LW
                                    bApplyOffset = ApplyUserDefinedOffsetZ(ftr, zValue, bUpsideDown)

                                    If Not (bApplyOffset) Then
                                        RaiseEvent SendFeedback(langStr(1208, sComponentName), 7)
                                        FeatureAdded = False
                                        Continue For
                                    End If
                                End If
                                ' bApplyOffset is only assigned in the branch above.
                                ' Otherwise it keeps the value from an earlier feature, or False
                                ' for the first one.
                                ftr.Orientation = nCurrentOrientation
                                AddComponenttoObjECAD(objECAD, objCurrentComponent, ftr, IsComponent, bApplyOffset, xOffset, yOffset, RotOffset, bUpsideDown)
                                FeatureAdded = True
                            End If
                        Case clsBaseComponent.ComponentType.eHolesNonPlated
                            If Not (BoardOnly) Then
                                AddHolestoObjECAD(objECAD, ftr, objModifiedHolesList.listNonPlatedHoles, False)
                                FeatureAdded = True
                            End If
                        Case clsBaseComponent.ComponentType.eHolesPlated
                            If Not (BoardOnly) Then
                                AddHolestoObjECAD(objECAD, ftr, objModifiedHolesList.listPlatedHoles, True)
                                FeatureAdded = True
                            End If
                        Case clsBaseComponent.ComponentType.eLayerTop, clsBaseComponent.ComponentType.eLayerBottom
                            If BoardOnly Then
                                AddLayertoObjECAD(objECAD, ftr)
                                FeatureAdded = True
                            End If
                        Case Else
                            If Not (BoardOnly) Then
                                AddOutlinetoObjECAD(objECAD, ftr, ftr.Name)
                                FeatureAdded = True
                            End If
                    End Select
                Next ftr 'end of component(s) loop
            End If
            ' True when at least one feature was written to objECAD in this pass.
            Return FeatureAdded

        Catch ex As Exception
            ' Any exception ends the component with False. Features already added to objECAD
            ' before the failure stay there.
            RaiseEvent SendFeedback(langStr(610, sComponentName), 0)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Hole names are numbered from 1, separately for plated and non-plated holes, across the whole
    ''' array. A one-segment extrusion gets one name. A four-segment extrusion gives all four
    ''' segments the same name and number. Any other count stays unnamed and uses no number. For
    ''' example, non-plated extrusions with 1, 4 and 3 segments become number 1, number 2 and
    ''' unnamed.
    ''' </summary>
    Private Sub AssignNamesTolineSegments(ByRef objGeometries() As clsBaseComponent)
        Dim nNonPlated As Integer = 1
        Dim nPlated As Integer = 1
        If Not (objGeometries Is Nothing) Then
            For Each ftr As clsBaseComponent In objGeometries
                If ftr.Type = clsBaseComponent.ComponentType.eHolesNonPlated Then
                    For eIdx As Integer = 0 To ftr.Shape.nExtrusions - 1
                        Dim nSegmentNum As Integer = 0

                        nSegmentNum = ftr.Shape.Extrusions(eIdx).nLineSegments
                        If nSegmentNum = 1 Then
                            ftr.Shape.Extrusions(eIdx).LineSegments(0).exportedName = langStr(1571) + " " + CStr(nNonPlated)
                            nNonPlated += 1
                        ElseIf nSegmentNum = 4 Then
                            ftr.Shape.Extrusions(eIdx).LineSegments(0).exportedName = langStr(1572) + " " + CStr(nNonPlated)
                            ftr.Shape.Extrusions(eIdx).LineSegments(1).exportedName = langStr(1572) + " " + CStr(nNonPlated)
                            ftr.Shape.Extrusions(eIdx).LineSegments(2).exportedName = langStr(1572) + " " + CStr(nNonPlated)
                            ftr.Shape.Extrusions(eIdx).LineSegments(3).exportedName = langStr(1572) + " " + CStr(nNonPlated)
                            nNonPlated += 1
                        End If
                    Next
                End If
                If ftr.Type = clsBaseComponent.ComponentType.eHolesPlated Then
                    For eIdx As Integer = 0 To ftr.Shape.nExtrusions - 1
                        Dim nSegmentNum As Integer = 0

                        nSegmentNum = ftr.Shape.Extrusions(eIdx).nLineSegments
                        If nSegmentNum = 1 Then
                            ftr.Shape.Extrusions(eIdx).LineSegments(0).exportedName = langStr(1571) + " " + CStr(nPlated)
                            nPlated += 1
                        ElseIf nSegmentNum = 4 Then
                            ftr.Shape.Extrusions(eIdx).LineSegments(0).exportedName = langStr(1572) + " " + CStr(nPlated)
                            ftr.Shape.Extrusions(eIdx).LineSegments(1).exportedName = langStr(1572) + " " + CStr(nPlated)
                            ftr.Shape.Extrusions(eIdx).LineSegments(2).exportedName = langStr(1572) + " " + CStr(nPlated)
                            ftr.Shape.Extrusions(eIdx).LineSegments(3).exportedName = langStr(1572) + " " + CStr(nPlated)
                            nPlated += 1
                        End If
                    Next
                End If

            Next ftr 'end of component(s) loop

        End If

    End Sub
    ''' <summary>
    ''' Nothing counts as no board feature, so callers may pass an empty result directly.
    ''' </summary>
    Private Function ContainsBoardFeature(ByRef objGeometries() As clsBaseComponent) As Boolean
        If objGeometries Is Nothing Then Return False

        'test whether there is a board feature in current geometry array
        For Each geom As clsBaseComponent In objGeometries
            If geom.Type = clsBaseComponent.ComponentType.eBoard Then Return True

        Next
        Return False

    End Function
    Private Sub SetBoardExtrusionToSingle(ByRef objCurrentComponent As SolidWorks.Interop.sldworks.Component2, ByRef swFeat As Feature, ByVal IsAssy As Boolean)

        Try

            '200627
            If Not GetActiveModelDoc2() Is Nothing Then
                Dim swFeatMgr As FeatureManager = CType(GetActiveModelDoc2(), IModelDoc2).FeatureManager
            End If

            Dim sPartName As String = ""
            ' Assemblies start the walk at the component's own features, parts at the model's
            ' features. The name source differs in the same way.
            If IsAssy Then
                swFeat = objCurrentComponent.FirstFeature()
                Dim sTmp As String = ""
                sPartName = StripSuffix(objCurrentComponent.Name, "-", sTmp)
            Else
                swFeat = objSWModel.FirstFeature
                sPartName = objSWModel.GetTitle
            End If
            'checking whether name contains <part name>/Extrusion_number
            'if it does, set it for eliminating slash
            If sPartName.Contains("/") Then
                StripSuffix(sPartName, "/", sPartName)
            End If
            ' The walk ends at the last feature or at the first chamfer or fillet joining board
            ' extrusions. swFeat is ByRef, so the caller receives that feature, or Nothing when
            ' the whole tree was walked.
            While Not swFeat Is Nothing
                '9/19/2008
                Dim sFeatType As String = swFeat.GetTypeName
                'handling EMD files, combined extrusions, in which fillet and chamfer 
                'belongs to more than one extrusion - in this case before 
                'eliminating these add fillets and chamfers an operations order is needed
                '190828 - fix for stackup 4 (problem in batchwriter)
                If Not swFeat.IsSuppressed Then
                    Select Case sFeatType
                        ' A chamfer or fillet whose parents include more than one board extrusion
                        ' means the board was built from combined extrusions. Suppressed features
                        ' are not inspected.
                        Case "Chamfer", "Fillet"
                            Dim nParentCount As Integer = swFeat.IGetParentCount
                            Dim aParents As Object = swFeat.GetParents
                            Dim nBoardExtrusionParentCount As Integer = 0
                            For nParentIdx As Integer = 0 To nParentCount - 1
                                Dim swParentFeat As Feature = aParents(nParentIdx)
                                FeatureTypeFromName(swParentFeat.GetTypeName2)
                                ' The parent is classified by its feature name, not by its type
                                ' name.
                                If FeatureTypeFromName(swParentFeat.Name) = clsBaseComponent.ComponentType.eBoard Then
                                    nBoardExtrusionParentCount += 1
                                End If
                                If nBoardExtrusionParentCount > 1 Then
                                    'boolean global setting to handle combined board extrusions
                                    CombinedBoardExtrusionsToSingle = True
                                    Exit For
                                End If
                            Next nParentIdx
                    End Select
                End If
                ' The flag is a class field, so a True left from an earlier call stops the walk
                ' after the first feature.
                If CombinedBoardExtrusionsToSingle Then Exit While
                '--------------------
                'this is to find the last feature
                swFeat = swFeat.GetNextFeature
            End While
        Catch

            ' Errors are swallowed. The flag and swFeat keep whatever values they had when the
            ' failure occurred.
            Exit Sub
        End Try

    End Sub
#End Region

End Class
