' Drives the active SolidWorks document for viewing and note work: zooming to fit or to a named
' component, clearing the selection, placing text notes at component bounding-box centres or at
' positions from clsNote objects, and deleting notes. The methods share class-level state with the
' rest of the partial class: objSWModel and objSWAssy are reassigned from the active document on
' each call, LastZoom and LastZoomSelectOnly remember the previous zoom, AssyAlignment is
' refreshed from GetCurrentAssyAlignment before use, and lCancelledScan, exposed through
' CancelledScan, lets a caller stop the annotation loop. Positions are handled in millimetres here
' and divided by 1000 for the API, which works in metres. Errors are caught inside each method and
' reported through its return value; ClearComponentSelection ignores them.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports cwLanguage.clsLanguage
Imports cwUDTDEF
Imports cwOPTDEF

Partial Public Class clsSWFunc

    Public Function ZoomToSelection() As Boolean
        Dim returnVal As Boolean

        Try
            ' With no open document, ActiveDoc is Nothing and the next call throws, so the method
            ' returns False.
            objSWModel = objSWApp.ActiveDoc
            objSWModel.ViewZoomToSelection()
            returnVal = True
        Catch
            returnVal = False
        End Try

        Return returnVal

    End Function

    Public Function ZoomExtents() As Boolean
        Dim returnVal As Boolean

        Try
            objSWModel = objSWApp.ActiveDoc
            objSWModel.ViewZoomtofit2()
            returnVal = True
        Catch
            returnVal = False
        End Try

        Return returnVal

    End Function

    ''' <summary>
    ''' Passing True clears every selection in the active document. A missing document is checked,
    ''' and any other error is ignored.
    ''' </summary>
    Public Sub ClearComponentSelection()

        Try
            Dim objModel As ModelDoc2 = objSWApp.ActiveDoc
            If Not objModel Is Nothing Then
                objModel.ClearSelection2(True)
            End If
        Catch
        End Try

    End Sub

    Public Function ZoomByName(NameIn As String, OnTop As Boolean, SelectOnly As Boolean) As Boolean
        Dim returnVal As Boolean
        Dim objModel As ModelDoc2

        Try
            objModel = objSWApp.ActiveDoc : objSWModel = objModel
            ' The selection ID is the component name, then "@", then the document title run
            ' through StripSuffix with "." as its delimiter.
            NameIn = NameIn & "@" & StripSuffix(objModel.GetTitle(), ".", "")
            ' A failed selection returns False at once; Finally still runs and releases objModel.
            If Not objModel.Extension.SelectByID2(NameIn, "COMPONENT", 0, 0, 0, False, 0, Nothing, 0) Then Return False
            ' With SelectOnly the component stays selected and the view is not touched, and
            ' LastZoomSelectOnly keeps its old value.
            If Not SelectOnly Then
                AssyAlignment = GetCurrentAssyAlignment()
                If AssyAlignment > 0 Then
                    ' LastZoom 1 means the last zoom went to the front and 2 to the back. If the
                    ' requested side matches the last one, re-orienting is skipped only when
                    ' LastZoomSelectOnly is True. Any other value, such as an initial 0, always
                    ' re-orients.
                    Select Case LastZoom
                        Case 1
                            If OnTop Then
                                If Not LastZoomSelectOnly Then
                                    ZoomToFront()
                                End If
                                LastZoom = 1
                            Else
                                ZoomToBack()
                                LastZoom = 2
                            End If
                        Case 2
                            If OnTop Then
                                ZoomToFront()
                                LastZoom = 1
                            Else
                                If Not LastZoomSelectOnly Then
                                    ZoomToBack()
                                End If
                                LastZoom = 2
                            End If
                        Case Else
                            If OnTop Then
                                ZoomToFront()
                                LastZoom = 1
                            Else
                                ZoomToBack()
                                LastZoom = 2
                            End If
                    End Select
                    ' The zoom comes after the orientation change, so the selection is framed in
                    ' the new view.
                    objModel.ViewZoomToSelection()
                    LastZoomSelectOnly = SelectOnly
                Else
                    ' An alignment of zero or less is treated as unusable. The jump skips the True
                    ' assignment, so the method returns False.
                    returnVal = False
                    GoTo Exit_Function
                End If
            End If

            returnVal = True
Exit_Function:
        Catch
            returnVal = False
        Finally
            objModel = Nothing
        End Try

        Return returnVal

    End Function

    ''' <summary>
    ''' Returns 0 on success, 1 when the assembly alignment is not positive, and 2 on an exception,
    ''' with ErrorString then set to a component name. A document that is not an assembly adds
    ''' nothing and returns 0.
    ''' </summary>
    Public Function AddAssyAnnotations(Anno1 As Integer, Anno2 As Integer, Delimiter As Integer, AddLeaders As Boolean, OnTop As Boolean, ByRef ErrorString As String) As Byte
        Dim returnVal As Byte
        Dim i As Integer
        Dim vChildComp As Object
        Dim swChildComp As Component2 = Nothing
        Dim vBox As Object
        Dim XMin As Double
        Dim XMax As Double
        Dim YMin As Double
        Dim YMax As Double
        Dim ZMin As Double
        Dim ZMax As Double
        Dim XPos As Double
        Dim YPos As Double
        Dim ZPos As Double
        Dim sSource As String = ""
        Dim sBuffer As String = ""
        Dim sConfig As String = ""
        Dim lNumComps As Integer = 0
        Dim TextToDisplay As String = ""

        Try
            objSWModel = objSWApp.ActiveDoc
            If (objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY) Then
                ' Lightweight components are resolved first, so each child's box and attributes
                ' can be read.
                objSWModel.ResolveAllLightWeightComponents(False)
                Dim bOnRight As Boolean
                Dim lPercentDone As Integer
                Dim swProgBar As UserProgressBar = Nothing
                objSWApp.GetUserProgressBar(swProgBar)

                ' The progress bar runs from 0 to 100 and takes its caption from langStr.
                swProgBar.Start(0, 100, langStr(1096))

                AssyAlignment = GetCurrentAssyAlignment()
                If AssyAlignment > 0 Then
                    ' Only the direct children of the root component are visited. Parts inside
                    ' subassemblies are not annotated one by one.
                    vChildComp = DirectCast(DirectCast(objSWModel.GetActiveConfiguration(), Configuration).GetRootComponent(), SolidWorks.Interop.sldworks.IComponent2).GetChildren
                    ' UBound is zero-based, so adding 1 gives the count; the loop runs from 1 and
                    ' indexes with i - 1.
                    lNumComps = UBound(vChildComp) + 1
                    For i = 1 To lNumComps
                        ' The flag is checked before each component and reset when it fires, so
                        ' the next scan starts uncancelled. After Exit For the progress bar is
                        ' still ended and the model rebuilt.
                        If lCancelledScan Then
                            lCancelledScan = False
                            Exit For
                        End If
                        swChildComp = vChildComp(i - 1)
                        ' The box holds minimum X, Y, Z and then maximum X, Y, Z in metres, and is
                        ' scaled to millimetres. Components with no box get no note but still
                        ' count towards progress.
                        vBox = swChildComp.GetBox(False, False)
                        If (vBox IsNot Nothing AndAlso vBox IsNot DBNull.Value) Then
                            XMin = vBox(0) * 1000
                            XMax = vBox(3) * 1000
                            YMin = vBox(1) * 1000
                            YMax = vBox(4) * 1000
                            ZMin = vBox(2) * 1000
                            ZMax = vBox(5) * 1000
                            ' Each centre coordinate is the midpoint of its box range; for
                            ' example, XMin 10 and XMax 50 give XPos 30.
                            XPos = (XMax - XMin) / 2 + XMin
                            YPos = (YMax - YMin) / 2 + YMin
                            ZPos = (ZMax - ZMin) / 2 + ZMin
                            GetComponentAttribute(swChildComp, sSource, sBuffer, sConfig, "")
                            ' Anno1 picks the first text: 0 sConfig, 1 sSource, 2 sBuffer.
                            Select Case Anno1
                                Case 0
                                    TextToDisplay = sConfig
                                Case 1
                                    TextToDisplay = sSource
                                Case 2
                                    TextToDisplay = sBuffer
                            End Select
                            ' Anno2 is shifted by one from Anno1: 0 adds nothing, 1 sConfig, 2
                            ' sSource, 3 sBuffer. Delimiters 3 and 4 also close their bracket
                            ' after the second text, and 6 is a line feed. For example, Anno1 1,
                            ' Anno2 1 and Delimiter 3 give "source(config)".
                            If Anno2 > 0 Then
                                Select Case Delimiter
                                    Case 0
                                        TextToDisplay &= " "
                                    Case 1
                                        TextToDisplay &= "-"
                                    Case 2
                                        TextToDisplay &= "_"
                                    Case 3
                                        TextToDisplay &= "("
                                    Case 4
                                        TextToDisplay &= "["
                                    Case 5
                                        TextToDisplay &= ", "
                                    Case 6
                                        TextToDisplay &= vbLf
                                End Select
                                Select Case Anno2
                                    Case 1
                                        TextToDisplay &= sConfig
                                    Case 2
                                        TextToDisplay &= sSource
                                    Case 3
                                        TextToDisplay &= sBuffer
                                End Select
                                Select Case Delimiter
                                    Case 3
                                        TextToDisplay &= ")"
                                    Case 4
                                        TextToDisplay &= "]"
                                End Select
                            End If
                            ' The alignment picks the axis that decides the side: 2 uses Y, 3 uses
                            ' X, and any other value uses Z. A centre coordinate above zero counts
                            ' as the right side; exactly zero does not.
                            Select Case AssyAlignment
                                Case 2
                                    If YPos > 0 Then
                                        bOnRight = True
                                    Else
                                        bOnRight = False
                                    End If
                                Case 3
                                    If XPos > 0 Then
                                        bOnRight = True
                                    Else
                                        bOnRight = False
                                    End If
                                Case Else
                                    If ZPos > 0 Then
                                        bOnRight = True
                                    Else
                                        bOnRight = False
                                    End If
                            End Select
                            ' Text made only of a delimiter means both parts were empty, for
                            ' example "()" from Delimiter 3, and gets no note.
                            If Not (TextToDisplay = "" Or TextToDisplay = "-" Or TextToDisplay = "_" Or TextToDisplay = "()" Or TextToDisplay = "[]" Or TextToDisplay = " " Or TextToDisplay = ", " Or TextToDisplay = vbLf) Then
                                ' Each call annotates one side only: OnTop takes components on the
                                ' positive side, otherwise the rest.
                                If bOnRight Then
                                    If OnTop Then
                                        AddAnnotation(XPos, YPos, ZPos, TextToDisplay, AddLeaders)
                                    End If
                                Else
                                    If Not OnTop Then
                                        AddAnnotation(XPos, YPos, ZPos, TextToDisplay, AddLeaders)
                                    End If
                                End If
                            End If
                        End If
                        ' For example, component 3 of 8 gives CInt(37.5), which is 38.
                        lPercentDone = CInt(i / lNumComps * 100)
                        swProgBar.UpdateProgress(lPercentDone)
                    Next i

                    swProgBar.End()

                    ' The rebuild runs once, after all notes are added.
                    objSWModel.EditRebuild3()
                    returnVal = 0
                Else
                    returnVal = 1
                End If

            End If
        Catch ex As Exception
            ' swChildComp holds the component assigned most recently, so ErrorString names the one
            ' being processed, or left empty if none was reached.
            If swChildComp IsNot Nothing Then
                ErrorString = swChildComp.Name
            End If
            returnVal = 2
        Finally
            ' objSWModel is cleared here, so other methods must not rely on it after this call.
            objSWModel = Nothing
        End Try

        Return returnVal

    End Function

    ''' <summary>
    ''' Takes a position in millimetres and converts it to metres for SetPosition. If InsertNote
    ''' returns Nothing, nothing is placed but the result is still True.
    ''' </summary>
    Public Function AddAnnotation(XPos As Double, YPos As Double, ZPos As Double, TextIn As String, AddLeader As Boolean) As Boolean
        Dim returnVal As Boolean
        Dim swNote As SolidWorks.Interop.sldworks.Note
        Dim swAnno As Annotation

        Try
            objSWAssy = objSWApp.ActiveDoc
            swNote = objSWAssy.InsertNote(TextIn)
            If Not swNote Is Nothing Then
                swNote.SetTextJustification(swTextJustification_e.swTextJustificationCenter)
                swAnno = swNote.GetAnnotation()
                If AddLeader Then
                    ' A bent leader or no leader is chosen; the other SetLeader3 arguments are the
                    ' same in both branches.
                    swAnno.SetLeader3(swLeaderStyle_e.swBENT, swLeaderSide_e.swLS_SMART, True, False, False, False)
                Else
                    swAnno.SetLeader3(swLeaderStyle_e.swNO_LEADER, swLeaderSide_e.swLS_SMART, True, False, False, False)
                End If
                swAnno.SetPosition(XPos / 1000, YPos / 1000, ZPos / 1000)
                objSWAssy.GraphicsRedraw2()
            End If
            returnVal = True
        Catch ex As Exception
            returnVal = False
        Finally
            swAnno = Nothing
            swNote = Nothing
        End Try
        Return returnVal

    End Function

    Public Function AddAnnotation(ByRef NoteIn As clsNote, AddLeader As Boolean) As Boolean
        Dim returnVal As Boolean
        Dim swModel As ModelDoc2
        Dim swNote As SolidWorks.Interop.sldworks.Note
        Dim swAnno As Annotation

        Try
            ' A note that is filtered out is skipped, yet the method still returns True.
            If NoteIn.IsFilteredOut() = False Then
                swModel = objSWApp.ActiveDoc
                swNote = swModel.InsertNote(NoteIn.Text)
                If Not swNote Is Nothing Then
                    swNote.SetTextJustification(swTextJustification_e.swTextJustificationCenter)
                    swAnno = swNote.GetAnnotation()
                    If AddLeader Then
                        swAnno.SetLeader3(swLeaderStyle_e.swBENT, swLeaderSide_e.swLS_SMART, True, False, False, False)
                    Else
                        swAnno.SetLeader3(swLeaderStyle_e.swNO_LEADER, swLeaderSide_e.swLS_SMART, True, False, False, False)
                    End If
                    ' The orientation maps the note's 2D position into the model. Cases 2 and 5
                    ' put Xpos on X and Ypos on negative Z; cases 3 and 6 put Ypos on Y and Xpos
                    ' on negative Z; all others use the XY plane. For example, Xpos 120 and Ypos
                    ' 40 under orientation 2 become (0.12, 0, -0.04).
                    Select Case clsOptions.Instance.Orientation
                        Case 2, 5
                            swAnno.SetPosition(NoteIn.Xpos / 1000, 0.0, -NoteIn.Ypos / 1000)
                        Case 3, 6
                            swAnno.SetPosition(0.0, NoteIn.Ypos / 1000, -NoteIn.Xpos / 1000)
                        Case Else
                            swAnno.SetPosition(NoteIn.Xpos / 1000, NoteIn.Ypos / 1000, 0.0)
                    End Select
                    ' Height is given in millimetres, while CharHeight expects metres. The changed
                    ' format is a copy, so it is set back on the note.
                    Dim swTextFormat As TextFormat = swAnno.GetTextFormat(0)
                    swTextFormat.CharHeight = NoteIn.Height / 1000
                    swAnno.SetTextFormat(0, False, swTextFormat)
                    swModel.GraphicsRedraw2()
                End If
            End If
            returnVal = True
        Catch ex As Exception
            returnVal = False
        Finally
            swAnno = Nothing
            swNote = Nothing
            swModel = Nothing
        End Try
        Return returnVal

    End Function

    ''' <summary>
    ''' A caller can set this to True while AddAssyAnnotations runs to stop its loop, which resets
    ''' the flag itself.
    ''' </summary>
    Public Property CancelledScan() As Boolean
        Get
            Return lCancelledScan
        End Get
        Set(ByVal value As Boolean)
            lCancelledScan = value
        End Set
    End Property

    Public Function DeleteAnnotations() As Boolean
        Dim returnVal As Boolean
        Dim swAnno As Annotation
        Dim lAnnoType As Long
        Dim bExists As Boolean = False

        Try
            objSWModel = objSWApp.ActiveDoc
            ' The selection is cleared first, so only the notes picked below are deleted.
            objSWModel.ClearSelection()
            swAnno = objSWModel.GetFirstAnnotation2()
            Do Until swAnno Is Nothing
                lAnnoType = swAnno.GetType()
                ' bExists becomes True for any annotation, not only notes, so EditDelete runs
                ' whenever the document has any annotation.
                bExists = True
                If (lAnnoType = swAnnotationType_e.swNote) Then
                    ' Passing True adds each note to the selection, so one EditDelete removes them
                    ' all.
                    swAnno.Select(True)
                End If
                swAnno = swAnno.GetNext
            Loop
            If bExists Then
                objSWModel.EditDelete()
                returnVal = True
            End If
            ' The rebuild runs whether or not anything was deleted, and True is returned unless an
            ' exception occurred.
            objSWModel.EditRebuild3()
            returnVal = True
        Catch ex As Exception
            returnVal = False
        End Try

        Return returnVal

    End Function


End Class
