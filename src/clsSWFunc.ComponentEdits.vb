' Finds, deletes, reconfigures and labels components in the active assembly, and draws component
' outlines into sketches that are then extruded and coloured. Most public methods first find a
' component with GetComponentByName or GetComponentByRefDes, which search only the top-level
' children of the active configuration's root component. They then select that component and act
' on the shared objSWModel field, which they reassign along the way, so callers should not rely on
' objSWModel keeping its earlier value. The drawing path runs in order: ModelGeometry opens a
' sketch on a named plane, shapes are drawn at their component positions, and the sketch is
' extruded or closed if nothing was drawn.
Imports System.Collections.Generic
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports System.IO.Path
Imports System.Reflection
Imports cwDatabase
Imports cwLanguage

Imports System.Drawing.Bitmap

Imports cwUDTDEF
Imports SolidWorksTools

Partial Public Class clsSWFunc
    ''' <summary>
    ''' Builds a feature name that is not already in featureNames. For example, if the base name is
    ''' "Pad" and the suffix is "U1", it first tries "Pad U1". If the list holds "PAD U1" it tries
    ''' "Pad U1_1", then "Pad U1_2", and so on. The check compares the upper-cased candidate, so the
    ''' list must hold upper-case names for matching to work.
    ''' </summary>
    Private Function GetFeatureName(ByVal featureType As cwUDTDEF.clsBaseComponent.ComponentType, ByVal featureNames As List(Of String), ByVal nameSuffix As String) As String
        'AllFeatureNames contains all features names created so far - new ones are passed back in for appending to AllFeatures list
        Dim stName As String
        Dim suffixNumber As Integer = 1
        ' The base name comes from the options for this component type, so renaming in the options
        ' changes every generated name.
        stName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(featureType)
        If nameSuffix <> "" Then
            stName = stName & " " & nameSuffix
        End If
        'Check if already used
        GetFeatureName = stName
        ' Numbering starts at 1 and stops at the first free name. The returned name is not added
        ' to the list here.
        Do While featureNames.Contains(GetFeatureName.ToUpper)
            GetFeatureName = stName & "_" & suffixNumber
            suffixNumber = suffixNumber + 1
        Loop
    End Function
    ''' <summary>
    ''' Opens the named component's own document and deletes every feature that follows the first
    ''' "OriginProfileFeature" in its feature tree. Returns whether the component was found in the
    ''' active assembly.
    ''' </summary>
    Public Function DeleteComponentsFeatures(ByVal BoardFileName As String) As Boolean
        Dim blnFound As Boolean
        Dim count As Byte
        Dim objSWFeature As Feature
        Dim bDeleteComponentGeometry As Boolean = False

        Dim objSWComp As Component2 = GetComponentByName(BoardFileName, blnFound)
        Dim lngErrors As Long

        If blnFound Then
            ' Switches objSWModel to the component's document and activates it, so the deletion
            ' below runs in that document and objSWModel is left pointing at it afterwards.
            Me.objSWModel = CType(objSWComp.GetModelDoc, ModelDoc2)
            Me.objSWModel = CType(Me.objSWApp.ActivateDoc2(Me.objSWModel.GetPathName, True, lngErrors), ModelDoc2)
            ' Assembly notifications are suspended while features are deleted and switched back on
            ' after both passes.
            If Me.AssyEventHandler IsNot Nothing Then Me.AssyEventHandler.SuspendNotifications = True

            ' Two full passes are made, each walking the tree again from the first feature.
            ' Anything the first delete leaves behind gets a second chance.
            For count = 1 To 2
                objSWFeature = CType(Me.objSWModel.FirstFeature, Feature)
                Do While Not objSWFeature Is Nothing
                    ' The select comes before the type check, so the origin profile feature itself
                    ' is never selected. Only features after it are added to the selection, which
                    ' grows because Select(True) appends.
                    If bDeleteComponentGeometry Then objSWFeature.Select(True)
                    'Should pick up starts and end of the not aligned in view item
                    If Not objSWFeature Is Nothing Then
                        If objSWFeature.GetTypeName = "OriginProfileFeature" Then bDeleteComponentGeometry = True
                    End If
                    objSWFeature = CType(objSWFeature.GetNextFeature, Feature)
                Loop
                ' Deletes everything selected in this pass. The flag is then reset so the next
                ' pass again skips everything up to the origin profile.
                Me.objSWModel.EditDelete()
                'Finished deleting this instance export
                bDeleteComponentGeometry = False
            Next
            If Me.AssyEventHandler IsNot Nothing Then Me.AssyEventHandler.SuspendNotifications = False
        End If
        Return blnFound
    End Function
    ''' <summary>
    ''' Wraps a single component in a one-element array and passes it to the array overload.
    ''' </summary>
    Private Function ModelGeometry(ByRef baseComponentIn As cwUDTDEF.clsBaseComponent, ByVal orientationIn As Byte, ByVal nameIn As String, ByVal rVal As Byte, ByVal gVal As Byte, ByVal bVal As Byte, ByVal tVal As Byte, ByVal fullPlaneName As String) As Boolean
        Dim baseComponents(0) As cwUDTDEF.clsBaseComponent
        baseComponents(0) = baseComponentIn
        Return ModelGeometry(baseComponents, orientationIn, nameIn, rVal, gVal, bVal, tVal, fullPlaneName)
    End Function
    ''' <summary>
    ''' Draws all non-filtered components into one sketch on the plane fullPlaneName. The sketch is
    ''' extruded and coloured as one feature named nameIn. Returns False when nothing was drawn or
    ''' the setup failed.
    ''' </summary>
    Private Function ModelGeometry(ByRef baseComponentsIn() As cwUDTDEF.clsBaseComponent, ByVal orientationIn As Byte, ByVal nameIn As String, ByVal rVal As Byte, ByVal gVal As Byte, ByVal bVal As Byte, ByVal tVal As Byte, ByVal fullPlaneName As String) As Boolean
        'Purpose : For each shape in the baseComponents
        '          Set its shape Ypos and Xpos to the base component Ypos Xpos
        Dim bSuccess As Boolean
        Dim anyDrawn As Boolean = False
        Dim baseComponent As cwUDTDEF.clsBaseComponent

        Try
            bSuccess = Me.objSWModel.Extension.SelectByID2(fullPlaneName, "PLANE", 0, 0, 0, False, 0, Nothing, 0)
            ' InsertSketch(True) opens a new sketch on the plane selected by the line above, so
            ' the plane must exist under exactly this name.
            Me.objSWModel.SketchManager.InsertSketch(True)
            'does not necessairily drop to surface
            Me.objSWModel.ClearSelection2(True)

            For ic As Integer = 0 To UBound(baseComponentsIn)
                baseComponent = baseComponentsIn(ic)
                If Not baseComponent.IsFilteredOut Then
                    Try
                        ' Each shape is drawn at its component's Xpos and Ypos. An exception for
                        ' one component is shown in a message box and the loop moves on to the
                        ' next.
                        bSuccess = Me.ModelGeometry(baseComponent, 0, orientationIn, baseComponentsIn(ic).Name, rVal, gVal, bVal, tVal, baseComponent.Xpos, baseComponent.Ypos, 0, False, "", "")
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try

                    If bSuccess Then anyDrawn = True
                End If
            Next
            If anyDrawn Then
                'Sketch is still open - assuming last shape has the correct z height
                Me.ExtrudeAndColour(nameIn, baseComponentsIn(0).Shape.Extrusions(0), rVal, gVal, bVal, tVal, baseComponentsIn(0).Shape.Zpos, False)
                Return True
            Else
                ' With nothing drawn, the open sketch is left without extruding so no empty sketch
                ' feature is turned into geometry.
                Me.ExitSketch()
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Opens the active sketch of objSWModel for editing and deletes all of its segments. Returns
    ''' False if any step throws, for example when there is no active sketch.
    ''' </summary>
    Private Function DeleteActiveSketchEntities() As Boolean
        'Purpose : Enters sketch and Deletes all sketch entities if not figure deletes sketch is complete
        Dim colItems As Object
        Try
            Me.objSWModel.EditSketch()
            colItems = CType(Me.objSWModel.GetActiveSketch2, Sketch).GetSketchSegments
            ' portion of code for each of the selected items
            Me.objSWModel.ClearSelection2(True)
            If Not colItems Is Nothing Then
                ' Select(True) appends, so after the loop every segment is in one selection and a
                ' single delete call removes them all.
                For Each objItem As SketchSegment In colItems
                    objItem.Select(True)
                Next
            End If
            Dim selectionMgr As SelectionMgr = CType(Me.objSWModel.SelectionManager, SelectionMgr)
            ' The absorbed and children options make items that depend on the segments go too, so
            ' nothing is left orphaned in the sketch.
            Me.objSWModel.Extension.DeleteSelection2(swDeleteSelectionOptions_e.swDelete_Absorbed Or swDeleteSelectionOptions_e.swDelete_Children)
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Does the same as DeleteActiveSketchEntities, but on the board model held in objSWBoardModel
    ''' rather than objSWModel.
    ''' </summary>
    Private Function DeleteActiveBoardSketchEntities() As Boolean
        'Purpose : Enters sketch and Deletes all sketch entities if not figure deletes sketch is complete
        Dim colItems As Object
        Try
            Me.objSWBoardModel.EditSketch()
            colItems = CType(Me.objSWBoardModel.GetActiveSketch2, Sketch).GetSketchSegments
            ' portion of code for each of the selected items
            Me.objSWBoardModel.ClearSelection2(True)
            If Not colItems Is Nothing Then
                For Each objItem As SketchSegment In colItems
                    objItem.Select(True)
                Next
            End If
            Dim selectionMgr As SelectionMgr = CType(Me.objSWBoardModel.SelectionManager, SelectionMgr)
            Me.objSWBoardModel.Extension.DeleteSelection2(swDeleteSelectionOptions_e.swDelete_Absorbed Or swDeleteSelectionOptions_e.swDelete_Children)
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Draws every line segment of every extrusion of a shape into the open sketch. Returns False
    ''' on the first exception; anything already drawn stays in the sketch.
    ''' </summary>
    Private Function DrawSketchElements(ByRef shapeIn As cwUDTDEF.clsBaseGeometry, ByVal xOffset As Double, ByVal yOffset As Double) As Boolean
        Dim seg As clsLineSegment
        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        ' Whether each drawn entity gets constraints is read once from the options and applies to
        ' the whole shape.
        Dim addConstraints As Boolean = cwOPTDEF.clsOptions.Instance.ConstrainGeometry
        Dim centreX As Double
        Dim centreY As Double
        Try
            'copy each line segment
            For i As Integer = 0 To shapeIn.nExtrusions - 1
                For j As Integer = 0 To shapeIn.Extrusions(i).nLineSegments - 1
                    seg = shapeIn.Extrusions(i).LineSegments(j)

                    ' Segment coordinates are shifted by the caller's offset and the shape's own
                    ' position, then divided by 1000 to turn millimetres into the metres the
                    ' SolidWorks API uses. Example: x1 = 5, xOffset = 10, Xpos = 2.5 gives 17.5
                    ' mm, which becomes 0.0175.
                    x1 = (seg.x1 + xOffset + shapeIn.Xpos) / 1000
                    y1 = (seg.y1 + yOffset + shapeIn.Ypos) / 1000
                    x2 = (seg.x2 + xOffset + shapeIn.Xpos) / 1000
                    y2 = (seg.y2 + yOffset + shapeIn.Ypos) / 1000

                    Select Case seg.segType
                        Case cwUDTDEF.clsLineSegment.enumsegType.Line
                            Me.DrawLine(x1, y1, x2, y2, addConstraints)

                        Case cwUDTDEF.clsLineSegment.enumsegType.arc
                            ' The sign of IncludeAngle sets the arc direction. A negative angle
                            ' passes -1 to ArcCentre and True to DrawArc; zero or positive passes
                            ' 1 and False. The magnitude of the angle is used for the centre in
                            ' both cases.
                            If seg.IncludeAngle < 0 Then
                                Me.ArcCentre(x1, y1, x2, y2, System.Math.Abs(seg.IncludeAngle), -1, centreX, centreY)
                                Me.DrawArc(x1, y1, x2, y2, centreX, centreY, True, addConstraints)
                            Else
                                Me.ArcCentre(x1, y1, x2, y2, System.Math.Abs(seg.IncludeAngle), 1, centreX, centreY)
                                Me.DrawArc(x1, y1, x2, y2, centreX, centreY, False, addConstraints)
                            End If

                        Case cwUDTDEF.clsLineSegment.enumsegType.Circle
                            ' For a circle, (x1, y1) is the centre. A zero or negative diameter
                            ' draws nothing.
                            If seg.Diameter > 0 Then
                                Me.DrawCircle(x1, y1, seg.Diameter, addConstraints, Nothing)
                            End If
                    End Select
                Next
            Next

            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the component for the first instance's RefDes exists and contains a
    ''' feature named by the UCSName option.
    ''' </summary>
    Public Function CheckCWX(ByRef objComponent As cwUDTDEF.clsComponent) As Boolean
        Dim blnFound As Boolean = False
        Dim objSWComp As Component2 = GetComponentByRefDes(objComponent.Instances(0).RefDes, blnFound)
        If blnFound Then
            ' A suppressed component is resolved first so that its features can be looked up. It
            ' stays resolved after this call.
            If objSWComp.IsSuppressed Then objSWComp.SetSuppression2(swComponentSuppressionState_e.swComponentResolved)
            If objSWComp.FeatureByName(cwOPTDEF.clsOptions.Instance.UCSName) Is Nothing Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Deletes the top-level component whose RefDes attribute matches. Returns False if no
    ''' component matches or an exception is thrown.
    ''' </summary>
    Public Function DeleteComponentByRefDes(ByVal RefDes As String) As Boolean
        Dim blnFound As Boolean
        Try
            Dim objSWComp As Component2 = GetComponentByRefDes(RefDes, blnFound)

            If blnFound Then
                'This code used to delete components in rotated components when add change rotation to VB.net version
                objSWComp.Select(False)
                Me.objSWModel = CType(Me.objSWApp.ActiveDoc, ModelDoc2)
                Me.objSWModel.EditDelete()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Points one instance of a component at a configuration whose outline height matches
    ''' desiredInstanceHeight, given in mm. If no configuration matches, it creates one. It also
    ''' writes the height custom property on that configuration.
    ''' </summary>
    Public Function ChangeConfigurationByRefDes(ByRef ComponentIn As cwUDTDEF.clsComponent, ByVal instanceNo As Integer, ByVal desiredInstanceHeight As Double) As Boolean
        Dim bFound As Boolean = False
        Dim partDocsVisible As Boolean = Me.objSWApp.GetDocumentVisible(swDocumentTypes_e.swDocPART)
        Dim bHideDoc As Boolean = False
        Dim lngErrors As Long
        Dim lngWarnings As Long
        Dim swConfig As Configuration = Nothing

        Try
            'Set the component configuration to height
            Dim swComp As Component2 = GetComponentByRefDes(ComponentIn.Instances(instanceNo).RefDes, False)

            Dim swCompModel As ModelDoc2 = CType(Me.objSWApp.GetOpenDocumentByName(ComponentIn.CADPath), ModelDoc2)
            ' If the part is not already open, it is opened silently with part windows hidden.
            ' bHideDoc records that it must be closed and part windows shown again.
            If IsNothing(swCompModel) Then
                'doc opened needs to be closed later
                Me.objSWApp.DocumentVisible(False, swDocumentTypes_e.swDocPART)
                swCompModel = Me.objSWApp.OpenDoc6(ComponentIn.CADPath, swDocumentTypes_e.swDocPART, swOpenDocOptions_e.swOpenDocOptions_Silent, "", lngErrors, lngWarnings)
                bHideDoc = True
            End If

            'Check configuration.
            Dim configNames As String() = CType(swCompModel.GetConfigurationNames, String())
            ' Configurations are checked in the order they are returned, and the first one within
            ' tolerance wins.
            For i As Integer = 0 To configNames.Count() - 1
                If bFound Then
                    Exit For
                End If

                Dim currentConfig As Configuration = CType(swCompModel.GetConfigurationByName(configNames(i)), Configuration)

                ' Only the first entry of GetUnits, the linear unit, is used for the conversion
                ' below.
                Dim units As Short() = CType(swCompModel.GetUnits, Short())
                Dim valNames(1) As String
                Dim valValues(1) As String

                currentConfig.GetParameters(valNames, valValues) 'not sure if will be ordered with Thickness first

                ' Each outline value is converted to millimetres before the compare. Centimetres
                ' are divided by 0.1 (2.5 gives 25), metres by 0.001 (0.006 gives 6) and inches
                ' multiplied by 25.4 (0.25 gives 6.35). A configuration matches when it is within 0.01
                ' mm of the required height.
                For j As Integer = 0 To valNames.Count - 1
                    If valNames(j) = "D1@Component_Outline" Then
                        Dim currentInstanceHeight As Double = Convert.ToDouble(valValues(j))
                        If units(0) = swUnitsLinear_e.swMM Then 'Millimeters 
                            currentInstanceHeight = currentInstanceHeight
                        ElseIf units(0) = swUnitsLinear_e.swCM Then 'Centimeters 
                            currentInstanceHeight = currentInstanceHeight / 0.1
                        ElseIf units(0) = swUnitsLinear_e.swMETER Then 'Meters
                            currentInstanceHeight = currentInstanceHeight / 0.001
                        ElseIf units(0) = swUnitsLinear_e.swINCH Then 'Inches
                            currentInstanceHeight = currentInstanceHeight * 25.4
                        End If

                        If Math.Abs(currentInstanceHeight - desiredInstanceHeight) < 0.01 Then
                            bFound = True
                            swConfig = currentConfig
                            Exit For
                        End If
                    End If

                Next
            Next

            If bFound And Not IsNothing(swConfig) Then
                ' The matched configuration is set on the assembly component, not on the part
                ' document.
                swComp.ReferencedConfiguration = swConfig.Name

                ' The height property is deleted before AddCustomInfo3 so an existing property of
                ' the same name does not block the add. When DisplayUnits is not 0, the value
                ' stored is the height in inches.
                swConfig.CustomPropertyManager.Delete(cwOPTDEF.clsOptions.Instance.PropCompHeight)
                If cwOPTDEF.clsOptions.Instance.DisplayUnits = cwOPTDEF.clsOptions.enumDisplayUnits.enDisplayUnitsMetric Then 'metric
                    ' In metric mode the height in mm is stored unchanged; in imperial mode it is
                    ' divided by 25.4, so 6.35 becomes 0.25.
                    swCompModel.AddCustomInfo3(swConfig.Name, cwOPTDEF.clsOptions.Instance.PropCompHeight,
                                    swCustomInfoType_e.swCustomInfoDouble,
                                    desiredInstanceHeight)
                Else 'imperial
                    swCompModel.AddCustomInfo3(swConfig.Name, cwOPTDEF.clsOptions.Instance.PropCompHeight,
                                       swCustomInfoType_e.swCustomInfoDouble,
                                       desiredInstanceHeight / 25.4)
                End If
            Else
                'Create a configuration named after the height and set its outline dimension to the height
                Dim newConfigParamNames(1) As String
                Dim newConfigParamValues(1) As String

                ' The new configuration is named with desiredInstanceHeight.ToString, and its
                ' outline dimension is set to the same number with " mm". For example, 6.35 gives
                ' a configuration "6.35" and the value "6.35 mm". The component is then pointed at
                ' that same string, so the name and the reference agree.
                Dim swNewConfig As Configuration = CType(swCompModel.AddConfiguration3(desiredInstanceHeight.ToString, "Height", "Comp_Height", swConfigurationOptions2_e.swConfigOption_DontActivate), Configuration)
                newConfigParamNames(0) = "D1@Component_Outline"
                newConfigParamValues(0) = desiredInstanceHeight.ToString & " mm"
                swNewConfig.SetParameters(newConfigParamNames, newConfigParamValues)

                swComp.ReferencedConfiguration = desiredInstanceHeight.ToString

                swNewConfig.CustomPropertyManager.Delete(cwOPTDEF.clsOptions.Instance.PropCompHeight)
                If cwOPTDEF.clsOptions.Instance.DisplayUnits = cwOPTDEF.clsOptions.enumDisplayUnits.enDisplayUnitsMetric Then 'metric
                    swCompModel.AddCustomInfo3(desiredInstanceHeight.ToString, cwOPTDEF.clsOptions.Instance.PropCompHeight,
                                    swCustomInfoType_e.swCustomInfoDouble,
                                    desiredInstanceHeight)
                Else 'imperial
                    swCompModel.AddCustomInfo3(desiredInstanceHeight.ToString, cwOPTDEF.clsOptions.Instance.PropCompHeight,
                                       swCustomInfoType_e.swCustomInfoDouble,
                                       desiredInstanceHeight / 25.4)
                End If
            End If

            ' A part opened by this method is closed again and part windows are made visible once
            ' more.
            If bHideDoc Then
                Me.objSWApp.CloseDoc(ComponentIn.CADPath)
                Me.objSWApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)
            End If

            Return True

        Catch ex As Exception
            ' A part opened here is closed and part documents shown again on failure too.
            If bHideDoc Then
                Me.objSWApp.CloseDoc(ComponentIn.CADPath)
                Me.objSWApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Forces a rebuild of objSWModel. Returns False only if the call throws.
    ''' </summary>
    Public Function RebuildAssembly() As Boolean
        Try
            Me.objSWModel.ForceRebuild3(True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes the top-level component with this exact name. After the delete, part document event
    ''' handlers are detached if any are attached.
    ''' </summary>
    Public Function DeleteComponentByName(ByVal Name As String) As Boolean
        'Purpose : Deletes a component from the assembly by its name
        'Inputs  : Name is Name in CID
        Dim Found As Boolean
        Try
            Dim swComp As Component2 = GetComponentByName(Name, Found)

            If Found Then
                swComp.Select(False)
                ' objSWModel is reset to the active document because EditDelete must run on the
                ' assembly that holds the selection.
                Me.objSWModel = CType(Me.objSWApp.ActiveDoc, ModelDoc2)
                Me.objSWModel.EditDelete()
                If Not Me.PartDocEventHandler Is Nothing Then
                    Me.PartDocEventHandler.DetachEventHandlers()
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Searches only the direct children of the root component in the active configuration, so
    ''' sub-assembly contents are not found. The first exact name match is returned. A non-assembly
    ''' active document returns Nothing with Found set to False.
    ''' </summary>
    Private Function GetComponentByName(ByVal NameIn As String, ByRef Found As Boolean) As Component2
        'Purpose : Gets a component by its name
        'Inputs  : NameIn
        Dim swComp As Component2 = Nothing
        Dim swModel As ModelDoc2
        Dim children As Object

        Try
            swModel = CType(Me.objSWApp.ActiveDoc, ModelDoc2)
            If swModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                children = CType(CType(swModel.GetActiveConfiguration, Configuration).GetRootComponent, Component2).GetChildren
                ' Runs i from 1 to UBound + 1 and reads children(i - 1), so every element from 0
                ' to UBound is checked.
                For i As Integer = 1 To UBound(children) + 1
                    swComp = CType(children(i - 1), Component2)
                    If swComp.Name = NameIn Then
                        Found = True
                        Return swComp
                    End If
                Next
                Found = False
                Return Nothing
            Else
                Found = False
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            swModel = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Walks the same top-level children as GetComponentByName. It reads each component's
    ''' attributes and returns the first one whose RefDes output equals RefDesIn.
    ''' </summary>
    Private Function GetComponentByRefDes(ByVal RefDesIn As String, ByRef Found As Boolean) As Component2
        'Purpose : Gets a component by its RefDes
        'Inputs  : RefDes
        Dim swComp As Component2 = Nothing
        Dim swModel As ModelDoc2
        Dim children As Object
        Dim ID As String = ""
        Dim Name As String = ""
        Dim RefDes As String = ""
        Dim Numb As String = ""


        Try
            swModel = CType(Me.objSWApp.ActiveDoc, ModelDoc2)
            If swModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then

                children = CType(CType(swModel.GetActiveConfiguration, Configuration).GetRootComponent, Component2).GetChildren
                For i As Integer = 1 To UBound(children) + 1
                    swComp = CType(children(i - 1), Component2)
                    ' The attribute values are written into the local variables, which are
                    ' overwritten for each child. Only the RefDes value is compared.
                    GetComponentAttribute(swComp, ID, Name, RefDes, Numb)
                    If RefDes = RefDesIn Then
                        Found = True
                        Return swComp
                    End If
                Next
                Found = False
                Return Nothing
            Else
                Found = False
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            swModel = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills the outputs from the component that owns the first selected item in the active
    ''' assembly. If no component owns it, Name, Number and RefDes are cleared and False is
    ''' returned.
    ''' </summary>
    Public Function GetSelectedItemProperties(ByRef Name As String, ByRef Number As String, ByRef RefDes As String, ByRef Identifier As String, ByRef SWName As String) As Boolean
        Try
            Me.objSWModel = CType(Me.objSWApp.ActiveDoc, ModelDoc2)

            ' If the active document is not an assembly, no Return is reached and the function
            ' gives the Boolean default, False.
            If Me.objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                Me.objSWAssy = CType(Me.objSWApp.ActiveDoc, AssemblyDoc)

                Dim selectionMgr As SelectionMgr = Me.objSWAssy.SelectionManager

                Dim selectedObject As Object = selectionMgr.GetSelectedObject5(1)
                'first sel is a Comp?

                Dim swcomp As Component2 = CType(selectionMgr.GetSelectedObjectsComponent2(1), Component2)
                If swcomp Is Nothing Then
                    Name = "" : Number = "" : RefDes = "" : Return False
                Else
                    GetComponentAttribute(swcomp, Name, Number, RefDes, Identifier)
                    SWName = swcomp.Name
                End If

                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes the given properties onto the component that owns the first selected item. With
    ''' nothing selected, the ByRef inputs are cleared and False is returned. A non-assembly
    ''' document or an exception gives the default False.
    ''' </summary>
    Public Function SetSelectedItemProperties(ByRef PartName As String, ByRef PartNo As String, ByRef RefDes As String, ByRef Identifier As String) As Boolean
        Try
            Me.objSWModel = CType(Me.objSWApp.ActiveDoc, ModelDoc2)

            If Me.objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                Me.objSWAssy = CType(Me.objSWApp.ActiveDoc, AssemblyDoc)
                Dim selectionMgr As SelectionMgr = Me.objSWAssy.SelectionManager
                Dim selectedObject As Object = selectionMgr.GetSelectedObject5(1)
                If selectedObject Is Nothing Then
                    PartName = "" : PartNo = "" : RefDes = "" : Return False
                Else
                    Dim swcomp As Component2 = CType(selectionMgr.GetSelectedObjectsComponent2(1), Component2)
                    Return Me.SetComponentProperties(Me.objSWAssy, swcomp, PartName, PartNo, RefDes, Identifier)
                End If
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Tries to update the attributes already on the component first. Only when that returns False
    ''' are new attributes added, so a component never gets a second attribute set through this
    ''' path.
    ''' </summary>
    Private Function SetComponentProperties(ByRef objSWAssy As AssemblyDoc, ByRef objComponent As Component2, ByVal PartName As String, ByVal PartNo As String, ByVal RefDes As String, ByVal Identifier As String) As Boolean
        ' Purpose : If the part already has the properties this will update to the correct value
        'add value for RefDes

        If Me.UpdateExistingAttribute(objSWAssy, objComponent, PartName, PartNo, RefDes, Identifier) Then
            Return True ' updated existing Attribute
        Else
            Return Me.AddComponentAttribute(objSWAssy, objComponent, PartName, PartNo, RefDes, Identifier)   ' after failing UpdateExistingAttribute will add all attributes
        End If
    End Function
End Class
