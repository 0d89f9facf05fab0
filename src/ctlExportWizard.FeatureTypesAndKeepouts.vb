' Finds features in a SolidWorks model and sorts them into component types. It then keeps keepout
' names, keepout types and board sides in step while the user edits them in the wizard.
' FindFeaturesInModelDoc2 walks the model's feature tree and uses FeatureTypeFromName to turn a
' feature's name into a ComponentType. On page 6, selecting a tree node sets cboKeepoutType, and
' that combo's handler renames the node and updates the shared objKeepoutMap and
' ObjModifiedKeepoutsList. cboBoardSide's handler then writes the chosen side into those same
' stores and raises FillModifiedKeepoutList, so each store must be changed under the same keepout
' name.
Imports cwOPTDEF

Partial Public Class ctlExportWizard
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Walks every feature of objSWModelIn and returns True if at least one unsuppressed feature
    ''' matches the request. With findCWX False it matches geometry and keepout features whose name
    ''' resolves to geometryTypeToFind. With findCWX True it matches only the coordinate system
    ''' named by the UCSName option. With addtoList True, each geometry or coordinate-system match
    ''' is also passed to AddFeatureToList. The scan does not stop at the first match, so every
    ''' match is added. Any exception is swallowed, and the function then falls through to its
    ''' default result, False.
    ''' </summary>
    Private Function FindFeaturesInModelDoc2(ByVal objSWModelIn As SolidWorks.Interop.sldworks.ModelDoc2, ByVal geometryTypeToFind As cwUDTDEF.clsBaseComponent.ComponentType, ByVal findCWX As Boolean, ByVal addtoList As Boolean) As Boolean

        ' Once set to True this flag is never cleared, so the result is True if any feature in the
        ' walk matched.
        Dim boolstatus As Boolean = False
        Try
            Dim swfeat As SolidWorks.Interop.sldworks.Feature
            ' The walk follows FirstFeature and then GetNextFeature until Nothing, in tree order.
            swfeat = objSWModelIn.FirstFeature
            Dim featureTypeName As String
            Dim geomType As cwUDTDEF.clsBaseComponent.ComponentType

            ' Suppressed features are skipped, but the walk still advances past them at the bottom
            ' of the loop.
            While Not swfeat Is Nothing
                If swfeat.IsSuppressed = False Then
                    'only get parts that are not suppressed or components that are not suppressed or subassemblies that are not suppressed
                    featureTypeName = swfeat.GetTypeName()
                    Select Case featureTypeName
                        ' For these API feature types the API type name only says the feature is a
                        ' geometric one; the component type itself comes from the user-visible
                        ' feature name.
                        Case "ProfileFeature", "Extrusion", "Cut", "Boss", "SMBaseFlange", "HoleWzd", "SketchHole", "LPattern", "CirPattern", "SketchPattern", "CurvePattern", "TablePattern", "MirrorPattern", "Fillet", "Chamfer"
                            ' When looking for the CWX coordinate system, geometric features are
                            ' ignored.
                            If findCWX Then
                            Else
                                ' Classification is by substring of the feature name, so a feature
                                ' renamed by the user may change type or resolve to None.
                                geomType = FeatureTypeFromName(swfeat.Name)

                                Select Case geomType
                                    Case cwUDTDEF.clsBaseComponent.ComponentType.Ellipse, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.Slot, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.Rectangle, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.Circle, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.ThreePointRectangle, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.ThreePointBoxCylinder, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.CornerRectangle, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.VertexRectangle, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.Polygon, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.Sketch, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.PlaneProfile, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.SketchPoint, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.Spline, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.HoleWizard, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.RoundedSlot, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.CoordinateSystem, _
                                    cwUDTDEF.clsBaseComponent.ComponentType.RefSur

                                        ' A feature only counts when its resolved type equals the
                                        ' requested type. A Circle feature, for example, is
                                        ' ignored while Slot features are being searched for.
                                        If geometryTypeToFind = geomType Then
                                            If addtoList = True Then
                                                'add the feature defined by swfeat to the aperture list
                                                'to add it to the aperture list is required that the featureTypeName is the name of the component
                                                AddFeatureToList(swfeat, featureTypeName, geomType)
                                            End If
                                            ' Reached whether or not the feature was added, so a
                                            ' pure existence check uses addtoList False.
                                            boolstatus = True

                                        End If
                                    Case Else
                                        'the other types are not yet defined
                                End Select

                            End If
                        ' Reference planes are only reported as found, never added to the list,
                        ' and only when their name resolves to one of the two keepout types.
                        Case "RefPlane"
                            If findCWX Then
                            Else
                                geomType = FeatureTypeFromName(swfeat.Name)
                                Select Case geomType
                                    ' Any other type resolved from a plane name, including None,
                                    ' leaves the result unchanged.
                                    Case cwUDTDEF.clsBaseComponent.ComponentType.PlanarKeepoutCW, cwUDTDEF.clsBaseComponent.ComponentType.SurfaceKeepoutCW
                                        If geometryTypeToFind = geomType Then
                                            boolstatus = True
                                        End If
                                    Case Else
                                        'the other types are not yet defined
                                End Select
                            End If

                        ' Only the coordinate system whose name equals the configured UCS name is
                        ' taken, and only in CWX mode.
                        Case "CoordSys"
                            If findCWX Then
                                ' The feature name and UCSName are both upper-cased, so this
                                ' matches whatever the case of UCSName.
                                If swfeat.Name.ToUpper = cwOPTDEF.clsOptions.Instance.UCSName.ToUpper Then
                                    ' The type is fixed here rather than taken from the name,
                                    ' since the match was made on the exact UCS name.
                                    geomType = cwUDTDEF.clsBaseComponent.ComponentType.CoordinateSystem
                                    If addtoList = True Then
                                        'add the feature defined by swfeat to the aperture list
                                        'to add it to the aperture list is required that the featureTypeName is the name of the component
                                        AddFeatureToList(swfeat, featureTypeName, geomType)
                                    End If
                                    boolstatus = True
                                End If
                            End If
                        Case Else
                            'other features whose name doesn't correspond to any feature to consider so SW does not create and error at next feature or mate
                    End Select

                End If
                ' Must run for suppressed and unmatched features too, or the loop would never end.
                swfeat = swfeat.GetNextFeature
            End While
            ' Reached only if the whole walk completed without an exception.
            Return boolstatus
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Maps a feature name to a component type by testing, in a fixed order, whether the
    ''' upper-cased name contains the upper-cased CAD feature name configured for each type. The
    ''' first hit wins. Order matters whenever one configured name can occur inside another. A name
    ''' containing the configured names of both Rectangle and CornerRectangle resolves to Rectangle,
    ''' because Rectangle is tested first. Both sides are upper-cased, so the match ignores case.
    ''' </summary>
    Private Function FeatureTypeFromName(ByVal FeatureName As String) As cwUDTDEF.clsBaseComponent.ComponentType
        Dim FeatureType As cwUDTDEF.clsBaseComponent.ComponentType
        ' The configured names are read from the options singleton on every call, so a change to
        ' the options takes effect immediately.
        If FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.Ellipse).ToUpper) Then
            'feature name contains Ellipse
            'this has to go before circle
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.Ellipse

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.Arc).ToUpper) Then
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.Arc
            'feature name contains Arc

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.Circle).ToUpper) Then
            'contains Circle
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.Circle

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.Rectangle).ToUpper) Then
            'contains Rectangle
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.Rectangle

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.ThreePointBoxCylinder).ToUpper) Then
            'contains Circle. If a circle defined with 3 points contains the word BoxCylinder
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.ThreePointBoxCylinder

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.ThreePointRectangle).ToUpper) Then
            'contains ThreePointRectangle
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.ThreePointRectangle

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.CornerRectangle).ToUpper) Then
            'contains CornerRectangle
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.CornerRectangle

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.VertexRectangle).ToUpper) Then
            'contains VertexRectangle
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.VertexRectangle

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.Slot).ToUpper) Then
            'contains Slot
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.Slot

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.RoundedSlot).ToUpper) Then
            'contains RoundedSlot
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.RoundedSlot

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.Polygon).ToUpper) Then
            'contains Polygon
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.Polygon

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.HoleWizard).ToUpper) Then
            'contains Hole Wizard
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.HoleWizard

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.PlaneProfile).ToUpper) Then
            'contains PlaneProfile
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.PlaneProfile

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.Sketch).ToUpper) Then
            'contains 3DSketch
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.Sketch

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.SketchPoint).ToUpper) Then
            'contains SketchPoint
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.SketchPoint

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.Spline).ToUpper) Then
            'contains Spline
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.Spline

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.CoordinateSystem).ToUpper) Then
            'contains CoordinateSystem
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.CoordinateSystem

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.RefSur).ToUpper) Then
            'contains reference surfaces
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.RefSur

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.PlanarKeepoutCW).ToUpper) Then
            'contains planar keepout
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.PlanarKeepoutCW

        ElseIf FeatureName.ToUpper.Contains(cwOPTDEF.clsOptions.Instance.GetCADFeatureName(cwUDTDEF.clsBaseComponent.ComponentType.SurfaceKeepoutCW).ToUpper) Then
            'contains surface keepout
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.SurfaceKeepoutCW

        Else
            ' A name matching no configured type gives None, which callers treat as "not a
            ' recognised feature or keepout".
            FeatureType = cwUDTDEF.clsBaseComponent.ComponentType.None
        End If

        ' FeatureType is assigned on every branch above, so the returned value is always one that
        ' was chosen deliberately.
        Return FeatureType
    End Function

    ''' <summary>
    ''' Switching to feature selection only allows moving on once at least one feature is in the
    ''' tree. Any other choice always re-enables Next.
    ''' </summary>
    Private Sub rdFeature_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdFeature.CheckedChanged
        'this radiobutton is common to all the pages. So it makes it enabled o not depending on the current page
        If rdFeature.Checked = True Then
            atFeaturesEnabled = True
            ' An empty tree blocks Next until features are added.
            If atFeatures.Nodes.Count = 0 Then
                NextButtonEnabled(False)
            Else
                NextButtonEnabled(True)
            End If

        Else
            ' Without feature selection the tree content does not matter, so Next is enabled
            ' unconditionally.
            atFeaturesEnabled = False
            NextButtonEnabled(True)

        End If


    End Sub

    ''' <summary>
    ''' Applies a new keepout type to the single selected node on page 6. Cell 1 holds the keepout
    ''' name and cell 0 the component name. The handler rewrites the type part of the name and
    ''' decides whether a board side is needed. It then moves or creates the matching entries in
    ''' objKeepoutMap and ObjModifiedKeepoutsList so both stay keyed by the current keepout name.
    ''' </summary>
    Private Sub cboKeepoutType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboKeepoutType.SelectedIndexChanged
        ' With no selection or several selected nodes there is no single keepout to retype, so
        ' nothing happens.
        If currentPage = 6 And atFeatures.SelectedNodes.Count = 1 Then
            Dim CurrentKeepoutName As String = atFeatures.SelectedNodes(0).Cells(1).Text
            Dim KeepoutTypeName As String
            Dim CurrentKeepoutType As cwUDTDEF.clsBaseComponent.ComponentType
            Dim CurrentKeepoutTypeName As String

            Dim oldKeepoutName As String = ""

            ' An index of -1 comes from the reset in atFeatures_SelectionChanged and is ignored,
            ' so only a real selection is acted on.
            If Not cboKeepoutType.SelectedIndex = -1 Then
                ' The current type is read back from the name text, so the name is the only place
                ' where a keepout's type is held.
                CurrentKeepoutType = FeatureTypeFromName(CurrentKeepoutName)
                CurrentKeepoutTypeName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(CurrentKeepoutType)

                ' newKeepoutType is the type picked in the combo; KeepoutTypeName is its
                ' configured CAD name, used for renaming.
                Dim newKeepoutType As cwUDTDEF.clsBaseComponent.ComponentType = KeepoutTypeFromComboBox()
                KeepoutTypeName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(newKeepoutType)

                If CurrentKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.None Then
                    'it was not a keepout: the type name goes before its name, as for a picked feature,
                    'so two such keepouts keep apart
                    CurrentKeepoutName = KeepoutTypeName & " " & CurrentKeepoutName
                Else
                    ' oldKeepoutName is set only when the node already carried a keepout type.
                    ' Later steps use it to find the previous map and list entries.
                    oldKeepoutName = CurrentKeepoutName
                    ' Replace swaps the old type name inside the keepout name for the new one and
                    ' keeps the rest of the name intact.
                    CurrentKeepoutName = Replace(CurrentKeepoutName, CurrentKeepoutTypeName, KeepoutTypeName)

                End If
                ' The tree cell must hold the new name before the map and list are rekeyed,
                ' because cboBoardSide's handler looks entries up by this cell text.
                atFeatures.SelectedNodes(0).Cells(1).Text = CurrentKeepoutName


                'for these keepout types ask for the side
                If newKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.ThreePointBoxCylinder _
                    Or newKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.CornerRectangle _
                    Or newKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.RefSur _
                    Or newKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.ThreePointRectangle _
                    Or newKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.VertexRectangle _
                    Or newKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.PlaneProfile _
                    Or newKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.RoundedSlot _
                    Or newKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.SketchPoint _
                    Or newKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.HoleWizard Then
                    ' Holds the board side index that the GetBoardSideofCurrKeepout handler
                    ' supplies; it starts at 0.
                    Dim BoardSide As Integer = 0

                    lblBoardSide.Visible = True
                    cboBoardSide.Visible = True


                    'the first time the cboKeepoutType is trigger the CurrentKeepoutType and the newKeepoutType are equal
                    If Not CurrentKeepoutType.Equals(newKeepoutType) Then
                        ' Names the custom property that stores the exported name for this
                        ' component.
                        Dim CurrentComponentName As String
                        CurrentComponentName = atFeatures.SelectedNodes(0).Cells(0).Text & "_ExportedName"

                        ' Removes that property from the model's general custom properties (empty
                        ' configuration name) when the keepout type really changes.
                        objSWModel.DeleteCustomInfo2("", CurrentComponentName)
                        'If it is the first keepout the dictionary is empty and the updating of the keepout
                        'should be stored when the Board Sides are selected in cboBoardSide
                        cboBoardSide.SelectedIndex = -1
                        'before overwritting a keepout with a new keepout check if the new type of keepout exist already in the modified item list
                        If objKeepoutMap.ContainsKey(oldKeepoutName) Then
                            'the Keepout exists already in the list, so replace the old Key by the new one
                            Dim valBoardSide As Integer = objKeepoutMap.Item(oldKeepoutName)
                            ' The map entry is moved rather than copied, so the old name no longer
                            ' has a board side once the type changes.
                            objKeepoutMap.Remove(oldKeepoutName)
                            DeleteKeepoutFromList(oldKeepoutName)

                            ' The new key keeps the side stored under the old name. Selecting it
                            ' in cboBoardSide then pushes it through that combo's handler.
                            objKeepoutMap.Add(CurrentKeepoutName, valBoardSide)
                            AddKeepoutToList(valBoardSide, CurrentKeepoutName)
                            cboBoardSide.SelectedIndex = valBoardSide
                        Else
                            ' With no side stored under the old name, the side is requested from
                            ' outside by component name. BoardSide keeps 0 unless a handler
                            ' changes it.
                            RaiseEvent GetBoardSideofCurrKeepout(atFeatures.SelectedNodes(0).Cells(0).Text, BoardSide)

                            ' Add throws if CurrentKeepoutName is already a key; the surrounding
                            ' checks cover only the old name.
                            objKeepoutMap.Add(CurrentKeepoutName, BoardSide)

                            AddKeepoutToList(BoardSide, CurrentKeepoutName)
                            cboBoardSide.SelectedIndex = BoardSide
                        End If
                    End If

                Else
                    ' Keepout types outside the list above have no board side, so the control is
                    ' hidden and any side stored under the old name is dropped.
                    lblBoardSide.Visible = False
                    cboBoardSide.Visible = False

                    ' Reset after removal so the step at the end of this handler does not look the
                    ' old name up again.
                    If Not oldKeepoutName.Length = 0 Then
                        If objKeepoutMap.ContainsKey(oldKeepoutName) Then
                            objKeepoutMap.Remove(oldKeepoutName)
                            DeleteKeepoutFromList(oldKeepoutName)
                        End If
                        oldKeepoutName = ""
                    End If

                End If
                ' The name is rebuilt for the final lookup. For a node that had no keepout type,
                ' the key here is the bare type name, not the prefixed text written to the cell.
                KeepoutTypeName = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(newKeepoutType)
                If CurrentKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.None Then
                    CurrentKeepoutName = KeepoutTypeName
                Else
                    CurrentKeepoutName = Replace(CurrentKeepoutName, CurrentKeepoutTypeName, KeepoutTypeName)
                End If

                ' Applies only when the node already had a keepout type and that name was not
                ' cleared above.
                If Not oldKeepoutName.Length = 0 Then
                    If objKeepoutMap.ContainsKey(oldKeepoutName) Then
                        ' Setting -1 first makes the next assignment raise SelectedIndexChanged
                        ' even when the stored index equals the current one. This re-runs
                        ' cboBoardSide's handler and refreshes the list. This path is taken when
                        ' the type did not change, for instance on the first trigger after a node
                        ' is selected.
                        cboBoardSide.SelectedIndex = -1
                        cboBoardSide.SelectedIndex = objKeepoutMap.Item(oldKeepoutName)
                        ' The stored side has been re-applied, so no new entry is created.
                        Exit Sub
                    Else
                        ' Guards against adding a duplicate key for a name the map already holds.
                        If Not objKeepoutMap.ContainsKey(CurrentKeepoutName) Then
                            ' Unlike the branch above, the side here defaults to 1, the index that
                            ' AddKeepoutToList and cboBoardSide's handler treat as top.
                            Dim BoardSide As Integer = 1
                            cboBoardSide.SelectedIndex = -1
                            RaiseEvent GetBoardSideofCurrKeepout(atFeatures.SelectedNodes(0).Cells(0).Text, BoardSide)
                            objKeepoutMap.Add(CurrentKeepoutName, BoardSide)
                            AddKeepoutToList(BoardSide, CurrentKeepoutName)
                            cboBoardSide.SelectedIndex = BoardSide
                        End If
                    End If

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Syncs the keepout controls to the single node selected on page 6. The board side controls
    ''' are shown only for the same nine side-bearing types used in cboKeepoutType's handler. The
    ''' type combo is then set to the node's type, which triggers cboKeepoutType's handler.
    ''' </summary>
    Private Sub atFeatures_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles atFeatures.SelectionChanged
        If currentPage = 6 And atFeatures.SelectedNodes.Count = 1 Then
            Dim CurrentKeepoutName As String = atFeatures.SelectedNodes(0).Cells(1).Text
            Dim CurrentKeepoutType As cwUDTDEF.clsBaseComponent.ComponentType = FeatureTypeFromName(CurrentKeepoutName)
            Dim CurrentKeepoutTypeName As String = cwOPTDEF.clsOptions.Instance.GetCADFeatureName(CurrentKeepoutType)
            ' This set must stay identical to the one in cboKeepoutType_SelectedIndexChanged, or
            ' the board side controls will flicker between the two handlers.
            If CurrentKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.ThreePointBoxCylinder Or _
                CurrentKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.CornerRectangle Or _
                CurrentKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.RefSur Or _
                CurrentKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.ThreePointRectangle Or _
                CurrentKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.VertexRectangle Or _
                CurrentKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.PlaneProfile Or _
                CurrentKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.RoundedSlot Or _
                CurrentKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.SketchPoint Or _
                CurrentKeepoutType = cwUDTDEF.clsBaseComponent.ComponentType.HoleWizard Then

                lblBoardSide.Visible = True
                cboBoardSide.Visible = True

            Else
                lblBoardSide.Visible = False
                cboBoardSide.Visible = False
            End If
            ' Clearing first forces SelectedIndexChanged to fire even if the new node has the same
            ' type as the previous one. The -1 pass itself is ignored by that handler.
            cboKeepoutType.SelectedIndex = -1
            ' Each index picks the combo entry for that type, so reordering the combo's items
            ' requires changing this table.
            Select Case CurrentKeepoutType
                Case cwUDTDEF.clsBaseComponent.ComponentType.RefSur
                    cboKeepoutType.SelectedIndex = 0
                Case cwUDTDEF.clsBaseComponent.ComponentType.ThreePointRectangle
                    cboKeepoutType.SelectedIndex = 1
                Case cwUDTDEF.clsBaseComponent.ComponentType.VertexRectangle
                    cboKeepoutType.SelectedIndex = 2
                Case cwUDTDEF.clsBaseComponent.ComponentType.PlaneProfile
                    cboKeepoutType.SelectedIndex = 3
                Case cwUDTDEF.clsBaseComponent.ComponentType.Sketch
                    cboKeepoutType.SelectedIndex = 4
                Case cwUDTDEF.clsBaseComponent.ComponentType.ThreePointBoxCylinder
                    cboKeepoutType.SelectedIndex = 5
                Case cwUDTDEF.clsBaseComponent.ComponentType.CornerRectangle
                    cboKeepoutType.SelectedIndex = 6
                Case cwUDTDEF.clsBaseComponent.ComponentType.HoleWizard
                    cboKeepoutType.SelectedIndex = 7
                Case cwUDTDEF.clsBaseComponent.ComponentType.Polygon
                    cboKeepoutType.SelectedIndex = 8
                Case cwUDTDEF.clsBaseComponent.ComponentType.RoundedSlot
                    cboKeepoutType.SelectedIndex = 9
                Case cwUDTDEF.clsBaseComponent.ComponentType.Slot
                    cboKeepoutType.SelectedIndex = 10
                Case cwUDTDEF.clsBaseComponent.ComponentType.SketchPoint
                    cboKeepoutType.SelectedIndex = 11
                Case Else
                    ' Types without an entry, including None, fall back to index 2, the
                    ' VertexRectangle entry. A non-keepout node is therefore offered as a
                    ' VertexRectangle keepout.
                    cboKeepoutType.SelectedIndex = 2
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Records or updates the board side of a keepout in ObjModifiedKeepoutsList. Entries are
    ''' matched by exact keepout name, so the list holds at most one entry per name added here.
    ''' Index 1 means top; any other index, including 0, sets OnTop False.
    ''' </summary>
    Private Sub AddKeepoutToList(ByVal currentIndex As Integer, ByVal currentKeepoutName As String)
        Dim modifiedKeepoutInfo As New cwUDTDEF.clsModifedKeepoutInfo
        Dim match As Boolean = False
        ' Converts the index to its localized side text; indices outside 1 to 5 give an empty
        ' string.
        Dim KeepoutSide As String = GetStringFromCurrentIndex(currentIndex)
        modifiedKeepoutInfo.KeepoutName = currentKeepoutName
        modifiedKeepoutInfo.OnTop = False
        modifiedKeepoutInfo.BoardSide = KeepoutSide
        If currentIndex = 1 Then
            modifiedKeepoutInfo.OnTop = True
        End If

        ' An existing entry is updated in place, and the object built above is then discarded.
        For ixkeepout As Integer = 0 To ObjModifiedKeepoutsList.listModifedKeepouts.Count - 1
            If ObjModifiedKeepoutsList.listModifedKeepouts(ixkeepout).KeepoutName = currentKeepoutName Then
                'replace the parameter
                ObjModifiedKeepoutsList.listModifedKeepouts(ixkeepout).BoardSide = KeepoutSide
                If currentIndex = 1 Then
                    ObjModifiedKeepoutsList.listModifedKeepouts(ixkeepout).OnTop = True
                Else
                    'the keepout for the bottom has to be offset to a positive value
                    ObjModifiedKeepoutsList.listModifedKeepouts(ixkeepout).OnTop = False
                End If
                match = True
                Exit For
            End If
        Next

        ' Only a name not already in the list is appended.
        If match = False Then ObjModifiedKeepoutsList.listModifedKeepouts.Add(modifiedKeepoutInfo)

    End Sub
    ''' <summary>
    ''' Removes the first list entry with the given name. Exit For is required because removal
    ''' shifts later items down, while the loop bound was fixed before the loop started.
    ''' </summary>
    Private Sub DeleteKeepoutFromList(ByVal oldKeepoutName As String)
        For ixkeepout As Integer = 0 To ObjModifiedKeepoutsList.listModifedKeepouts.Count - 1
            If ObjModifiedKeepoutsList.listModifedKeepouts(ixkeepout).KeepoutName = oldKeepoutName Then
                ObjModifiedKeepoutsList.RemoveKeepout(ixkeepout)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores the side picked in cboBoardSide for the selected keepout in both objKeepoutMap and
    ''' the matching list entry. It then raises FillModifiedKeepoutList with the whole list. Names
    ''' absent from the map or list are not added here; cboKeepoutType's handler must have created
    ''' them.
    ''' </summary>
    Private Sub cboBoardSide_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBoardSide.SelectedIndexChanged
        If currentPage = 6 And atFeatures.SelectedNodes.Count = 1 Then

            Dim bdSide As Boolean = False
            Dim CurrentKeepoutName As String = atFeatures.SelectedNodes(0).Cells(1).Text
            Dim sideIndex = cboBoardSide.SelectedIndex
            Dim TypeofModif As Boolean = False
            Dim BoardSide As String = ""
            ' -1 is set deliberately by the other handlers before re-selecting a side, so it must
            ' not be stored.
            If sideIndex = -1 Then
                'do nothing
                Exit Sub
            Else
                BoardSide = GetStringFromCurrentIndex(sideIndex)
                ' Only an existing key is updated, so the map never gains a keepout that has no
                ' type.
                If objKeepoutMap.ContainsKey(CurrentKeepoutName) Then
                    objKeepoutMap.Item(CurrentKeepoutName) = sideIndex
                End If

                ' Only the first entry with this name is updated; AddKeepoutToList keeps names
                ' unique, so that entry is the only one.
                For ixkeepout As Integer = 0 To ObjModifiedKeepoutsList.listModifedKeepouts.Count - 1
                    'if the keepout bottom values are changed to 0 will not be applied in code, so onlythe top side will be modified
                    If ObjModifiedKeepoutsList.listModifedKeepouts(ixkeepout).KeepoutName = CurrentKeepoutName Then
                        ObjModifiedKeepoutsList.listModifedKeepouts(ixkeepout).BoardSide = BoardSide
                        If sideIndex = 1 Then
                            ObjModifiedKeepoutsList.listModifedKeepouts(ixkeepout).OnTop = True
                        Else
                            'the keepout for the bottom has to be offset to a positive value
                            ObjModifiedKeepoutsList.listModifedKeepouts(ixkeepout).OnTop = False
                        End If

                        Exit For
                    End If

                Next
                ' Raised even when no list entry matched, so listeners receive the list on every
                ' real side change.
                RaiseEvent FillModifiedKeepoutList(ObjModifiedKeepoutsList)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a board side index into localized text from the language table. Indices 1 to 5 each
    ''' map to a fixed string entry, and any other index, including 0, gives an empty string. The
    ''' argument is ByRef but is never changed.
    ''' </summary>
    Private Function GetStringFromCurrentIndex(ByRef curIndex As Integer) As String
        Dim BoardSide As String = Nothing
        Select Case curIndex
            Case 1
                BoardSide = cwLanguage.clsLanguage.langStr(409)
            Case 2
                BoardSide = cwLanguage.clsLanguage.langStr(412)
            Case 3
                BoardSide = cwLanguage.clsLanguage.langStr(441)
            Case 4
                BoardSide = cwLanguage.clsLanguage.langStr(440)
            Case 5
                BoardSide = cwLanguage.clsLanguage.langStr(442)
            Case Else
                BoardSide = ""
        End Select
        Return BoardSide
    End Function

End Class
