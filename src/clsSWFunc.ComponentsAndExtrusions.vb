' Drives a running SolidWorks session through fields shared across clsSWFunc: objSWApp is the
' application, objSWAssy is the assembly being filled, and objSWModel is the document that the
' extrusion, closing, naming and view calls act on. AddComponentsToAssembly gathers each selected
' component instance into parallel arrays, inserts them all with one API call, and then names,
' fixes, configures and tags each returned component. When it finishes, it leaves objSWModel
' pointing at the active assembly. ExtrudeAndColour creates a boss, thin boss or cut feature in
' objSWModel and recolours it, recording bottom and top features in shared fields when
' useTracesDecal is set. The plane helpers walk the feature tree to select a counted reference
' plane, and the zoom helpers refresh objSWModel from the active document before changing the
' view.
Imports System.IO
Imports System.Windows.Forms
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports cwUDTDEF
Imports cwOPTDEF
Imports cwLanguage
Imports System.Runtime.InteropServices

Partial Public Class clsSWFunc

#Region "Event"
#End Region


#Region "Solidworks Functions"

    ''' <summary>
    ''' Works in two passes. The first pass looks up an optional coordinate system in each bought-in
    ''' file and appends one entry per accepted instance to parallel arrays: path, label, part
    ''' number, reference designator, configuration, and a flat 16-value transform block. The second
    ''' pass hands the paths and transforms to SolidWorks in a single call, then post-processes the
    ''' returned components by position. Returns True when both passes complete; any exception
    ''' returns False after showing documents again and restoring the preference toggle.
    ''' </summary>
    Public Function AddComponentsToAssembly(ByRef ComponentsIn() As clsBaseComponent, _
                                            ByVal SystemName As String, _
                                            ByVal ShowProgress As Boolean, _
                                            ByVal CWFilename As String, _
                                            ByVal NewInstancesOnly As Boolean, _
                                            ByVal Updating As Boolean) As Boolean

        Dim component As clsBaseComponent = Nothing
        Dim errors As Integer
        Dim Warnings As Integer
        Dim i As Integer
        Dim swComp As Component2
        Dim varCompArray As Object
        Dim strCADPath() As String
        Dim strLabel() As String
        Dim strPartNumber() As String
        Dim strRefDesig() As String
        Dim strCADConfig() As String
        Dim strFrameQuad() As String
        Dim dblTransformationData() As Double
        Dim dblOriginTransform() As Double
        Dim nComponents As Integer = 0
        Dim addedComponents As New List(Of clsBaseComponent)
        ' Last index of the current instance's 16-value block in dblTransformationData. It starts
        ' at 15 and grows by 16 per queued instance, so the third instance fills indices 32 to 47.
        Dim transformBlockEnd As Integer = 15
        ' Read at declaration and again inside the Try; whichever value was read last is written
        ' back on success and in the Catch.
        Dim oldAssyUnits As Boolean = objSWApp.GetUserPreferenceToggle(18)
        Dim orientation As Byte
        Dim statusmsg As String = ""
        Dim hasPosition As Boolean = False
        Dim oMathUtility As SolidWorks.Interop.sldworks.MathUtility
        ' Used later to build MathTransform objects, so an instance transform can be composed with
        ' a coordinate system found in the part.
        oMathUtility = objSWApp.GetMathUtility
        Try

            'Make sure the assembly is the active document
            objSWAssy = objSWApp.ActiveDoc

            'Turn off enforcement of gmt
            oldAssyUnits = objSWApp.GetUserPreferenceToggle(18)
            objSWApp.SetUserPreferenceToggle(18, False)

            'If we are instanting components (ie not updating) get the current convention/cooordinate system
            orientation = GetCurrentAssyAlignment()
            ' A value of NotDefined means the assembly carries no alignment of its own; the
            ' configured orientation is used instead. SetCurrentAssyAlignment later writes this
            ' value back to the assembly.
            If orientation = assyAlignmentUDF.NotDefined Then
                orientation = clsOptions.Instance.Orientation
            End If

            'Hide everything
            objSWApp.DocumentVisible(False, swDocumentTypes_e.swDocPART)
            ' Keeps the part and assembly files opened silently below from appearing; both types
            ' are shown again before the insert call.
            objSWApp.DocumentVisible(False, swDocumentTypes_e.swDocASSEMBLY)

            ' If ComponentsIn is Nothing, UBound raises, and the method returns False through the
            ' Catch.
            For i = 0 To UBound(ComponentsIn)

                'Get the current component
                component = ComponentsIn(i)

                'Reset
                hasPosition = False
                ' Starts as sixteen zeros. It is only read when hasPosition becomes True, and by
                ' then it holds the transform of the matching coordinate system.
                dblOriginTransform = New Double(15) {}

                'Get the transform of the 3d position
                If Not hasPosition And Not component.InHouseComponent Then
                    ' Only the two listed component types whose CAD file exists on disk are
                    ' searched for a positioning coordinate system; in-house components and
                    ' missing files keep hasPosition False.
                    If (component.Type = clsBaseComponent.ComponentType.Bought_Out Or _
                        component.Type = clsBaseComponent.ComponentType.Panduit) Then
                        If File.Exists(component.CADPath) = True Then
                            'Solidworks only
                            If component.CADPath.EndsWith("sldasm", StringComparison.InvariantCultureIgnoreCase) Then
                                Dim assyDoc As ModelDoc2
                                ' Assembly files are opened as assembly documents, and only
                                ' top-level features are listed; the part branch below lists all
                                ' features instead.
                                assyDoc = objSWApp.OpenDoc6(component.CADPath, swDocumentTypes_e.swDocASSEMBLY, swOpenDocOptions_e.swOpenDocOptions_Silent, "", errors, Warnings)

                                Dim features As Object
                                features = assyDoc.FeatureManager.GetFeatures(True)

                                If features IsNot Nothing Then
                                    For Each objFeature As Feature In features
                                        ' The feature name must equal the configured UCS name,
                                        ' ignoring case, and the feature must be unsuppressed. The
                                        ' first match wins and stops the scan.
                                        If objFeature.Name.ToUpper = clsOptions.Instance.UCSName.ToUpper And objFeature.IsSuppressed = False Then
                                            hasPosition = True
                                            dblOriginTransform = assyDoc.GetCoordinateSystemXformByName(objFeature.Name)
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' HasCWX is written on every pass through this branch, so it is
                                ' False whenever no matching coordinate system was found.
                                component.HasCWX = hasPosition

                                ' The file is closed by its path as soon as the transform has been
                                ' read, so no document stays open from the scan.
                                objSWApp.CloseDoc(component.CADPath)
                            Else
                                'Solidworks and Creo
                                Dim SldModel As ModelDoc2
                                SldModel = objSWApp.OpenDoc6(component.CADPath, swDocumentTypes_e.swDocPART, swOpenDocOptions_e.swOpenDocOptions_Silent, "", errors, Warnings)

                                Dim features As Object
                                features = SldModel.FeatureManager.GetFeatures(False)

                                If features IsNot Nothing Then
                                    For Each objFeature As Feature In features
                                        If objFeature.Name.ToUpper = clsOptions.Instance.UCSName.ToUpper And objFeature.IsSuppressed = False Then
                                            hasPosition = True
                                            dblOriginTransform = SldModel.GetCoordinateSystemXformByName(objFeature.Name)
                                            Exit For
                                        End If
                                    Next
                                End If
                                component.HasCWX = hasPosition

                                objSWApp.CloseDoc(component.CADPath)
                            End If
                        End If
                    End If
                End If

                'Creat the indexed arrays of component data
                For n As Integer = 0 To component.nInstances() - 1

                    'Only process non filtered out instances
                    If Not component.Instances(n).IsFilteredOut() Then

                        'Only use new components if we are updating. if new components only is ture then only process new instances
                        If NewInstancesOnly = False Or component.Instances(n).Changed = clsInstance.InstanceChanged.ADDED Then

                            'Assing to the List
                            addedComponents.Add(component)

                            'Size the transform array
                            ReDim Preserve strCADPath(nComponents)
                            ' Each string array is grown to nComponents + 1 entries, so index
                            ' nComponents is valid, and Preserve keeps earlier entries; all arrays
                            ' stay the same length.
                            ReDim Preserve strLabel(nComponents)
                            ReDim Preserve strPartNumber(nComponents)
                            ReDim Preserve strRefDesig(nComponents)
                            ReDim Preserve strCADConfig(nComponents)
                            ReDim Preserve strFrameQuad(nComponents)
                            ' This grows the flat transform array to 16 × (instances so far + 1)
                            ' elements, so the block ending at transformBlockEnd exists before it is
                            ' filled.
                            ReDim Preserve dblTransformationData(transformBlockEnd)

                            'Get the transform
                            Dim transformData() As Double
                            ' Returns 16 values for this instance, built from the assembly
                            ' orientation and from whether underside rotation is clockwise for
                            ' SystemName.
                            transformData = component.Instances(n).GetTransform(orientation, clsOptions.Instance.IsUndersideRotationClockwise(SystemName))

                            'Transform and fill the array passed to solidworks
                            If hasPosition Then

                                ' Both 16-value arrays are wrapped as MathTransform objects so
                                ' they can be composed by the API rather than by hand.
                                Dim oInstanceTransform As SolidWorks.Interop.sldworks.MathTransform = oMathUtility.CreateTransform(transformData)
                                Dim ocurrentTransform As SolidWorks.Interop.sldworks.MathTransform = oMathUtility.CreateTransform(dblOriginTransform)

                                'ocurrentTransform.multiply the instance transform by the startinh point
                                Dim ocombinedTransform As MathTransform = ocurrentTransform.Multiply(oInstanceTransform)
                                Dim ocombinedTransformArray(15) As Double
                                ' ArrayData replaces the preallocated array with the composed
                                ' result, whose 16 values are copied into the current block below.
                                ocombinedTransformArray = ocombinedTransform.ArrayData

                                'Fillthe selected component row
                                dblTransformationData(transformBlockEnd - 15) = ocombinedTransformArray(0)
                                ' Element k of the source goes to transformBlockEnd - 15 + k. The
                                ' first instance fills 0 to 15, the second 16 to 31, and so on.
                                dblTransformationData(transformBlockEnd - 14) = ocombinedTransformArray(1)
                                dblTransformationData(transformBlockEnd - 13) = ocombinedTransformArray(2)
                                dblTransformationData(transformBlockEnd - 12) = ocombinedTransformArray(3)
                                dblTransformationData(transformBlockEnd - 11) = ocombinedTransformArray(4)
                                dblTransformationData(transformBlockEnd - 10) = ocombinedTransformArray(5)
                                dblTransformationData(transformBlockEnd - 9) = ocombinedTransformArray(6)
                                dblTransformationData(transformBlockEnd - 8) = ocombinedTransformArray(7)
                                dblTransformationData(transformBlockEnd - 7) = ocombinedTransformArray(8)
                                dblTransformationData(transformBlockEnd - 6) = ocombinedTransformArray(9)
                                dblTransformationData(transformBlockEnd - 5) = ocombinedTransformArray(10)
                                dblTransformationData(transformBlockEnd - 4) = ocombinedTransformArray(11)
                                dblTransformationData(transformBlockEnd - 3) = ocombinedTransformArray(12)
                                dblTransformationData(transformBlockEnd - 2) = ocombinedTransformArray(13)
                                dblTransformationData(transformBlockEnd - 1) = ocombinedTransformArray(14)
                                dblTransformationData(transformBlockEnd) = ocombinedTransformArray(15)

                            Else

                                'Fillthe selected component row
                                dblTransformationData(transformBlockEnd - 15) = transformData(0)
                                dblTransformationData(transformBlockEnd - 14) = transformData(1)
                                dblTransformationData(transformBlockEnd - 13) = transformData(2)
                                dblTransformationData(transformBlockEnd - 12) = transformData(3)
                                dblTransformationData(transformBlockEnd - 11) = transformData(4)
                                dblTransformationData(transformBlockEnd - 10) = transformData(5)
                                dblTransformationData(transformBlockEnd - 9) = transformData(6)
                                dblTransformationData(transformBlockEnd - 8) = transformData(7)
                                dblTransformationData(transformBlockEnd - 7) = transformData(8)
                                dblTransformationData(transformBlockEnd - 6) = transformData(9)
                                dblTransformationData(transformBlockEnd - 5) = transformData(10)
                                dblTransformationData(transformBlockEnd - 4) = transformData(11)
                                dblTransformationData(transformBlockEnd - 3) = transformData(12)
                                dblTransformationData(transformBlockEnd - 2) = transformData(13)
                                dblTransformationData(transformBlockEnd - 1) = transformData(14)
                                dblTransformationData(transformBlockEnd) = transformData(15)

                            End If

                            strCADPath(nComponents) = component.CADPath
                            strLabel(nComponents) = component.Name
                            ' A zero instance height keeps the component's own configuration. Any
                            ' other height is matched against the component's configuration
                            ' values.
                            If component.Instances(n).InstanceHeight = 0.0 Then
                                strCADConfig(nComponents) = component.CADConfig
                            Else
                                'Look to see if a matching configuration exists if not err
                                Dim comp As cwUDTDEF.clsComponent = component
                                Dim hasMatchingConfig As Boolean = False
                                If Not IsNothing(comp) Then
                                    For k As Integer = 0 To comp.ConfigValues.Count - 1
                                        ' Values match within 0.01, and the first match in list
                                        ' order wins. For example, with ConfigValues {1.0, 1.6}
                                        ' and a height of 1.605, the difference 0.005 selects
                                        ' ConfigNames(1).
                                        If Math.Abs(comp.ConfigValues(k) - component.Instances(n).InstanceHeight) < 0.01 Then
                                            strCADConfig(nComponents) = comp.ConfigNames(k)
                                            hasMatchingConfig = True
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' When no configuration value is close enough, the component's
                                ' default configuration is used, as for zero height.
                                If hasMatchingConfig = False Then
                                    strCADConfig(nComponents) = component.CADConfig
                                End If
                            End If
                            strPartNumber(nComponents) = component.PartNumber ' get part number for the component
                            strRefDesig(nComponents) = component.Instances(n).RefDes
                            strFrameQuad(nComponents) = clsOptions.Instance.UCSName

                            ' Moves to the next slot in the string arrays and the next 16-value
                            ' block. After the loops, nComponents equals the number of queued
                            ' instances.
                            nComponents = nComponents + 1
                            transformBlockEnd = transformBlockEnd + 16

                        End If 'New instance filter

                    End If 'instance filter

                Next 'loop on component instances

            Next 'Loop on components

            'Show everything again
            objSWApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)
            objSWApp.DocumentVisible(True, swDocumentTypes_e.swDocASSEMBLY)
            ' If no instance was queued, strCADPath was never sized, so Count raises here and the
            ' method returns False through the Catch.
            statusmsg = String.Format("Adding {0:D} components to Solidworks Assembly. This will take some time......", strCADPath.Count())
            RaiseEvent SendFeedback(statusmsg, 0)

            'Add components to the Solidworks Assembly
            If swVersion < 19 Then
                varCompArray = objSWAssy.AddComponents(strCADPath, dblTransformationData)
            Else
                varCompArray = objSWAssy.AddComponents3(strCADPath, dblTransformationData, Nothing)
            End If

            'Multi Part Count start new progress loop
            StartSWProgressBar(nComponents)

            'Loop through the newly added components, set names and store the REFDES
            For i = 0 To (nComponents - 1)

                'Get the current Solidworks component
                swComp = (varCompArray(i))
                ' Option values 1, 2 and 3 rename the component to its part number, label or
                ' reference designator; any other value keeps the default name. In every case,
                ' FixComponents fixes the component. FixComponent acts on the current selection,
                ' which is why Select2 with append False comes first.
                Select Case clsOptions.Instance.FeatureTreeName
                    Case Is = 1 'Part Number
                        swComp.Select2(False, 0)
                        swComp.Name2 = strPartNumber(i)
                        If clsOptions.Instance.FixComponents Then
                            swComp.Select2(False, 0)
                            objSWAssy.FixComponent()
                        End If
                    Case Is = 2 'Label
                        swComp.Select2(False, 0)
                        swComp.Name2 = strLabel(i)
                        If clsOptions.Instance.FixComponents Then
                            swComp.Select2(False, 0)
                            objSWAssy.FixComponent()
                        End If
                    Case Is = 3 'Use refdes as component name
                        swComp.Select2(False, 0)
                        swComp.Name2 = strRefDesig(i)
                        If clsOptions.Instance.FixComponents Then
                            swComp.Select2(False, 0)
                            objSWAssy.FixComponent()
                        End If
                    Case Else
                        If clsOptions.Instance.FixComponents Then
                            swComp.Select2(False, 0)
                            objSWAssy.FixComponent()
                        End If
                End Select

                'If i =0 (ie this is the first component breing added then set the CoordinateName for future use
                If i = 0 And nComponents > 0 And Updating = False Then
                    swComp.Select2(False, 0)
                    objSWAssy.FixComponent()
                End If

                'Add the cw attributes
                AddComponentAttribute(objSWAssy, swComp, strLabel(i), strPartNumber(i), strRefDesig(i), "")

                'Set the configuration of the part to match the cadastr assembly
                'If the cadcsv contains a separate configuration definition then
                ' use that as a preference anmd ignore the opition 'set configurationtopart = true
                ' otherwise use the nominated solidworkd config if the option is set = true
                If strCADConfig(i) = "" Or strCADConfig(i) = " " Then
                    'Do nothing - use the referenced configuration listed in the component file
                Else
                    ' SetConfigurationToPart takes priority and uses the part number as the
                    ' configuration name. Otherwise, the collected configuration is applied only
                    ' when the component's own CADConfig is non-empty. For example, a height match
                    ' to "H2" on a component whose CADConfig is empty leaves the default
                    ' configuration.
                    If clsOptions.Instance.SetConfigurationToPart = True Then
                        RaiseEvent SendFeedback(clsLanguage.langStr(602, strLabel(i), strPartNumber(i)), 0)
                        swComp.ReferencedConfiguration = strPartNumber(i)
                    ElseIf addedComponents(i).CADConfig <> "" Then
                        RaiseEvent SendFeedback(clsLanguage.langStr(602, strLabel(i), strCADConfig(i)), 0)
                        swComp.ReferencedConfiguration = strCADConfig(i)
                    End If
                End If

                'Add the Reference designator to the label for display in the tree
                swComp.ComponentReference = strRefDesig(i)

                If ShowProgress Then
                    ' The SendProgress event is raised only when requested, while the SolidWorks
                    ' progress bar is updated for every component.
                    RaiseEvent SendProgress(i + 1, nComponents)
                End If
                UpdateSWProgressBar(i + 1)

            Next i

            'Done Multipart count end progress
            EndSWProgressBar()

            'Return the original conventions and position of the c/w file
            'Set the current conventions
            SetCurrentAssyAlignment(orientation)

            'Add custom summary information to the sestupAD
            If Not CWFilename = "" Then
                ' The source file name is recorded as a custom property only when one was given.
                AddCustomProperty("", "CW_SourceFile", CWFilename)
            End If

            'Reset the solidworks option toggle property
            objSWApp.SetUserPreferenceToggle(18, oldAssyUnits)

            'Make the assembly sestup.ssat the Top document
            objSWAssy.Visible = True
            ' After the rebuild, objSWModel is pointed at the active document, so the extrusion
            ' and close helpers act on this assembly afterwards.
            objSWAssy.EditRebuild3()
            objSWModel = objSWApp.ActiveDoc()

            Return True

        Catch ex As Exception

            ' The documents are shown again and the preference toggle put back, as on success.
            objSWApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)
            objSWApp.DocumentVisible(True, swDocumentTypes_e.swDocASSEMBLY)
            objSWApp.SetUserPreferenceToggle(18, oldAssyUnits)
            Return False

        Finally

            component = Nothing
            ' Runs on success and failure alike, so objSWAssy is only valid during this call.
            objSWAssy = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Closes the document held in objSWModel, identified by its title, rather than whatever
    ''' document is active. QuitDoc True uses QuitDoc, otherwise CloseDoc. Returns False if no model
    ''' is held or the call raises. objSWModel is left set.
    ''' </summary>
    Public Function CloseActiveDoc(ByVal QuitDoc As Boolean) As Boolean

        Dim strDocName As String

        Try

            'Get the active model
            If objSWModel Is Nothing Then
                Return False
            End If

            'Make the quit command work as soon as any changes have been effected.
            'Don't prompt to save
            strDocName = objSWModel.GetTitle()
            If QuitDoc = True Then
                objSWApp.QuitDoc(strDocName)
            Else
                objSWApp.CloseDoc(strDocName)
            End If

            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Adds one feature to objSWModel from an extrusion description and then sets its name, colour
    ''' and transparency. Boss features are solid when the profile is closed and thin, with
    ''' LineWidth as thickness, when it is open. CUT_EXTRUDE makes a fixed cut, and any other type
    ''' makes a blind cut of Height. Lengths are divided by 1000 because the API takes metres; a
    ''' Height of 1.6 becomes 0.0016. Exceptions are caught and the Sub returns normally.
    ''' </summary>
    Public Sub ExtrudeAndColour(ByVal FeatureName As String, _
                                ByVal Extrude As clsExtrusion, _
                                ByVal RVal As Byte, _
                                ByVal GVal As Byte, _
                                ByVal BVal As Byte, _
                                ByVal TVal As Byte, _
                                ByVal zOffsetIn As Double, _
                                ByVal ForceNegative As Boolean)

        Dim objSketchFeature As SolidWorks.Interop.sldworks.Feature = Nothing

        Try

            'Set the feature name
            If FeatureName = "" Then FeatureName = "Unknown Feature"

            'Set the colour value
            Dim colourValue As Long = RVal + (GVal * 256) + (BVal * 256 * 256)
            ' TVal is read as a percentage, so 50 becomes 0.5.
            Dim transparency As Double = TVal / 100.0
            Dim matProperties() As Double

            'Get the extrusion depth
            Dim dblDepth As Double = Extrude.zMin + zOffsetIn

            'Create the extrusion
            Dim ExtrudePositive As Boolean
            ' ForceNegative affects the boss branch, where the flag is negated before it is
            ' passed, and the Case Else cut, where it is passed as-is. The CUT_EXTRUDE branch
            ' reads Extrude.ExtrudePositive() directly and ignores it.
            If ForceNegative = True Then
                'Negative extrusion - only create a cut to the bottom face
                ExtrudePositive = False
            Else
                ExtrudePositive = Extrude.ExtrudePositive()
            End If

            'Extrude the sketch
            Select Case Extrude.ExtrudeType()
                Case clsExtrusion.enmExtrudeType.BOSS_EXTRUDE

                    ' A Boss Extrusion
                    If Extrude.Height() = 0.0 Then
                        objSketchFeature = Nothing
                        'Insert a new sketch on the bottom face
                    ElseIf Extrude.ClosedProfile = True Then

                        ' Standard extrusion - but blind to the top face
                        If dblDepth = 0 Then
                            ' Blind extrusion of Height from the sketch plane, with direction
                            ' flipped when ExtrudePositive is False.
                            objSketchFeature = objSWModel.FeatureManager.FeatureExtrusion2( _
                                                            True, _
                                                            False, _
                                                            Not ExtrudePositive, _
                                                            0, _
                                                            0, _
                                                            Extrude.Height() / 1000.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            0.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            0, _
                                                            0.0, _
                                                            False)
                        Else
                            'Create an offset from the bottom face
                            objSketchFeature = objSWModel.FeatureManager.FeatureExtrusion2(
                                                            True, _
                                                            False, _
                                                            Not ExtrudePositive, _
                                                            0, _
                                                            0, _
                                                            Extrude.Height() / 1000.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            0.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            swStartConditions_e.swStartOffset, _
                                                            (dblDepth / 1000.0), _
                                                            False)
                        End If

                        ' Code for useTracesDecals =- True
                        ' we need to find two decals one for the top facw and the bottom face
                        ' choose the face you need to operate upon
                        ' assign the faces to an array using the name of the feature to make sure
                        ' that its reconciled with the correct feature name
                        ' at putput assign the name to the feature, assign the min assigned value to the feature name
                        If useTracesDecal = True Then
                            ' The first boss feature made while the flag is set becomes the bottom
                            ' face, and each later one overwrites the top face. Both are shared
                            ' fields, so they carry across calls.
                            If IsNothing(objBottomFace) Then
                                objBottomFace = objSketchFeature
                                strBottomFaceName = FeatureName
                            Else
                                objTopFace = objSketchFeature
                                strTopFaceName = FeatureName
                            End If
                        End If
                    Else
                        'Pad the sketch as thin
                        If dblDepth = 0 Then
                            ' Open profiles become thin features, with LineWidth converted to
                            ' metres as the wall thickness.
                            objSketchFeature = objSWModel.FeatureManager.FeatureExtrusionThin2( _
                                                            True, _
                                                            False, _
                                                            Not ExtrudePositive, _
                                                            0, _
                                                            0, _
                                                            Extrude.Height() / 1000.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            0.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            Extrude.LineWidth / 1000.0, _
                                                            0.0, _
                                                            0.0, _
                                                            2, _
                                                            0, _
                                                            False, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            0, _
                                                            0.0, _
                                                            False)
                        Else
                            'Create an offset from the bottom face
                            objSketchFeature = objSWModel.FeatureManager.FeatureExtrusionThin2( _
                                                            True, _
                                                            False, _
                                                            Not ExtrudePositive, _
                                                            0, _
                                                            0, _
                                                            Extrude.Height() / 1000.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            0.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            Extrude.LineWidth / 1000.0, _
                                                            0.0, _
                                                            0.0, _
                                                            2, _
                                                            0, _
                                                            False, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            swStartConditions_e.swStartOffset, _
                                                            (dblDepth / 1000.0), _
                                                            False)
                        End If

                    End If
                Case clsExtrusion.enmExtrudeType.CUT_EXTRUDE

                    'Execute the cut
                    ' A Cut Extrusion
                    objSketchFeature = objSWModel.FeatureManager.FeatureCut(True, _
                                                                False, _
                                                                Extrude.ExtrudePositive(), _
                                                                1, _
                                                                1, _
                                                                0.01, _
                                                                0.01, _
                                                                False, _
                                                                False, _
                                                                False, _
                                                                False, _
                                                                0.0, _
                                                                0.0, _
                                                                False, _
                                                                False, _
                                                                False, _
                                                                False, _
                                                                False, _
                                                                False, _
                                                                True)

                Case Else

                    'Fixed end condition
                    If Extrude.Height() = 0.0 Then
                        objSketchFeature = Nothing
                        'Insert a new sketch on the bottom face
                    ElseIf Extrude.ClosedProfile = True Then
                        If dblDepth = 0 Then
                            ' Blind cut of Height, starting at the sketch plane when dblDepth is
                            ' zero and at an offset otherwise.
                            objSketchFeature = objSWModel.FeatureManager.FeatureCut3( _
                                                            True, _
                                                            False, _
                                                            ExtrudePositive, _
                                                            0, _
                                                            0, _
                                                            Extrude.Height() / 1000.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            0.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            0, _
                                                            0.0, _
                                                            False)
                        Else
                            'Create an offset from the bottom face
                            objSketchFeature = objSWModel.FeatureManager.FeatureCut3( _
                                                            True, _
                                                            False, _
                                                            ExtrudePositive, _
                                                            0, _
                                                            0, _
                                                            Extrude.Height() / 1000.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            0.0, _
                                                            0.0, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            swStartConditions_e.swStartOffset, _
                                                            (dblDepth / 1000.0), _
                                                            False)
                        End If
                    End If
            End Select

            ' Reached when Height is zero or when the API call returned no feature. In that case
            ' the feature name is applied without colour.
            If objSketchFeature Is Nothing Then
                'Insert a sketch on the bottom face
                objSWModel.InsertSketch2(True)

                'Set the feature name
                objSWModel.SelectedFeatureProperties(0, 0, 0, 0, 0, 0, 0, True, False, FeatureName)
            Else

                'Set the transparency and material colour of the feature managed automatically in sldworks to reduce filesize supported in 09
                If FeatureName <> "" Then
                    ' The model's current material values are reused for every slot except colour
                    ' and transparency, which are replaced.
                    matProperties = objSWModel.MaterialPropertyValues

                    objSWModel.SelectedFeatureProperties(CInt(colourValue), _
                                                        matProperties(3), _
                                                        matProperties(4), _
                                                        matProperties(5), _
                                                        matProperties(6), _
                                                        transparency, _
                                                        matProperties(8), _
                                                        False, _
                                                        False, _
                                                        FeatureName)
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reuses objSWModel when it is set and only falls back to the active document when it is
    ''' Nothing. The title is passed through StripSuffix with a dot. Returns an empty string if no
    ''' document is available or any call raises.
    ''' </summary>
    Public Function GetActiveDocName() As String

        Dim Title As String

        Try

            'Get the active model
            If objSWModel Is Nothing Then
                objSWModel = objSWApp.ActiveDoc
            End If

            Title = objSWModel.GetTitle()
            Return StripSuffix(Title, ".", "")

        Catch ex As Exception

            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Clears the shared plane name that SetSketchPlaneName fills, so a later lookup starts from
    ''' nothing.
    ''' </summary>
    Public Sub ResetSketchPlaneName()

        SketchPlaneName = ""

    End Sub

    ''' <summary>
    ''' Walks objSWModel's feature tree from the first feature, counting reference planes from 1.
    ''' When the count reaches Alignment, it stores the plane's name in SketchPlaneName, selects it
    ''' in place of the current selection, and returns it. Returns Nothing when too few planes
    ''' exist, leaving SketchPlaneName unchanged; on an exception, it clears SketchPlaneName.
    ''' </summary>
    Private Function SetSketchPlaneName(ByVal Alignment As Byte) As Feature

        Dim swRefPlane As Feature
        Dim strFeatureType As String
        Dim byteCountPlanes As Byte

        'IF thumb is displayed then the plane Must be one of 3 lowest numbered instances of refplane
        If Alignment > 3 Then Alignment = CByte(Alignment - 3)

        Try

            swRefPlane = objSWModel.FirstFeature()

            byteCountPlanes = 1
            Do While Not swRefPlane Is Nothing
                strFeatureType = swRefPlane.GetTypeName
                ' True when the feature's type name occurs inside the text "RefPlane", ignoring
                ' case, so a type name of RefPlane qualifies.
                If InStr(1, "RefPlane", strFeatureType, CompareMethod.Text) > 0 Then

                    If byteCountPlanes = Alignment Then
                        SketchPlaneName = swRefPlane.Name
                        swRefPlane.Select2(False, 0)
                        Return swRefPlane
                    End If

                    byteCountPlanes = CByte(byteCountPlanes + 1)

                End If
                swRefPlane = swRefPlane.GetNextFeature
            Loop

            Return Nothing

        Catch ex As Exception

            SketchPlaneName = ""
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Same walk as SetSketchPlaneName, but over the given component's features. It returns the
    ''' matching plane's name, or an empty string when none matches or an error occurs, and it does
    ''' not touch the shared SketchPlaneName. The matching plane is still selected.
    ''' </summary>
    Private Function GetSketchPlaneNameForPart(ByVal Alignment As Byte, ByRef swComp As Component2) As String

        Dim swRefPlane As Feature
        Dim strFeatureType As String
        Dim byteCountPlanes As Byte
        Dim strSketchPlaneName As String = ""

        'IF thumb is displayed then the plane Must be one of 3 lowest numbered instances of refplane
        If Alignment > 3 Then Alignment = CByte(Alignment - 3)

        Try

            swRefPlane = swComp.FirstFeature()

            byteCountPlanes = 1
            Do While Not swRefPlane Is Nothing
                strFeatureType = swRefPlane.GetTypeName
                If InStr(1, "RefPlane", strFeatureType, CompareMethod.Text) > 0 Then

                    If byteCountPlanes = Alignment Then
                        strSketchPlaneName = swRefPlane.Name
                        swRefPlane.Select2(False, 0)
                        Return strSketchPlaneName
                    End If

                    byteCountPlanes = CByte(byteCountPlanes + 1)

                End If
                swRefPlane = swRefPlane.GetNextFeature
            Loop

            Return strSketchPlaneName

        Catch ex As Exception

            strSketchPlaneName = ""
            Return strSketchPlaneName

        End Try

    End Function

    ''' <summary>
    ''' The selection is cleared first, so that after the call only the named plane is selected.
    ''' Returns SelectByID's result, or False if it raises.
    ''' </summary>
    Private Function SelectPlaneByName(ByVal NameIn As String) As Boolean

        Try

            'Unselect everything
            objSWModel.ClearSelection()

            'Select the required plane
            Return objSWModel.SelectByID(NameIn, "PLANE", 0, 0, 0)

        Catch ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Refreshes objSWModel from the active document, which other helpers then use. The board axis
    ''' picks the view: Z shows Front, Y shows Top and X shows Right. Any other alignment only zooms
    ''' to fit. With no active document, the call raises and False is returned.
    ''' </summary>
    Public Function ZoomToFront() As Boolean

        Try

            objSWModel = objSWApp.ActiveDoc()

            Select Case AssyAlignment
                Case eASSYAlignment.eBOARDALIGNZ
                    objSWModel.ShowNamedView2("*Front", swStandardViews_e.swFrontView)
                Case eASSYAlignment.eBOARDALIGNY
                    objSWModel.ShowNamedView2("*Top", swStandardViews_e.swTopView)
                Case eASSYAlignment.eBOARDALIGNX
                    objSWModel.ShowNamedView2("*Right", swStandardViews_e.swRightView)
            End Select

            objSWModel.ViewZoomtofit2()

            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Mirror of ZoomToFront: Z shows Back, Y shows Bottom and X shows Left, followed by zoom to
    ''' fit. Returns False if no active document is available.
    ''' </summary>
    Public Function ZoomToBack() As Boolean

        Try

            objSWModel = objSWApp.ActiveDoc()

            Select Case AssyAlignment
                Case eASSYAlignment.eBOARDALIGNZ
                    objSWModel.ShowNamedView2("*Back", swStandardViews_e.swBackView)
                Case eASSYAlignment.eBOARDALIGNY
                    objSWModel.ShowNamedView2("*Bottom", swStandardViews_e.swBottomView)
                Case eASSYAlignment.eBOARDALIGNX
                    objSWModel.ShowNamedView2("*Left", swStandardViews_e.swLeftView)
            End Select

            objSWModel.ViewZoomtofit2()

            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns True after showing the isometric view and zooming to fit. With no active document,
    ''' the If is skipped and the function returns the default False.
    ''' </summary>
    Public Function ZoomIsometric() As Boolean

        Try
            objSWModel = objSWApp.ActiveDoc()
            If Not objSWModel Is Nothing Then
                objSWModel.ShowNamedView2("*Isometric", -1)
                objSWModel.ViewZoomtofit2()
                Return True
            End If

        Catch ex As Exception

            Return False

        End Try

    End Function

#End Region

End Class
