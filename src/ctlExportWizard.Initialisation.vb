' Sets up and tears down the export wizard control. InitialiseControl stores the SolidWorks
' application, model and reference designator list in fields, records the active selection
' filters, localises the form through TranslateForm, and rebuilds the keepout map and hole combo
' boxes. Each list is cleared before it is filled, so calling it again does not duplicate entries.
' editorHwnd exposes the window handle of a shared editor text box only while that box is usable.
' CompleteWizard ends a run, raising the modified-holes event before WizardCompleted on export, or
' clearing the keepout map on cancel.
Imports cwOPTDEF
Imports cwOPTDEF.clsConvWizFilterOpts
Imports cwOPTDEF.clsOptions
Imports cwEDMDUDT
Imports cwLanguage
Imports SolidWorks.Interop.sldworks
Imports cwUDTDEF.Constants
Imports cwUDTDEF.clsHolesList
Imports cwUDTDEF

Partial Public Class ctlExportWizard
    Inherits System.Windows.Forms.UserControl


    Public Event IsSelectedObjectIsSlot As IsSelectedObjectIsSlotEventHandler
    Public Event FillModifiedKeepoutList As FillModifiedKeepoutListEventHandler
    Public Event GetBoardSideofCurrKeepout As GetBoardSideofCurrKeepoutEventHandler
    ''' <summary>
    ''' RefDesList is assigned the caller's list object rather than a copy, so changes the caller
    ''' makes to that list later are visible through RefDesList.
    ''' </summary>
    Public Sub InitialiseControl(ByRef objSWAppIn As SldWorks, ByRef objModelIn As ModelDoc2, ByVal alignmentPromptOnlyIn As Boolean,
                                 ByRef objRefDesList As List(Of String))
        objSWApp = objSWAppIn
        objSWModel = objModelIn
        alignmentPromptOnly = alignmentPromptOnlyIn
        RefDesList = objRefDesList
        curSelFilters = objSWApp.GetSelectionFilters()
        TranslateForm()
        ' Empties the keepout map so entries from an earlier wizard run do not carry into this
        ' one.
        objKeepoutMap.Clear()
        cboHoleAssociatedPart.Items.Clear()
        ' The two fixed entries always come first, followed by the designators in list order. For
        ' example, with designators U1 and R3 the items are NOREFDES, BOARD, U1, R3, so indices
        ' from 2 upward map to RefDesList positions.
        cboHoleAssociatedPart.Items.Add("NOREFDES")
        cboHoleAssociatedPart.Items.Add("BOARD")
        For Each RefDes As String In RefDesList
            cboHoleAssociatedPart.Items.Add(RefDes)
        Next

        cboHoleOwner.Items.Clear()
        cboHoleOwner.Items.Add("ECAD")
        cboHoleOwner.Items.Add("MCAD")
        cboHoleOwner.Items.Add("UnOwned")

        cboHoleType.Items.Clear()
        cboHoleType.Items.Add("Mounting")
        cboHoleType.Items.Add("Other")
        cboHoleType.Items.Add("Pin")
        cboHoleType.Items.Add("Tool")
        cboHoleType.Items.Add("Via")
    End Sub

    ''' <summary>
    ''' Returns the handle only if the text box exists, is not disposed and is visible. In every
    ''' other case, including an exception while reading it, the result is IntPtr.Zero, so callers
    ''' must treat Zero as having no editor window.
    ''' </summary>
    Public Shared ReadOnly Property editorHwnd() As IntPtr
        Get
            If mEditorTextBox IsNot Nothing Then
                Try
                    If Not mEditorTextBox.IsDisposed AndAlso mEditorTextBox.Visible Then
                        Return mEditorTextBox.Handle
                    End If
                Catch ex As Exception
                End Try
            End If
            Return IntPtr.Zero
        End Get
    End Property
    ''' <summary>
    ''' Every caption comes from clsLanguage.langStr by numeric id. The keepout type and board side
    ''' combo boxes are filled from arrays, so their item indices follow the array order set here.
    ''' </summary>
    Private Sub TranslateForm()
        ' A VB upper bound of 11 gives twelve entries, indices 0 through 11, and all twelve are
        ' filled below.
        Dim ECADtypes(11) As String
        Dim BoardSides(5) As String
        lblECADtype.Text = clsLanguage.langStr(1732) & ":"
        rdBoard.Text = clsLanguage.langStr(508)
        rdElectrical.Text = clsLanguage.langStr(1733)
        rdMechanical.Text = clsLanguage.langStr(1734)
        lblSelectNext.Text = clsLanguage.langStr(1735)
        lblFinish1.Text = clsLanguage.langStr(1763)
        lblBodyText.Text = clsLanguage.langStr(1736)
        rdCreateCWX.Text = clsLanguage.langStr(1786)
        rdSilhouette.Text = clsLanguage.langStr(1737)
        rdFeature.Text = clsLanguage.langStr(1738) & ":"
        atFeatures.Columns(0).Text = clsLanguage.langStr(1739)
        atFeatures.Columns(1).Text = clsLanguage.langStr(1740)
        lblKeepout.Text = clsLanguage.langStr(1741) & ":"
        lblBoardSide.Text = clsLanguage.langStr(438) & ":"
        ECADtypes(0) = clsLanguage.langStr(2212)
        ECADtypes(1) = clsLanguage.langStr(510)
        ECADtypes(2) = clsLanguage.langStr(512)
        ECADtypes(3) = clsLanguage.langStr(517)
        ECADtypes(4) = clsLanguage.langStr(518)
        ECADtypes(5) = clsLanguage.langStr(509)
        ECADtypes(6) = clsLanguage.langStr(511)
        ECADtypes(7) = clsLanguage.langStr(516)
        ECADtypes(8) = clsLanguage.langStr(515)
        ECADtypes(9) = clsLanguage.langStr(514)
        ECADtypes(10) = clsLanguage.langStr(513)
        ECADtypes(11) = clsLanguage.langStr(2711)
        cboKeepoutType.Items.Clear()
        cboKeepoutType.Items.AddRange(ECADtypes)
        lblSelectNext2.Text = clsLanguage.langStr(1735)
        BoardSides(0) = clsLanguage.langStr(2501)
        BoardSides(1) = clsLanguage.langStr(409)
        BoardSides(2) = clsLanguage.langStr(412)
        BoardSides(3) = clsLanguage.langStr(441)
        BoardSides(4) = clsLanguage.langStr(440)
        BoardSides(5) = clsLanguage.langStr(442)
        cboBoardSide.Items.Clear()
        cboBoardSide.Items.AddRange(BoardSides)
        lblProps.Text = clsLanguage.langStr(1742)
        gbProps.Text = clsLanguage.langStr(160) & ":"
        lblPackageName.Text = clsLanguage.langStr(1769) & ":"
        lblPartNumber.Text = clsLanguage.langStr(1790) & ":"
        ' Millimetres shows a literal "(mm)" suffix. Any other display unit shows a localised unit
        ' string instead.
        If clsOptions.Instance.DisplayUnits = clsOptions.swUnitsSystem.Millimeters Then
            lblHeight.Text = clsLanguage.langStr(1670) & " (mm)"
        Else
            lblHeight.Text = clsLanguage.langStr(1670) & " (" & clsLanguage.langStr(1015) & ")"
        End If
        lblSelectNext3.Text = clsLanguage.langStr(1735)
        lblLibrary.Text = clsLanguage.langStr(1743)
        chkAddtoLibrary.Text = clsLanguage.langStr(1744)
        ' This langStr overload takes an extra argument, so the current component path is built
        ' into the checkbox caption.
        chkCopyFile.Text = clsLanguage.langStr(1745, clsOptions.Instance.ComponentPath)
        lblFinish.Text = clsLanguage.langStr(1746)
        lblHoleAssociatedPart.Text = clsLanguage.langStr(2713)
        lblHoleOwner.Text = clsLanguage.langStr(2714)
        lblHoleType.Text = clsLanguage.langStr(2715)
        lblStartOver.Text = clsLanguage.langStr(1747)
        lblBack.Text = clsLanguage.langStr(1259)
        lblCancel.Text = clsLanguage.langStr(1916)
        lblNext.Text = clsLanguage.langStr(1258)
        mnuClearSelections.Text = clsLanguage.langStr(1910)
        mnuDelete.Text = clsLanguage.langStr(1789)
        mnuRemoveFeature.Text = clsLanguage.langStr(2305)
        mnuAddFeature.Text = clsLanguage.langStr(2307)
        lblSWFeatureTable.Text = clsLanguage.langStr(2315) & ":"
        lblIndividualHolesTable.Text = clsLanguage.langStr(2316) & ":"
        SW_Name.HeaderText = clsLanguage.langStr(2317)
        CW_Name.HeaderText = clsLanguage.langStr(2318)
        New_Name.HeaderText = clsLanguage.langStr(2319)
        ' Places each label to the left of its picture button with a 3 pixel gap. For example, if
        ' picCancel.Left is 200 and the label is 50 wide, the label's Left becomes 147 and its
        ' right edge sits at 197.
        lblCancel.Left = picCancel.Left - (lblCancel.Right - lblCancel.Left) - 3
        lblNext.Left = picNext.Left - (lblNext.Right - lblNext.Left) - 3
        lblFinish1.Left = picFinish1.Left - (lblNext.Right - lblNext.Left) - 7
    End Sub
    ''' <summary>
    ''' Called with True to export or False to abandon the run. WizardCompleted is raised in both
    ''' cases and carries the same flag.
    ''' </summary>
    Private Sub CompleteWizard(ByVal proceedWithExport As Boolean)
        If proceedWithExport Then
            ' Raised before WizardCompleted so that the host already has the modified hole and
            ' parameter lists when it handles completion.
            RaiseEvent FillModifiedHolesList(ObjModifiedHolesList, ObjModifiedHoleParameterList)
        Else
            ' On cancel the collected keepouts are discarded, so the next run starts with an empty
            ' keepout map.
            objKeepoutMap.Clear()
        End If
        RaiseEvent WizardCompleted(proceedWithExport)
    End Sub

End Class
