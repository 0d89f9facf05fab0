' Handles the model-type and alignment steps of the export wizard for the active SolidWorks
' document held in objSWModel, which every routine here reads, so it must be set before they run.
' Radio-button handlers record the chosen model type and enable Next, while file-level custom
' properties CW_Board and CW_Orientation carry board status and alignment on the document. A
' selected planar face is turned into an alignment code through ComponentOrientationFromFace,
' which maps unit points with ModeltoGlobalCoords2 and sets the shared ReverseOrientation,
' currentModelAlignment and objBoardComponent fields. The remaining routines walk the assembly
' tree depth-first to find CircuitWorks features.
Imports System.Runtime.InteropServices
Imports DevComponents.DotNetBar
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports cwUDTDEF
Imports cwLanguage

Partial Class ctlExportWizard
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' None of these handlers test Checked, so they also run when their button is unchecked;
    ''' currentModelType ends up holding the value from whichever of them ran last.
    ''' </summary>
    Private Sub rdBoard_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdBoard.CheckedChanged
        currentModelType = clsBaseComponent.ComponentType.Board
        NextButtonEnabled(True)
    End Sub

    Private Sub rdElectrical_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdElectrical.CheckedChanged
        currentModelType = clsBaseComponent.ComponentType.Electrical
        NextButtonEnabled(True)
    End Sub

    Private Sub rdMechanical_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdMechanical.CheckedChanged
        currentModelType = clsBaseComponent.ComponentType.Mechanical
        NextButtonEnabled(True)
    End Sub


    ''' <summary>
    ''' Deleting CW_Board at file level (empty configuration name) is how the document stops being a
    ''' board; the save flag is then raised unless the file is read-only on disk.
    ''' </summary>
    Private Sub MarkAsElectricalComponent()
        If objSWModel Is Nothing Then
            Exit Sub
        End If

        objSWModel.DeleteCustomInfo2("", "CW_Board")
        SetSaveFlag(objSWModel)
    End Sub

    ''' <summary>
    ''' Returns True only for the exact text "Yes"; any other value, or an exception from the
    ''' property read, leaves the function result at its default False.
    ''' </summary>
    Private Function IsBoardComponent() As Boolean
        Dim boardStatus As String

        If objSWModel Is Nothing Then
            Return False
        End If

        Try
            boardStatus = objSWModel.CustomInfo2("", "CW_Board")
            If boardStatus = "Yes" Then
                IsBoardComponent = True
            Else
                IsBoardComponent = False
            End If
        Catch
        End Try
    End Function

    ''' <summary>
    ''' The read-only test looks at objSWModel's file, not at objModelDocIn, so the two must be the
    ''' same document for the check to be meaningful.
    ''' </summary>
    Private Sub SetSaveFlag(ByRef objModelDocIn As ModelDoc2)
        If IsReadOnly() = True Then
            'do nothing
        Else
            objModelDocIn.SetSaveFlag()
        End If
    End Sub

    ''' <summary>
    ''' If the path is Nothing or its attributes can't be read, the exception is swallowed and False
    ''' is returned, so callers treat the document as writable.
    ''' </summary>
    Private Function IsReadOnly() As Boolean
        Dim filePathName As String
        filePathName = objSWModel.GetPathName()
        Try
            If Not filePathName Is Nothing Then
                Dim attribute As IO.FileAttributes = IO.File.GetAttributes(filePathName)
                Return ((attribute And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly)
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns NoAlignment when the property is blank, or when CByte throws because the text isn't
    ''' a whole number from 0 to 255; with no model loaded it falls through and returns the Byte
    ''' default 0.
    ''' </summary>
    Private Function GetCurrentAssyAlignment() As Byte
        Dim alignmentString As String = ""
        Try
            If Not objSWModel Is Nothing Then
                alignmentString = objSWModel.CustomInfo2("", "CW_Orientation")
                If alignmentString = "" Then
                    Return clsComponent.ComponentAlignment.NoAlignment
                Else
                    Return CByte(alignmentString)
                End If
            End If
        Catch ex As Exception
            Return clsComponent.ComponentAlignment.NoAlignment
        End Try
    End Function

    ''' <summary>
    ''' Only the first selected object (index 1) is examined; anything but a face returns False and
    ''' leaves the stored alignment untouched. Use6Axis is False here, so a success always yields a
    ''' code from 1 to 3.
    ''' </summary>
    Private Function GetSelectedFaceOrientation() As Boolean
        Dim retValue As Boolean
        Dim swSelMgr As SelectionMgr
        Dim objSel As Object
        Dim objFace As Face2
        Dim objBox As Object
        Dim newAlignment As Byte


        objSel = Nothing
        swSelMgr = CType(objSWModel.SelectionManager, SelectionMgr)

        If swSelMgr.GetSelectedObjectCount2(0) <> 0 Then
            objSel = swSelMgr.GetSelectedObject(1)
        End If

        'get the object type

        If TypeOf objSel Is Face2 Then
            objFace = CType(objSel, Face2)
            objBox = objFace.GetBox()
            ' In a part document the selection has no owning component, so this is Nothing and
            ' ComponentOrientationFromFace returns just the face axis code.
            objBoardComponent = swSelMgr.GetSelectedObjectsComponent3(1, 0)
            retValue = ComponentOrientationFromFace(newAlignment, objBoardComponent, objFace, False)
            If retValue = True Then
                currentModelAlignment = newAlignment
                SetCurrentAssyAlignment(objSWModel, newAlignment)
            End If
            Return retValue
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Classifies the face normal in component space, then finds which global plane the face lies
    ''' in by mapping the component origin and X, Y, Z unit points to global coordinates. faceAxis
    ''' is 1, 2 or 3 for a normal along Z, Y or X, and ReverseOrientation records a negative normal.
    ''' An oblique normal returns False at once and leaves retOrientation unchanged.
    ''' </summary>
    Private Function ComponentOrientationFromFace(ByRef retOrientation As Byte, ByRef objComponent As Component2, ByRef objFace As Face2, Use6Axis As Boolean) As Boolean
        ' Point 1 is the component origin and points 2, 3 and 4 are the unit points on its X, Y
        ' and Z axes; ModeltoGlobalCoords2 overwrites them in place.
        Dim tX1 As Double = 0
        Dim tY1 As Double = 0
        Dim tZ1 As Double = 0
        Dim tX2 As Double = 1
        Dim tY2 As Double = 0
        Dim tZ2 As Double = 0
        Dim tX3 As Double = 0
        Dim tY3 As Double = 1
        Dim tZ3 As Double = 0
        Dim tX4 As Double = 0
        Dim tY4 As Double = 0
        Dim tZ4 As Double = 1
        Dim boardAlignment As Byte
        Dim faceAxis As Byte

        If Not objFace Is Nothing Then
            ' Rounding to 4 places lets a normal like (1E-9, 0, 1) still count as axis-aligned;
            ' the same tolerance is used on all three branches.
            If Math.Round(objFace.Normal(1), 4) = 0 And Math.Round(objFace.Normal(2), 4) = 0 Then
                faceAxis = 3
                If objFace.Normal(0) < 0 Then
                    ReverseOrientation = True
                Else
                    ReverseOrientation = False
                End If
            ElseIf Math.Round(objFace.Normal(0), 4) = 0 And Math.Round(objFace.Normal(2), 4) = 0 Then
                faceAxis = 2
                If objFace.Normal(1) < 0 Then
                    ReverseOrientation = True
                Else
                    ReverseOrientation = False
                End If
            ElseIf Math.Round(objFace.Normal(0), 4) = 0 And Math.Round(objFace.Normal(1), 4) = 0 Then
                faceAxis = 1
                If objFace.Normal(2) < 0 Then
                    ReverseOrientation = True
                Else
                    ReverseOrientation = False
                End If
            Else
                faceAxis = 0
                Return False
            End If
        End If

        If objComponent Is Nothing Then
            retOrientation = faceAxis
            If faceAxis = 0 Then
                Return False
            Else
                Return True
            End If
        Else
            ModeltoGlobalCoords2(objComponent, tX1, tY1, tZ1, False)
            ModeltoGlobalCoords2(objComponent, tX2, tY2, tZ2, False)
            ModeltoGlobalCoords2(objComponent, tX3, tY3, tZ3, False)
            ModeltoGlobalCoords2(objComponent, tX4, tY4, tZ4, False)

            ' Transformed coordinates carry floating-point noise, so rounding to 6 places is
            ' needed for the exact equality tests below to match.
            tX1 = Math.Round(tX1, 6)
            tY1 = Math.Round(tY1, 6)
            tZ1 = Math.Round(tZ1, 6)
            tX2 = Math.Round(tX2, 6)
            tY2 = Math.Round(tY2, 6)
            tZ2 = Math.Round(tZ2, 6)
            tX3 = Math.Round(tX3, 6)
            tY3 = Math.Round(tY3, 6)
            tZ3 = Math.Round(tZ3, 6)
            tX4 = Math.Round(tX4, 6)
            tY4 = Math.Round(tY4, 6)
            tZ4 = Math.Round(tZ4, 6)

            ' With the normal along component Z the face plane holds points 1, 2 and 3; the global
            ' coordinate they share names the plane (1, 2, 3 for Z, Y, X). In 6-axis mode point
            ' 4's sign picks the flipped code 4, 5 or 6. Example: identity transform gives points
            ' (0,0,0), (1000,0,0), (0,1000,0), (0,0,1000), so the Z values match and tZ4 = 1000 >
            ' 0, giving 1; a 180-degree turn about X with no translation gives tZ4 = -1000 and
            ' code 4.
            If faceAxis = 1 Then
                If tZ1 = tZ2 And tZ1 = tZ3 Then
                    If tZ4 > 0 Or Use6Axis = False Then
                        boardAlignment = 1
                    Else
                        boardAlignment = 4
                    End If
                ElseIf tY1 = tY2 And tY1 = tY3 Then
                    If tY4 > 0 Or Use6Axis = False Then
                        boardAlignment = 2
                    Else
                        boardAlignment = 5
                    End If
                ElseIf tX1 = tX2 And tX1 = tX3 Then
                    If tX4 > 0 Or Use6Axis = False Then
                        boardAlignment = 3
                    Else
                        boardAlignment = 6
                    End If
                End If

            ElseIf faceAxis = 2 Then
                ' Normal along component Y, so the face plane holds points 1, 2 and 4, and point 3
                ' (the Y unit point) supplies the sign.
                If tZ1 = tZ2 And tZ1 = tZ4 Then
                    If tZ3 > 0 Or Use6Axis = False Then
                        boardAlignment = 1
                    Else
                        boardAlignment = 4
                    End If
                ElseIf tY1 = tY2 And tY1 = tY4 Then
                    If tY3 > 0 Or Use6Axis = False Then
                        boardAlignment = 2
                    Else
                        boardAlignment = 5
                    End If
                ElseIf tX1 = tX2 And tX1 = tX4 Then
                    If tX3 > 0 Or Use6Axis = False Then
                        boardAlignment = 3
                    Else
                        boardAlignment = 6
                    End If
                End If

            Else
                ' Normal along component X, so the face plane holds points 1, 3 and 4, and point 2
                ' supplies the sign.
                If tZ1 = tZ3 And tZ1 = tZ4 Then
                    If tZ2 > 0 Or Use6Axis = False Then
                        boardAlignment = 1
                    Else
                        boardAlignment = 4
                    End If
                ElseIf tY1 = tY3 And tY1 = tY4 Then
                    If tY2 > 0 Or Use6Axis = False Then
                        boardAlignment = 2
                    Else
                        boardAlignment = 5
                    End If
                ElseIf tX1 = tX3 And tX1 = tX4 Then
                    If tX2 > 0 Or Use6Axis = False Then
                        boardAlignment = 3
                    Else
                        boardAlignment = 6
                    End If
                End If
            End If
            ' A component rotated off the principal axes matches no branch, so boardAlignment stays 0 and the
            ' call reports failure.
            retOrientation = boardAlignment

            If boardAlignment = 0 Then
                Return False
            Else
                Return True
            End If
        End If
    End Function


    ''' <summary>
    ''' Converts a point in place from component space to assembly space via the component's
    ''' Transform2 and scales by 1000, turning the API's metres into millimetres; outside an
    ''' assembly it only scales. With InCWCoords the axes are remapped by currentModelAlignment,
    ''' which must already be set. Example: (0.001, 0.002, 0.003) m under alignment 2 becomes (1,
    ''' -3, 2); under 3 or any other value it becomes (-3, 2, 1).
    ''' </summary>
    Private Sub ModeltoGlobalCoords2(ByRef objComponent As Component2, ByRef XVal As Double, ByRef YVal As Double, ByRef ZVal As Double, Optional InCWCoords As Boolean = False)
        Dim swMathUtility As MathUtility
        Dim mathTransformation As MathTransform
        Dim swMathPoint As MathPoint
        Dim pointData(2) As Double
        Dim vPoint As Object
        Dim XOut As Double, YOut As Double, ZOut As Double

        ' The document type is tested, not objComponent, so objComponent is dereferenced only in
        ' the assembly branch and may be Nothing for parts.
        If (objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY) Then
            swMathUtility = objSWApp.GetMathUtility()
            mathTransformation = objComponent.Transform2

            pointData(0) = XVal
            pointData(1) = YVal
            pointData(2) = ZVal

            ' The array is passed as Object so the interop layer hands CreatePoint a variant array
            ' of doubles.
            vPoint = pointData
            swMathPoint = swMathUtility.CreatePoint(vPoint)
            swMathPoint = swMathPoint.MultiplyTransform(mathTransformation)

            If InCWCoords = True Then
                Select Case currentModelAlignment
                    Case 1
                        XOut = swMathPoint.ArrayData(0) * 1000
                        YOut = swMathPoint.ArrayData(1) * 1000
                        ZOut = swMathPoint.ArrayData(2) * 1000
                    Case 2
                        XOut = swMathPoint.ArrayData(0) * 1000
                        YOut = -(swMathPoint.ArrayData(2) * 1000)
                        ZOut = swMathPoint.ArrayData(1) * 1000
                    Case Else
                        XOut = -(swMathPoint.ArrayData(2) * 1000)
                        YOut = swMathPoint.ArrayData(1) * 1000
                        ZOut = swMathPoint.ArrayData(0) * 1000
                End Select
            Else
                XOut = swMathPoint.ArrayData(0) * 1000
                YOut = swMathPoint.ArrayData(1) * 1000
                ZOut = swMathPoint.ArrayData(2) * 1000
            End If
        Else
            XOut = XVal * 1000
            YOut = YVal * 1000
            ZOut = ZVal * 1000
        End If

        XVal = XOut
        YVal = YOut
        ZVal = ZOut
    End Sub

    Private Sub rdCreateCWX_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdCreateCWX.CheckedChanged
        ' Acts only when the button becomes checked; the localized message is shown modally before
        ' the command runs.
        If rdCreateCWX.Checked = True Then
            MessageBoxEx.Show(clsLanguage.langStr(1900), "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            objSWModel.Extension.RunCommand(154, "")
        End If
    End Sub

    ''' <summary>
    ''' Assemblies are searched through the active configuration's component tree from its root
    ''' component; parts and other documents are searched directly.
    ''' </summary>
    Private Function FindCircuitWorksFeaturesInComponent(objSWModelIn As ModelDoc2, geometryTypeToFind As clsBaseComponent.ComponentType, findCWX As Boolean, addToList As Boolean) As Boolean
        Dim swRootComponent As Component2

        If objSWModelIn.GetType = swDocumentTypes_e.swDocASSEMBLY Then
            swRootComponent = CType(objSWModelIn.GetActiveConfiguration(), Configuration).GetRootComponent()
            Return TraverseAssembly(swRootComponent, geometryTypeToFind, findCWX, addToList)
        Else
            Return FindFeaturesInModelDoc2(objSWModelIn, geometryTypeToFind, findCWX, addToList)
        End If
    End Function

    ''' <summary>
    ''' Depth-first search that returns True at the first component whose part document reports a
    ''' match; if nothing matches, or a component has no children, the Boolean result is False.
    ''' </summary>
    Private Function TraverseAssembly(ByVal swComp As Component2, geometryTypeToFind As clsBaseComponent.ComponentType, findCWX As Boolean, addToList As Boolean) As Boolean
        Dim vChildComponents As Object
        Dim swChildComp As Component2
        Dim swChildModel As ModelDoc2

        swChildComp = Nothing
        swChildModel = Nothing

        vChildComponents = swComp.GetChildren()

        If vChildComponents Is Nothing Then
            Return Nothing
        End If


        Dim status As Boolean


        ' Iterating from 1 to UBound + 1 and indexing with i - 1 visits every element from 0 to
        ' UBound.
        For i = 1 To UBound(vChildComponents) + 1
            swChildComp = vChildComponents(i - 1)
            swChildModel = swChildComp.GetModelDoc2()

            ' Components with no loaded model (for example suppressed or lightweight ones),
            ' non-part documents and view-only parts are not searched themselves, but the
            ' recursion below still descends into their children.
            If Not swChildModel Is Nothing AndAlso (swChildModel.GetType = swDocumentTypes_e.swDocPART And swChildModel.IsOpenedViewOnly = False) Then
                status = FindFeaturesInModelDoc2(swChildModel, geometryTypeToFind, findCWX, addToList)
                If status = True Then
                    Return True
                End If
            End If
            status = TraverseAssembly(swChildComp, geometryTypeToFind, findCWX, addToList)
            If status = True Then
                Return True
            End If
        Next
    End Function

End Class
