Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools
Imports cwUDTDEF
Imports System.Runtime.InteropServices
Imports SolidWorksTools.File
Imports System.Windows.Forms
Imports cwLanguage
Imports cwOPTDEF
Imports SolidWorks.Interop.SWRoutingLib

Partial Public Class clsSWFunc
    ' Declare our attribute parameters


    'Taskpane Functionality

    '****************************************************
    'swattdef
    'This Attribute definition is used for versions of CADWorks upto and incuding 06.03.00
    'These versions should only update files created with the previous version of Cadworks
    'there is no option to change to 2010 format using the toolbar.
    '
    'attributedef 2010
    'This Attribute definition format accomodates Part Number and Description as well as
    'other properties. This definition is used by CADWorks 06.04.00. There is the option in 
    'the toolbar when in CADWorks 06.04.00 to change from 2010 to CADWorks 2011 'new format
    '
    'Attribute definiton 2011
    'This Attribute definition format accomodates the Part Number and Description
    'and more - Package ID being one example. The identification of the part is no longer
    'dependent solely on the Package ID. The New Attribute also accommodates direct geograph
    'ic placement in and out of CADWorks.
    '****************************************************
    Private Sub DefineAttributeDef()
        ' This function checks that the attribute exists
        ' If not it adds the attribute def
        ' If it exists but with the older depricated format that is not changed
        Dim activeModel As ModelDoc2
        Dim objFeature As Feature
        Dim objAttDef As AttributeDef
        Dim CWADFeature As Feature = Nothing
        Dim strFeatName As String = ""
        ' AttributeType is 1 for the three-parameter definition, 3 for the four-parameter one
        ' and 0 when neither registered. It is reset here so that an exception, which the
        ' empty Catch swallows, leaves it at 0 and callers run this again next time.
        Me.AttributeType = swAttributeType_e.Nothing

        Try
            Cursor.Current = Cursors.WaitCursor

            activeModel = objSWApp.ActiveDoc
            If Not activeModel Is Nothing Then
                objFeature = activeModel.FirstFeature
                Do While Not objFeature Is Nothing
                    If objFeature.GetTypeName2 = "Attribute" Then
                        objAttDef = CType(CType(objFeature.GetSpecificFeature2, Attribute).GetDefinition, AttributeDef)

                        ' The returned object is used as a Feature whose Name identifies the
                        ' definition in use. Only the first Attribute feature found is looked
                        ' at.
                        CWADFeature = objSWApp.Command(60020, objAttDef)
                        strFeatName = CWADFeature.Name
                        Exit Do
                    End If
                    objFeature = objFeature.GetNextFeature
                Loop
            End If

            ' Only the name of the first Attribute feature in the tree decides the format.
            ' "CWX_data" means the three-parameter definition is tried first. Any other name,
            ' or no attribute feature at all, goes straight to the four-parameter
            ' "2010_CWX_data" definition.
            If strFeatName = "CWX_data" Then

                swAttDef = objSWApp.DefineAttribute("CWX_data")
                swAttDef.AddParameter(AttRefDesName, CByte(swParamType_e.swParamTypeString), 0, 0)
                swAttDef.AddParameter(AttPartNoName, CByte(swParamType_e.swParamTypeString), 0, 0)
                swAttDef.AddParameter(AttPackName, CByte(swParamType_e.swParamTypeString), 0, 0)

                If swAttDef.Register = True Then

                    Me.AttributeType = 1

                Else

                    'odd it seem to have created the attribute no longer to be allowed to modify
                    'so set the name and check if the 2010 is there
                    CWADFeature.Name = "2010_CWX_data"
                    swAttDef2010 = objSWApp.DefineAttribute("2010_CWX_data")

                    'Check if older attribute definition exists
                    swAttDef2010.AddParameter(AttRefDesName, CByte(swParamType_e.swParamTypeString), 0, 0)
                    swAttDef2010.AddParameter(AttPartNoName, CByte(swParamType_e.swParamTypeString), 0, 0)
                    swAttDef2010.AddParameter(AttPackName, CByte(swParamType_e.swParamTypeString), 0, 0)
                    swAttDef2010.AddParameter(AttIdentifier, CByte(swParamType_e.swParamTypeString), 0, 0)
                    If swAttDef2010.Register = True Then
                        Me.AttributeType = 3
                    Else
                        'Somethings gone badly wrong attribute settings are off
                        Me.AttributeType = swAttributeType_e.Nothing
                    End If
                End If

            Else

                swAttDef2010 = objSWApp.DefineAttribute("2010_CWX_data")
                'Check if older attribute definition exists

                swAttDef2010.AddParameter(AttRefDesName, CByte(swParamType_e.swParamTypeString), 0, 0)
                swAttDef2010.AddParameter(AttPartNoName, CByte(swParamType_e.swParamTypeString), 0, 0)
                swAttDef2010.AddParameter(AttPackName, CByte(swParamType_e.swParamTypeString), 0, 0)
                swAttDef2010.AddParameter(AttIdentifier, CByte(swParamType_e.swParamTypeString), 0, 0)
                If swAttDef2010.Register = True Then
                    Me.AttributeType = 3
                Else
                    'Somethings gone badly wrong attribute settings are off
                    Me.AttributeType = swAttributeType_e.Nothing
                End If

            End If

        Catch ex As Exception

        Finally
            Cursor.Current = Cursors.Default
        End Try


    End Sub

    ''' <summary>
    ''' Any component gets a new attribute instance each time this runs. If AttributeType is
    ''' still unknown, the definition is registered first.
    ''' </summary>
    Private Function AddComponentAttribute(ByRef objSWAssy As AssemblyDoc, ByRef CurrentComponent As Component2, ByVal PackageName As String, PartNo As String, RefDes As String, Identifier As String) As Boolean
        'This function will check if the attributes are there
        'In event they have been Deleted the Attributes will be added (again)
        Dim NewAttribute As Attribute = Nothing
        Dim AttNamePrefix As String = "CWX"
        Dim AttName As String = ""
        ' Register the CAD Works parameters
        Try

            'if unknown then set type      
            If Me.AttributeType = swAttributeType_e.Nothing Then
                DefineAttributeDef()
            End If

            'Check att attribute is set
            If Me.AttributeType > 0 Then
                ' Successive names CWX_0, CWX_1 and so on are tried until CreateInstance5
                ' returns an instance, as long as each failure is a name already taken. AttID is
                ' a class field, so the numbering carries on across calls and components.
                While NewAttribute Is Nothing
                    AttName = AttNamePrefix & "_" & Me.AttID
                    If Me.AttributeType = 3 Then
                        NewAttribute = swAttDef2010.CreateInstance5(objSWAssy, CurrentComponent, AttName, 1, 1)
                    Else
                        NewAttribute = swAttDef.CreateInstance5(objSWAssy, CurrentComponent, AttName, 1, 1)
                    End If
                    ' AttID is advanced after a success too, so the next call starts at a new
                    ' name.
                    Me.AttID += 1
                    ' A failure with a free name is not cured by the next name.
                    If NewAttribute Is Nothing AndAlso CType(objSWAssy, ModelDoc2).FeatureByName(AttName) Is Nothing Then Return False
                End While
                'Get the att parameters
                AttRefDesValue = NewAttribute.GetParameter(Me.AttRefDesName)
                ' An empty RefDes leaves the attribute's designator parameter as it is.
                If RefDes <> "" Then
                    AttRefDesValue.SetStringValue2(RefDes, swInConfigurationOpts_e.swAllConfiguration, "")
                    'On big assemblies the component ref_des knowledge is slow to parse it says
                    'assuming no changes has occured. For think of versions greater than 17 I set
                    'by default on a new part placed in an assembly the component ref_des so the ref_des is
                    'known in feature mgr and comp ref_des. This doesn't show up as a change but would
                    'explain why the attribute and the ref_des don't match. Until the next ref_des update
                    If Me.swVersion > 17 Then
                        If CurrentComponent.ComponentReference = "" Then
                            CurrentComponent.ComponentReference = RefDes
                        End If
                    End If
                End If
                AttPackValue = NewAttribute.GetParameter(Me.AttPackName)
                If PackageName <> "" Then AttPackValue.SetStringValue2(PackageName, swInConfigurationOpts_e.swAllConfiguration, "")
                AttPartNoValue = NewAttribute.GetParameter(Me.AttPartNoName)
                If PartNo <> "" Then AttPartNoValue.SetStringValue2(PartNo, swInConfigurationOpts_e.swAllConfiguration, "")
                If Me.AttributeType = 3 Then
                    AttIdentifierValue = NewAttribute.GetParameter(Me.AttIdentifier)
                    If Identifier <> "" Then
                        AttIdentifierValue.SetStringValue2(Identifier, swInConfigurationOpts_e.swAllConfiguration, "")
                    End If
                End If
            End If
            ' This returns True even when AttributeType stayed 0 and no attribute was written.
            ' False comes from an exception or an instance that could not be made.
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function UpdateComponentRefDes(ByRef objRevisions As clsECADRevisions, ByRef ObjDictionary As Dictionary(Of String, String)) As Boolean
        '------------------------------------------------------------------------------------------------------
        'Description: Sets reference designators for a list of components
        '             with CAD files that match the given ones
        '
        'Dictionary: Contains a list of key/refDes pairs
        'Return    : True for success, False if faced any errors
        '------------------------------------------------------------------------------------------------------

        If ObjDictionary.Count = 0 Then
            Return False
        End If
        ' Only a return value of 2 lets the update proceed. ActiveDoc is then taken as an
        ' AssemblyDoc.
        If CurrentlyOpenDocument2() <> swDocumentTypes_e.swDocASSEMBLY Then
            Return False
        End If

        Try
            objSWAssy = objSWApp.ActiveDoc

            For Each itemDict In ObjDictionary
                Dim filename As String = itemDict.Key
                Dim refDes As String = itemDict.Value

                Dim refDesApplied As Boolean = False

                ' Only Boards(0) is searched. Components whose Buildstatus is not 1 are
                ' skipped.
                For i As Integer = 0 To objRevisions.latest.objECAD.Boards(0).nComponents - 1
                    ' Once refDesApplied is set, the remaining components are skipped. Each
                    ' designator is therefore applied to at most one instance.
                    If refDesApplied Or Not (objRevisions.latest.objECAD.Boards(0).Components(i).Buildstatus = 1) Then Continue For

                    For j As Integer = 0 To objRevisions.latest.objECAD.Boards(0).Components(i).nInstances - 1
                        If Not (objRevisions.latest.objECAD.Boards(0).Components(i).Instances(j).RefDes = refDes) Then Continue For

                        Dim componentPath As String = objRevisions.latest.objECAD.Boards(0).Components(i).CADPath

                        If componentPath.Length > 0 Then
                            ' The instance name is the file's base name, a dash and the
                            ' one-based instance index. For example, CADPath
                            ' "C:\lib\R0603.SLDPRT" with j = 0 gives "R0603-1".
                            Dim newFileName As String = componentPath.Substring(componentPath.LastIndexOfAny({"\"c, "/"c}) + 1)
                            Dim extensionStartPos As Integer = -1
                            extensionStartPos = newFileName.LastIndexOf(".")
                            ' A file name without a "." makes LastIndexOf return -1 and
                            ' Substring throw. The whole update then returns False and
                            ' RebuildAssembly is not called.
                            Dim instanceName As String = newFileName.Substring(0, extensionStartPos)
                            instanceName = instanceName & "-" & (j + 1).ToString


                            ' No component with that name leaves assyComponent as Nothing, and
                            ' the designator is skipped without error.
                            Dim assyComponent As Component2 = objSWAssy.GetComponentByName(instanceName)


                            If Not IsNothing(assyComponent) Then
                                assyComponent.ComponentReference = refDes
                            End If
                        End If

                        ' This is set even when CADPath was empty, so the designator still
                        ' counts as handled.
                        refDesApplied = True
                        Exit For
                    Next
                Next
            Next

            ' The rebuild runs once, after every designator in the dictionary has been set.
            Call RebuildAssembly()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function UpdateExistingAttribute(ByRef objSWAssy As AssemblyDoc, ByRef objComponent As Component2, ByVal PartName As String, ByVal PartNo As String, ByVal RefDes As String, ByVal Identifier As String) As Boolean
        'This function will check if the attributes are there and update the values if so
        Dim swAtt As Attribute = Nothing
        Dim i As Long = 0
        Try

            ' Only attribute indices 0 and 1 are tried. The first one found is used.
            While swAtt Is Nothing And i < 2
                If Me.AttributeType = 3 Then
                    swAtt = objComponent.FindAttribute(swAttDef2010, CInt(i))
                Else
                    swAtt = objComponent.FindAttribute(swAttDef, CInt(i))
                End If
                i += 1
            End While


            'Look for the component attribute
            If swAtt Is Nothing Then
                Return False
            End If
            'Ignore any components whose attribute entity state is flagged
            If swAtt.GetEntityState(0) = False And swAtt.GetEntityState(1) = False And swAtt.GetEntityState(2) = False And swAtt.GetEntityState(3) = False Then
                AttRefDesValue = swAtt.GetParameter(Me.AttRefDesName)
                If RefDes <> "" Then
                    AttRefDesValue.SetStringValue2(RefDes, swInConfigurationOpts_e.swAllConfiguration, "")

                    'On big assemblies the component ref_des knowledge is slow to parse it says
                    'assuming no changes has occured. For think of versions greater than 17 I set
                    'by default on a new part placed in an assembly the component ref_des so the ref_des is
                    'known in feature mgr and comp ref_des. This doesn't show up as a change but would
                    'explain why the attribute and the ref_des don't match. Until the next ref_des update
                    If Me.swVersion > 17 Then
                        If objComponent.ComponentReference <> RefDes Then
                            'attempt to update any missing comp ref des (or one that has moved design)
                            objComponent.ComponentReference = RefDes
                        End If
                    End If

                End If
                If Me.AttributeType = 3 Then
                    AttIdentifierValue = swAtt.GetParameter(Me.AttIdentifier)
                    If Identifier <> "" Then
                        AttIdentifierValue.SetStringValue2(Identifier, swInConfigurationOpts_e.swAllConfiguration, "")
                    End If
                End If
                'Set the model document
                Dim modDoc As ModelDoc2 = objComponent.GetModelDoc2()

                If PartName <> "" Then
                    ' AddCustomInfo3 does not replace an existing property, so the old value
                    ' is deleted first to make the add take effect.
                    modDoc.DeleteCustomInfo2("", "CW_Name")
                    modDoc.AddCustomInfo3("", "CW_Name", swCustomInfoType_e.swCustomInfoText, PartName)
                    ' The document is flagged as modified only when its file is not read-only.
                    Call SetSaveFlag(modDoc)
                End If

                If PartNo <> "" Then
                    modDoc.DeleteCustomInfo2("", "CW_Number")
                    modDoc.AddCustomInfo3("", "CW_Number", swCustomInfoType_e.swCustomInfoText, PartNo)
                    Call SetSaveFlag(modDoc)
                End If

                Return True

            Else
                Return False
            End If
        Catch
            Return False
        End Try

    End Function

    Private Function GetComponentAttribute(ByRef CurrentComponent As Component2, ByRef PackageName As String, ByRef PartNo As String, ByRef RefDes As String, ByRef Identifier As String) As Boolean
        'This function will check if the attributes are there
        Dim swAtt As Attribute = Nothing
        Dim i As Integer = 0


        ' Register the CAD Works parameters
        Try
            'if unknown then set type      
            If Me.AttributeType = swAttributeType_e.Nothing Then
                DefineAttributeDef()
            End If

            'always return property values stored on the component
            Dim modDoc As ModelDoc2 = CurrentComponent.GetModelDoc2()
            PackageName = modDoc.GetCustomInfoValue("", "CW_Name")
            PartNo = modDoc.GetCustomInfoValue("", "CW_Number")
            'Try up to two attribute instances
            While swAtt Is Nothing And i < 2
                If Me.AttributeType = 3 Then
                    swAtt = CurrentComponent.FindAttribute(swAttDef2010, i)
                Else
                    swAtt = CurrentComponent.FindAttribute(swAttDef, i)
                End If
                i += 1
            End While


            ' When no attribute is found, the function falls through to its end and returns
            ' the Boolean default, False. PackageName and PartNo are still filled from the
            ' custom properties.
            If swAtt IsNot Nothing Then
                'Ignore any components whose attribute entity state is flagged
                If swAtt.GetEntityState(0) = False And swAtt.GetEntityState(1) = False And swAtt.GetEntityState(2) = False And swAtt.GetEntityState(3) = False Then
                    'Get the att parameters
                    AttRefDesValue = swAtt.GetParameter(Me.AttRefDesName)
                    AttPartNoValue = swAtt.GetParameter(Me.AttPartNoName)
                    AttPackValue = swAtt.GetParameter(Me.AttPackName)
                    AttIdentifierValue = swAtt.GetParameter(Me.AttIdentifier)

                    RefDes = AttRefDesValue.GetStringValue

                    ' A non-empty ComponentReference wins over the designator stored in the
                    ' attribute.
                    If CurrentComponent.ComponentReference <> "" Then
                        RefDes = CurrentComponent.ComponentReference
                    Else
                        'if have migrated and not want to use CW's ref des then chuck out
                        If clsOptions.Instance.IgnoreWithoutRefDes Then
                            RefDes = ""
                        End If
                    End If


                    If PackageName = "" Then
                        PackageName = AttPackValue.GetStringValue
                    End If

                    If PartNo = "" Then
                        PartNo = AttPartNoValue.GetStringValue
                    End If


                    ' The identifier parameter exists only in the four-parameter definition.
                    If Me.AttributeType = 3 Then
                        Identifier = AttIdentifierValue.GetStringValue
                    End If


                    Return True
                Else
                    Return False
                End If
            End If
        Catch
            Return False
        End Try
    End Function
    Private Sub SetSaveFlag(ByVal modDoc As ModelDoc2)
        ' The save flag is set only for files that are not read-only on disk.
        If IsReadOnly(modDoc) = False Then
            modDoc.SetSaveFlag()
        End If
    End Sub


    'SaveFlag is the only way to mark a file as modified
    Private Function IsReadOnly(ByVal modDoc As ModelDoc2) As Boolean
        Dim FileName As String
        FileName = modDoc.GetPathName()
        Try
            ' An empty path makes GetAttributes throw, which lands in the catch and reports
            ' not read-only.
            If FileName IsNot Nothing Then
                ' This tests the ReadOnly bit of the file attributes. Other bits set alongside
                ' it do not affect the result.
                Return (System.IO.File.GetAttributes(FileName) And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly
            End If
        Catch ex As Exception
            'Default on error is not readonly
        End Try
        Return False
    End Function

    Private Sub GetECADComponentDetails(FeatureName As String, objComponent As Object, ByRef CompName As String, ByRef CompNumber As String, ByRef refDes As String, ByRef Identifier As String)
        Dim NameFromFeature As String = ""
        Dim NumberFromFeature As String = ""

        ' Get Part and number from ecad slot name originally only was called by ecad importer 
        'comp name, comp number props were processed before the package id came along - these are deprecated
        If Not objComponent Is Nothing Then
            ' The ByRef arguments are filled from the component first. Values parsed from the
            ' feature name only fill fields still empty afterwards.
            GetComponentAttribute(objComponent, CompName, CompNumber, refDes, Identifier)
        End If
        GetComponentDetailsFromSWName(FeatureName, NameFromFeature, NumberFromFeature)
        If CompName = "" Then CompName = NameFromFeature
        If CompNumber = "" Then CompNumber = NumberFromFeature

    End Sub
    '''**********************************************************************************
    '''Set alignment and change flag to record to assembly so it is easy to read from last
    '''axis file read
    '''This is a critical functionality where instantation is required
    '''objSWApp
    '''objSWModel
    '''Returns: true or false
    Public Function SetCurrentAssyAlignment(ByVal AlignmentIn As Byte) As Boolean
        objSWModel = objSWApp.ActiveDoc
        If objSWModel Is Nothing Then
            Return False
        Else

            ' The byte is stored as a decimal string, so an alignment of 3 is saved as "3" and
            ' read back with CByte.
            Return SetCustomProperty("", "CW_Orientation", CStr(AlignmentIn))
        End If
    End Function

    '''**********************************************************************************
    '''Get the original alignment of the assembly
    '''This is a critical functionality where instantation is required
    '''objSWApp
    '''objSWModel
    '''Returns: the stored alignment, or 0 if none
    Public Function GetCurrentAssyAlignment() As Byte
        ' Zero means no stored alignment. The cached objSWModel is tried first and, if that
        ' yields 0, the active document is tried.
        Dim AlignString As String = ""
        Dim IsAlignmentVariable As Boolean

        Dim storedAlignment As Byte = 0

        Try
            'get the orientation used by the assembly file
            If Not objSWModel Is Nothing Then
                If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                    'gets the lightweight components to be resolved
                    CObj(objSWModel).ResolveAllLightWeightComponents(False)
                End If
                'Lets use the assembly props as that is what we use to default the orientation
                AlignString = GetCustomProperty("", "CW_Orientation", IsAlignmentVariable)

                If AlignString = "" Then
                    storedAlignment = 0
                Else
                    ' A value that is not numeric or is above 255 throws here and is treated
                    ' as 0.
                    storedAlignment = CByte(AlignString)
                End If
                'No align config so just be default
                If Not IsAlignmentVariable Then
                    storedAlignment = 0
                End If

            End If
        Catch
            storedAlignment = 0
        End Try

        Try
            If storedAlignment = 0 Then
                ' This replaces the class-level objSWModel with the active document as a side
                ' effect.
                objSWModel = GetActiveModelDoc2()
                If Not objSWModel Is Nothing Then
                    If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                        'gets the lightweight components to be resolved
                        CObj(objSWModel).ResolveAllLightWeightComponents(False)
                    End If
                    'Lets use the assembly props as that is what we use to default the orientation
                    AlignString = GetCustomProperty("", "CW_Orientation", IsAlignmentVariable)

                    If AlignString = "" Then
                        storedAlignment = 0
                    Else
                        storedAlignment = CByte(AlignString)
                    End If
                    'No align config so just be default
                    If Not IsAlignmentVariable Then
                        storedAlignment = 0
                    End If

                End If

            End If
            Return storedAlignment
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function ShowExportWizard(ByVal alignmentPromptOnly As Boolean, Optional ByVal IsSourceProstepEDMD As Boolean = False) As Boolean
        Try
            objSWModel = objSWApp.ActiveDoc
            If objSWModel Is Nothing Then
                Return False
            End If

            ' Only one task pane is created at a time. Calling again while it is shown does
            ' nothing and returns True.
            If Not TaskPaneAdded Then

                ' EDMD Driver should allw for the exportation of all attributes
                If IsSourceProstepEDMD = True Then
                    RaiseEvent WizardCompleted()
                    Return True

                    'Look for an input axis
                ElseIf objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY And GetCurrentAssyAlignment() <> assyAlignmentUDF.NotDefined And FoundBoardComponent() And clsOptions.Instance.SelectBoardFace = ctlBoardFace.etlBoardFace.swUnknown Then
                    RaiseEvent WizardCompleted()
                    Return True
                End If

                Dim _assm As System.Reflection.Assembly
                _assm = System.Reflection.Assembly.GetAssembly(Me.[GetType]())
                ' Retrieve the bitmap to be used to create the button
                Dim bmpHandler As New BitmapHandler()
                Dim bmpExportFile As String = bmpHandler.CreateFileFromResourceBitmap("swCADFunc.FeatureManager.bmp", _assm)
                Dim bmpHelpFile As String = bmpHandler.CreateFileFromResourceBitmap("swCADFunc.Help.bmp", _assm)

                Dim taskName As String = clsLanguage.langStr(1727)

                Dim bmps(1) As String
                bmps(0) = bmpExportFile
                bmps(1) = bmpHelpFile
                Me.swTaskPane = Me.objSWApp.CreateTaskpaneView3(bmps, taskName)


                If Not Me.swTaskPane Is Nothing Then
                    Me.objExpWizard = New ctlExportWizard()
                    ' An IntPtr size of 8 means a 64-bit process, where the window handle has
                    ' to be passed as an Int64.
                    If IntPtr.Size = 8 Then
                        swTaskPane.DisplayWindowFromHandlex64(Me.objExpWizard.Handle.ToInt64())
                    Else
                        swTaskPane.DisplayWindowFromHandle(Me.objExpWizard.Handle.ToInt32())
                    End If
                    Call AttachTaskPaneEventHandlers()

                    ' Create refDes list from the given RefDesList or the existing ones
                    Dim refDesListObj As List(Of String) = New List(Of String)
                    ' Designators from RefDesList are de-duplicated. The list built by
                    ' traversal is not.
                    If RefDesList.Count > 0 Then
                        For Each itemData As RefDesData In RefDesList
                            If Not (refDesListObj.Contains(itemData.RefDes1)) Then
                                refDesListObj.Add(itemData.RefDes1)
                            End If
                        Next
                    Else
                        Call GetComponentsRefDesList(refDesListObj)
                    End If

                    objExpWizard.InitialiseControl(objSWApp, objSWModel, alignmentPromptOnly, refDesListObj)
                    Call objExpWizard.ShowPage(1, True)
                    ' The flag is set only if the pane was created. If CreateTaskpaneView3
                    ' returns Nothing, the call still returns True and a later call tries
                    ' again.
                    TaskPaneAdded = True
                End If

            End If

            Return True
        Catch
            Return False
        End Try
    End Function


    Public Sub GetComponentsRefDesList(ByRef objRefDesList As List(Of String))
        Dim RootComponent As Component2 = CType(CType(objSWModel.GetActiveConfiguration(), Configuration).GetRootComponent(), Component2)
        Dim RootTreeItem As TreeControlItem = objSWModel.FeatureManager.GetFeatureTreeRootItem()

        'Assembly Document
        If objSWModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then

            'Traverse through the assembly for unique components
            TraverseAssemblyForReferenceDesignators(objRefDesList, RootComponent, RootTreeItem)
        End If

    End Sub

    Public Sub TraverseAssemblyForReferenceDesignators(ByRef inRefDesList As List(Of String), ByVal swComp As Component2, Optional ByRef RootTreeItem As TreeControlItem = Nothing)
        'Recursive function to traverse through the assembly
        '   then adds ref designators to the list
        Dim vChildComp As Object
        Dim oChildComp As Component2 = Nothing
        ' With a tree item given, only top-level feature tree items are read and there is no
        ' recursion. Reading starts at the item after the first child, so the first child is
        ' never checked.
        If Not IsNothing(RootTreeItem) Then
            vChildComp = swComp.GetChildren
            If Not vChildComp Is Nothing Then
                'NB: impossibly, when using TopLevel filter below, SW throws an exception
                Dim nSubAssy As Integer = UBound(vChildComp) + 1
            End If

            Dim treeItem As TreeControlItem = RootTreeItem.GetFirstChild()

            If Not IsNothing(treeItem) Then
                Dim treeNextItem As TreeControlItem = treeItem.GetNext()

                While Not IsNothing(treeNextItem)
                    If treeNextItem.ObjectType = swTreeControlItemType_e.swFeatureManagerItem_Component Then
                        Dim component As Component2 = CType(treeNextItem.[Object], Component2)
                        Dim refDes As String = component.ComponentReference
                        If Not String.IsNullOrEmpty(refDes) Then
                            inRefDesList.Add(refDes)
                        End If
                    End If

                    treeNextItem = treeNextItem.GetNext()
                End While
            End If

        Else
            If Not swComp Is Nothing Then
                vChildComp = swComp.GetChildren
                If Not vChildComp Is Nothing Then
                    Dim nSubAssy As Integer = UBound(vChildComp) + 1

                    ' The recursive call passes no tree item, so every level below the root
                    ' takes this branch.
                    For indSubAssy As Integer = 1 To nSubAssy
                        oChildComp = vChildComp(indSubAssy - 1)

                        Dim refDes As String = oChildComp.ComponentReference
                        If Not String.IsNullOrEmpty(refDes) Then
                            inRefDesList.Add(refDes)
                        End If

                        'Recursively go through the assembly
                        Call TraverseAssemblyForReferenceDesignators(inRefDesList, oChildComp)
                    Next indSubAssy
                End If
            End If
        End If

    End Sub

    Public Sub RemoveExportWizard()
        If TaskPaneAdded Then
            If Not objExpWizard Is Nothing Then
                ' Outstanding work is cancelled before the control is disposed.
                objExpWizard.RequestCancel()      ' Ensure out standing threads are stopped
                objExpWizard.Dispose()
            End If
            If Not swTaskPane Is Nothing Then
                swTaskPane.DeleteView()

                'Just to be safe
                swTaskPane = Nothing
            End If
            ' Clearing the flag allows ShowExportWizard to build a new pane.
            TaskPaneAdded = False
        End If
    End Sub

    Public Sub AddSelectionToTaskPane(ByRef SWFeature As Object, selObjType As String)

        ' Selections are ignored unless the export wizard pane is showing.
        If TaskPaneAdded Then
            If objExpWizard IsNot Nothing Then
                objExpWizard.AddFeatureToList(SWFeature, selObjType, 0)
            End If
        End If

    End Sub

End Class
