Imports System.IO
Imports System.Drawing
Imports Microsoft.Win32
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools.SWRCommands
Imports SolidWorksTools
Imports cwUDTDEF
Imports cwLanguage
Imports cwPropertiesCtl
Imports cwDatabase
Imports cwOPTDEF
Partial Public Class clsSWFunc

#Region "Functions and Subs for SaveAs menu"

    Public Function SetPartColour(RVal As Double, GVal As Double, BVal As Double, Transp As Double) As Boolean
        objSWModel = objSWApp.ActiveDoc
        If objSWModel Is Nothing Then
            Return False
        End If
        ' Only part documents get a colour. Assemblies and drawings return False and are left
        ' unchanged.
        If objSWModel.GetType = swDocumentTypes_e.swDocPART Then
            Dim vMatProps As Object = objSWModel.MaterialPropertyValues
            ' Inputs are 0 to 255 for colour and 0 to 100 for transparency, while the material
            ' array holds fractions from 0 to 1. Example: R 128 gives about 0.502, and
            ' transparency 40 gives 0.4. Indices 0 to 2 are red, green and blue, and index 7 is
            ' transparency.
            vMatProps(0) = RVal / 255
            vMatProps(1) = GVal / 255
            vMatProps(2) = BVal / 255
            vMatProps(7) = Transp / 100
            objSWModel.MaterialPropertyValues = vMatProps
            Return True
        Else
            Return False
        End If
    End Function

    Public Function AddPLMIDTo3DXTables(ByRef documentName As String, ByRef plmID As String, ByVal IsBoard As Boolean) As Boolean


        'if the uploading fails then dont add the PLMID to the 3Dx tables
        ' otherwise an invalid PLM ID will be in the 3Dx table but pointing to no actual file in 3Dx.

        Try
            ' Any database exception is reported as False.
            Return objDatabase.UpdatePLMIDForDocument(documentName, plmID, IsBoard)
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Method to upoad a document which is saved in 2020 and below using CAD explorer
    ''' </summary>
    ''' <param name="documentName"></param>
    ''' <param name="plmIDOut"></param>
    ''' <param name="IsBoard"></param>
    ''' <param name="cachePath"></param>
    ''' <returns></returns>
    Public Function UploadModelTo3dExperiecne(ByRef documentName As String, ByRef plmIDOut As String, ByVal IsBoard As Boolean, ByRef cachePath As String) As Boolean

        Dim errors, warnings As Integer
        Dim fileSavedSuccess As Boolean = False
        Dim documentPathToUploadWhichIsNotOpened As String = ""


        objSWModel = objSWApp.ActiveDoc

        If objSWModel Is Nothing Then
            Dim latestCadExplorerFolder As String
            ' This implies component has been selected in cad explorer. Hence no sw file is open

            Dim listOfDirectoriesInsideCacheFolder() As String = Directory.GetDirectories(uploadedfilePath)
            latestCadExplorerFolder = ""
            ' Picks the subfolder with the latest write time; on a tie the first one listed is
            ' kept. With no subfolders, latestCadExplorerFolder stays empty.
            For Each dir As String In listOfDirectoriesInsideCacheFolder
                If latestCadExplorerFolder.Length = 0 Then
                    latestCadExplorerFolder = dir
                ElseIf Directory.GetLastWriteTime(dir) > Directory.GetLastWriteTime(latestCadExplorerFolder) Then
                    latestCadExplorerFolder = dir
                End If
            Next

            Dim listOfFilesInDirectory() As String = Directory.GetFiles(latestCadExplorerFolder, "*.sldprt")
            If listOfFilesInDirectory.Count = 0 Then
                Return False
            End If
            ' The path is kept so the part opened here is closed again after SaveFileOnDisk,
            ' whether or not the save succeeded.
            documentPathToUploadWhichIsNotOpened = listOfFilesInDirectory(0)
            objSWApp.OpenDoc(listOfFilesInDirectory(0), swDocumentTypes_e.swDocPART)
            objSWModel = objSWApp.ActiveDoc

        End If

        fileSavedSuccess = Instance.SaveFileOnDisk(documentName)

        ' Now close the document which got opened for performing uploading.
        If (documentPathToUploadWhichIsNotOpened.Length > 0) Then
            Try
                objSWApp.CloseDoc(documentPathToUploadWhichIsNotOpened)
            Catch ex As Exception

            End Try
        End If

        If Not fileSavedSuccess Then
            Return False
        End If

        'open the saved model
        objSWApp.OpenDoc(documentName, swDocumentTypes_e.swDocPART)
        objSWModel = objSWApp.ActiveDoc

        If objSWModel Is Nothing Then
            Return False
        End If

        Dim checkedModelDocName As String = ""  ' Used as the lookup to the checked model table and represents the document internally

        Dim modelDocExt As ModelDocExtension = objSWModel.Extension()
        Dim save3DExpModelPart As SaveTo3DExperienceOptions = objSWApp.GetSaveTo3DExperienceOptions()


        If modelDocExt IsNot Nothing Then


            ' Example: "C:\lib\X12.sldprt" gives the platform file name "X12", and the table key
            ' becomes "X12.sldprt".
            checkedModelDocName = System.IO.Path.GetFileNameWithoutExtension(documentName)
            save3DExpModelPart.FileName = checkedModelDocName


            checkedModelDocName = checkedModelDocName & ".sldprt"

            modelDocExt.SaveTo3DExperience(save3DExpModelPart, errors, warnings)

            plmIDOut = modelDocExt.GetPLMID()


            ' Boards are keyed in the tables without the extension, parts with it.
            If IsBoard Then
                checkedModelDocName = System.IO.Path.GetFileNameWithoutExtension(documentName)
            End If
            ' An empty cachePath after the download counts as failure. The document is closed and
            ' nothing is written to the tables.
            Instance.DownloadFileFromPlatform(plmIDOut, cachePath)
            If String.IsNullOrEmpty(cachePath) Then
                CloseActiveDoc(False)
                Return False
            End If


            AddPLMIDTo3DXTables(checkedModelDocName, plmIDOut, IsBoard)
            CloseActiveDoc(False)
            ' The local copy is deleted only once the download has succeeded; the early return
            ' above leaves it on disk.
            If IO.File.Exists(documentName) Then
                IO.File.Delete(documentName)
            End If

            If plmIDOut = "" Then
                Return False
            End If
            Return True

        End If
        Return False

    End Function

    ''' <summary>
    ''' The function saves the document using either CAD Explorer or using 3Dx ribbon based on a flag in config file. Then stores the connection between file and the platform
    ''' object ID.
    ''' </summary>
    ''' <param name="documentName"></param>
    ''' <param name="plmIDOut"></param>
    ''' <param name="IsBoard"></param>
    ''' <param name="cachePath"></param>
    ''' <returns></returns>
    Public Function SaveModelTo3DExperience(ByRef documentName As String, ByRef plmIDOut As String, ByVal IsBoard As Boolean, ByRef cachePath As String) As Boolean
        Dim errors, warnings As Integer


        objSWModel = objSWApp.ActiveDoc
        If objSWModel Is Nothing Then
            SaveModelTo3DExperience = False
            Return False
        End If

        Dim checkedModelDocName As String = ""  ' Used as the lookup to the checked model table and represents the document internally

        Try
            Dim modelDocExt As ModelDocExtension = objSWModel.Extension()
            Dim save3DExpModelPart As SaveTo3DExperienceOptions = objSWApp.GetSaveTo3DExperienceOptions()

            If modelDocExt IsNot Nothing Then

                ' Example: "C:\lib\X12.sldprt" gives the platform file name "X12", and the table
                ' key becomes "X12.sldprt".
                checkedModelDocName = System.IO.Path.GetFileNameWithoutExtension(documentName)
                save3DExpModelPart.FileName = checkedModelDocName

                checkedModelDocName = checkedModelDocName & ".sldprt"

                'Over time, the save3DExperience logic has degraded. Now, some times it works, someOtimes it throws an error (for unknown reasons).
                'So, we added Method C (using CAD Explorer) as fallback and depending on a configuration of if Method C will be utilized, SaveTo3DExperience api or Method C is called.
                '-----------------------------------------------------------------------------------------------
                'Inside SaveModelTo3DExperience(), Inside the try block of Method A,
                'which uses the SaveTo3DExperience function from SOLIDWORKS API, if this fails for some reason, the logic will end up in
                '-------------------------------------------------------------------------------------------------
                'the catch block of the function. In the catch block, there is a call to method our that handles the same functionality
                'using CAD Explorer (Method C). It is a long unconventional process that we want to avoid as much as possible.
                'We cannot avoid that, however, we will be logging a variable to determine if this was used in the last session.
                'We will have 3 log files of R-1, R-2 and R-3 style. If R-2 file exists, then the variable of last session will be stored as false
                'otherwise it will be true. This variable will then be used to determine whether to try using Method A first or not

                If methodAFailing And Not methodBFailing Then
                    ' Once Method A has failed on this instance and Method B has not, Method A is
                    ' skipped by throwing straight into the catch block, where Method B is tried.
                    Throw New Exception
                End If

                WriteLogFileData(" Calling SaveTo3DExperience() from Try block of SaveModelTo3DExperience() for MethodA")

                modelDocExt.SaveTo3DExperience(save3DExpModelPart, errors, warnings)

                WriteLogFileData(" Finished Method A SaveTo3DExperience() from Try block of SaveModelTo3DExperience() for MethodA")

                plmIDOut = modelDocExt.GetPLMID()


                ' Boards are keyed in the tables without the extension, parts with it.
                If IsBoard Then
                    checkedModelDocName = System.IO.Path.GetFileNameWithoutExtension(documentName)
                End If
                ' An empty cachePath after the download counts as failure. The document is closed
                ' and nothing is written to the tables.
                Instance.DownloadFileFromPlatform(plmIDOut, cachePath)
                If String.IsNullOrEmpty(cachePath) Then
                    CloseActiveDoc(False)
                    Return False
                End If


                AddPLMIDTo3DXTables(checkedModelDocName, plmIDOut, IsBoard)
                CloseActiveDoc(False)
                If plmIDOut = "" Then
                    Return False
                End If
                Return True

            End If

        Catch ex As Exception

            ' Set before any fallback runs, so every later call on this instance skips Method A
            ' until Method B also fails.
            methodAFailing = True

            WriteLogFileData("Inside Catch block of SaveModelTo3Dexperience()")

            Try

                ' Once Method B has failed, it is skipped and control passes straight to Method C
                ' in the catch below.
                If methodBFailing Then
                    Throw New Exception
                End If

                Dim uploaded As Boolean = True

                WriteLogFileData("Inside Try block of SaveModelTo3Dexperience(), Method B Started.")

                uploaded = UploadModelTo3dExperiecne(documentName, plmIDOut, IsBoard, cachePath)

                If uploaded = False Then
                    ' Recording the failure makes later calls skip Method B; the throw hands this
                    ' call on to Method C.
                    methodBFailing = True

                    Throw New Exception
                Else
                    If plmIDOut = "" Then
                        Return False
                    End If
                    WriteLogFileData("Method B Successful.")
                    Return True
                End If
            Catch ex2 As Exception


                ' Set even when the throw came from the deliberate skip above. With both flags
                ' True, later calls try Method A again, because the skip at the top needs Method B
                ' not to be failing.
                methodBFailing = True

                WriteLogFileData("Inside second Catch block of SaveModelTo3Dexperience()")

                If uploadedfilePath IsNot Nothing Then

                    WriteLogFileData("Inside Try block of SaveModelTo3Dexperience(), Method C Started.")


                    ' Method C saves nothing itself. It reads the PLM ID of the first .sldprt in
                    ' the most recently written subfolder of uploadedfilePath.
                    Dim listOfDirectoriesInsideCacheFolder() As String = Directory.GetDirectories(uploadedfilePath)
                    Dim latestCadExplorerFolder As String = ""
                    For Each dir As String In listOfDirectoriesInsideCacheFolder
                        If latestCadExplorerFolder.Length = 0 Then
                            latestCadExplorerFolder = dir
                        ElseIf Directory.GetLastWriteTime(dir) > Directory.GetLastWriteTime(latestCadExplorerFolder) Then
                            latestCadExplorerFolder = dir
                        End If
                    Next

                    Dim listOfFilesInDirectory() As String = Directory.GetFiles(latestCadExplorerFolder, "*.sldprt")
                    If listOfFilesInDirectory.Count = 0 Then
                        Return False
                    End If
                    objSWApp.OpenDoc(listOfFilesInDirectory(0), swDocumentTypes_e.swDocPART)
                    objSWModel = objSWApp.ActiveDoc
                    Dim modelDocExt As ModelDocExtension = objSWModel.Extension()
                    If modelDocExt IsNot Nothing Then
                        plmIDOut = modelDocExt.GetPLMID()

                        If IsBoard Then
                            checkedModelDocName = System.IO.Path.GetFileNameWithoutExtension(documentName)
                        End If
                        ' An empty cachePath after the download counts as failure, as in Methods A
                        ' and B.
                        Instance.DownloadFileFromPlatform(plmIDOut, cachePath)
                        If String.IsNullOrEmpty(cachePath) Then
                            CloseActiveDoc(False)
                            Return False
                        End If


                        AddPLMIDTo3DXTables(checkedModelDocName, plmIDOut, IsBoard)
                        CloseActiveDoc(False)
                        If plmIDOut = "" Then
                            Return False
                        End If
                        WriteLogFileData("Method C Successful.")
                        Return True

                    Else
                        Return False
                    End If

                End If


            End Try
        End Try
        Return False


    End Function


    ''' <summary>
    ''' Description: Saves the active document. When the 3DEXPERIENCE option is set
    '''              the document is saved to the platform with SaveModelTo3DExperience,
    '''              otherwise it is saved to disk in the current version.
    ''' </summary>
    ''' <returns>True, false to indicate how function ran</returns>
    Public Function SaveActivePartDoc(ByRef PathIn As String, CloseDoc As Boolean, ByRef plmIDOut As String, Optional IsBoard As Boolean = False) As Boolean
        Dim lErrors As Long, lWarnings As Long

        Try
            If objSWModel Is Nothing Then
                Return False
            End If

            If PathIn = "" Then
                ' An empty PathIn means the model is saved to its own current path.
                PathIn = objSWModel.GetPathName()
            End If

            If cwOPTDEF.clsOptions.Instance.IsSwXDotWorks Then
                Dim idealCachePath As String = ""
                ' On this path CloseDoc has no effect. PathIn comes back holding the download
                ' location, and it is empty when the platform save failed.
                Dim saved As Boolean = SaveModelTo3DExperience(PathIn, plmIDOut, IsBoard, idealCachePath)
                PathIn = idealCachePath
                Return saved
            Else
                Dim saved As Boolean = objSWModel.SaveAs4(PathIn, swSaveAsVersion_e.swSaveAsCurrentVersion, swSaveAsOptions_e.swSaveAsOptions_Silent, lErrors, lWarnings)
                If CloseDoc Then
                    ' Closes by PathIn, so the document saved to a new path is the one closed.
                    objSWApp.CloseDoc(PathIn)
                End If

                Return saved
            End If


        Catch
            Return False
        End Try

    End Function

    Public Function GetComponentFromUDT(ByVal componentPath As String, ByVal ComponentsIn As cwUDTDEF.clsBaseComponent()) As clsBaseComponent


        For Each component As clsBaseComponent In ComponentsIn
            ' The match ignores case. The first matching component wins, and Nothing is returned
            ' when none match.
            If component.CADPath.ToUpper() = componentPath.ToUpper() Then
                Return component
            End If
        Next

        Return Nothing

    End Function

    Public Function MoveComponents3(ByVal AssemblyOrientation As Byte,
                                    ByVal ComponentsIn As Object,
                                    ByVal UDTComponents() As cwUDTDEF.clsBaseComponent,
                                    ByVal SystemName As String) As Boolean

        ' Indices 0 to 15 hold the 16 values that MathUtility.CreateTransform takes.
        Dim pInTransform(15) As Double
        Dim MathUtility As SolidWorks.Interop.sldworks.MathUtility = objSWApp.GetMathUtility
        Dim oComp As SolidWorks.Interop.sldworks.Component2
        Dim swFeature As SolidWorks.Interop.sldworks.Feature
        Dim componentIndex As Integer = 0
        Dim nIndex As Integer
        Dim blnIsMirroredIn As Boolean = clsOptions.Instance.IsUndersideRotationClockwise(SystemName)
        Dim LogString As String = ""
        Dim count As Integer = 1


        'This code is to move the Instances properly

        Try
            ' The progress bar counts components, not instances.
            StartSWProgressBar(UDTComponents.Count)

            For Each udtComponent As clsBaseComponent In UDTComponents
                LogString = cwLanguage.clsLanguage.langStr(2411, count.ToString, UDTComponents.Count.ToString)
                RaiseEvent SendFeedback(LogString, 0)
                RaiseEvent SendProgress(count, UDTComponents.Count)
                UpdateSWProgressBar(count)
                count += 1

                For nIndex = 0 To udtComponent.nInstances - 1

                    If udtComponent.Instances(nIndex).filterStatus = clsInstance.enmFilterStatus.FILTER_OK Then
                        Try
                            ' componentIndex advances only for FILTER_OK instances. ComponentsIn must
                            ' therefore list components in the same order as the filtered
                            ' instances, walked component by component.
                            oComp = ComponentsIn(componentIndex)
                            swFeature = oComp.FeatureByName(clsOptions.Instance.UCSName)
                        Catch ex As Exception
                            ' If the component lookup or FeatureByName throws, the instance falls
                            ' through to the plain transform branch.
                            swFeature = Nothing
                        End Try

                        'If the SPY part has been isolated for the current SW version then use the UCS to transform its position
                        If swFeature IsNot Nothing Then

                            ' With the UCS feature, the instance transform is multiplied onto the
                            ' existing transform, so the UCS offset already on the component is
                            ' kept.
                            udtComponent.Orientation = enmOrientation.Cabinet
                            udtComponent.HasCWX = True

                            'Getting the transform for spy which needs to be multiplied with cwd instance transform
                            'to change the origin from cwd<version> to spy<version>
                            pInTransform = udtComponent.Instances(nIndex).GetTransform(AssemblyOrientation, blnIsMirroredIn)

                            'apply the transformation via the UCS that we populated into the pInTransform array so that the Spy part's can be transformed properly. 
                            oComp.Transform2 = oComp.Transform2.Multiply(MathUtility.CreateTransform(pInTransform))

                            ' clean up the pointer
                            swFeature = Nothing


                        ElseIf Not udtComponent.Instances(nIndex).Changed = clsInstance.InstanceChanged.POSITION_CHANGED Then
                            ' Without the UCS feature the instance transform replaces the current
                            ' one. Instances marked POSITION_CHANGED keep their current placement.
                            pInTransform = udtComponent.Instances(nIndex).GetTransform(AssemblyOrientation, blnIsMirroredIn)
                            oComp.Transform2 = MathUtility.CreateTransform(pInTransform)
                        End If
                        componentIndex += 1
                    End If
                Next nIndex

            Next udtComponent
            EndSWProgressBar()
            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

#End Region


End Class
