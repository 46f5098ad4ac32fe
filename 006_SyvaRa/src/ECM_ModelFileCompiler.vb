' Finds, loads and saves ECM application files and the models inside them, and holds process-wide
' settings such as a schema version for each motor product type. The enumeration methods gather
' candidate files, pass each one to LoadApplicationInfo, keep the infos that load and match the
' filter, and sort them with ECM_Application_Info_Comparer. LoadApplication turns an info into a
' full ECM_Application. SaveModel combines the two: it reloads the application already on disk,
' replaces the model of the same name and writes the file back through SaveApplication.
' GetAppInfoForGUID finds an application by searching file text for a GUID. Shared members are
' global state, so a value set by one caller is seen by every other.
Imports ECM_Toolbox_Exception_Lib

Imports System.IO
Imports System.Linq
Imports System.Xml.Serialization
Imports System.Math
Imports ECM_Logger

Public Class ECM_ModelFileCompiler

    ''' <summary>
    ''' Storage slots behind SchemaVersion, used only through that property. Which product type each
    ''' slot serves is set by the property's Select Case, not by the number in the field name.
    ''' </summary>
    Private Shared m_schema_version As String
    Private Shared m_schema_version_0 As String
    Private Shared m_schema_version_1 As String
    Private Shared m_schema_version_2 As String
    Private Shared m_schema_version_5 As String
    Private Shared m_schema_version_7 As String
    Private Shared m_schema_version_8 As String
    Private Shared m_schema_version_9 As String
    Private Shared m_schema_version_10 As String
    Private Shared m_schema_version_11 As String
    Private Shared m_schema_version_12 As String
    Private Shared m_schema_version_13 As String
    Private Shared m_schema_version_14 As String
    Private Shared m_schema_version_22 As String
    Private Shared m_schema_version_24 As String
    Private Shared m_schema_version_25 As String
    Private Shared m_schema_version_26 As String
    Private Shared m_schema_version_27 As String
    Private Shared m_schema_version_28 As String

    Public Const HIGHEST_SCHEMA_VERSION_KNOWN As String = "16"

    ''' <summary>
    ''' Keeps a separate schema version for each product type listed in the Select Case. The getter
    ''' and setter send each type to the same field, so a value written for ECM_CR142_ICE is read
    ''' back from m_schema_version_2. Calling it without an argument (NONE), or with any type not
    ''' listed, uses the shared m_schema_version slot. If you add a product type, add it to both
    ''' blocks or its reads and writes will land in different slots.
    ''' </summary>
    Public Shared Property SchemaVersion(Optional ByVal MPT As UserMemory.ProductTypes = UserMemory.ProductTypes.NONE) As String
        Get
            Select Case MPT
                Case UserMemory.ProductTypes.ECM_3_0
                    Return m_schema_version_9
                Case UserMemory.ProductTypes.ECM_5_0
                    Return m_schema_version_0
                Case UserMemory.ProductTypes.ECM_59
                    Return m_schema_version_1
                Case UserMemory.ProductTypes.ECM_CR142_ICE
                    Return m_schema_version_2
                Case UserMemory.ProductTypes.ECM_CR142_Lorrovex
                    Return m_schema_version_8
                Case UserMemory.ProductTypes.ECM_CR59_ICE
                    Return m_schema_version_5
                Case UserMemory.ProductTypes.ECM_CR59_Lorrovex
                    Return m_schema_version_12
                Case UserMemory.ProductTypes.ECM_WD
                    Return m_schema_version_11
                Case UserMemory.ProductTypes.SAMM
                    Return m_schema_version_14
                Case UserMemory.ProductTypes.X13
                    Return m_schema_version_7
                Case UserMemory.ProductTypes.X13HV
                    Return m_schema_version_13
                Case UserMemory.ProductTypes.ECM_142R
                    Return m_schema_version_10
                Case UserMemory.ProductTypes.ENDURA
                    Return m_schema_version_22
                Case UserMemory.ProductTypes.DEC_Star
                    Return m_schema_version_24
                Case UserMemory.ProductTypes.ENDURA_PRO
                    Return m_schema_version_26
                Case UserMemory.ProductTypes.SYMAX_I56
                    Return m_schema_version_27
                Case UserMemory.ProductTypes.MPT_28
                    Return m_schema_version_28
                Case Else
                    Return m_schema_version
            End Select
        End Get
        Set(ByVal value As String)
            Select Case MPT
                Case UserMemory.ProductTypes.ECM_3_0
                    m_schema_version_9 = value
                Case UserMemory.ProductTypes.ECM_5_0
                    m_schema_version_0 = value
                Case UserMemory.ProductTypes.ECM_59
                    m_schema_version_1 = value
                Case UserMemory.ProductTypes.ECM_CR142_Lorrovex
                    m_schema_version_8 = value
                Case UserMemory.ProductTypes.ECM_CR59_ICE
                    m_schema_version_5 = value
                Case UserMemory.ProductTypes.ECM_CR59_Lorrovex
                    m_schema_version_12 = value
                Case UserMemory.ProductTypes.ECM_CR142_ICE
                    m_schema_version_2 = value
                Case UserMemory.ProductTypes.ECM_WD
                    m_schema_version_11 = value
                Case UserMemory.ProductTypes.SAMM
                    m_schema_version_14 = value
                Case UserMemory.ProductTypes.X13
                    m_schema_version_7 = value
                Case UserMemory.ProductTypes.X13HV
                    m_schema_version_13 = value
                Case UserMemory.ProductTypes.ECM_142R
                    m_schema_version_10 = value
                Case UserMemory.ProductTypes.ENDURA
                    m_schema_version_22 = value
                Case UserMemory.ProductTypes.DEC_Star
                    m_schema_version_24 = value
                Case UserMemory.ProductTypes.ENDURA_PRO
                    m_schema_version_26 = value
                Case UserMemory.ProductTypes.SYMAX_I56
                    m_schema_version_27 = value
                Case UserMemory.ProductTypes.MPT_28
                    m_schema_version_28 = value
                Case Else
                    m_schema_version = value
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Public shared fields hold one value for the whole process, so every instance and every
    ''' caller sees the same value.
    ''' </summary>
    Public Shared Customer As String
    Public Shared AlternativeNames As List(Of String)
    Public Shared ForeignProgramAllowed As Boolean = False
    Public Shared ZALVOLORUser As Boolean = False
    Public Shared MotorProductType As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the application infos found in strDirPath, scanning subfolders too when
    ''' searchSubdirectories is set. Files with the current extension are read first and files with
    ''' the legacy extension after them. The sort at the end sets the final order, so the read order
    ''' does not matter.
    ''' </summary>
    Public Function EnumerateECMX13Applications(ByVal strDirPath As String, _
                                                ByVal plantFilter As String, _
                                                ByVal searchSubdirectories As Boolean) As ECM_Application_Infos

        Dim retVal As New ECM_Application_Infos

        Try
            ' The scan runs only when Dir finds a match for the path. Otherwise the method returns
            ' an empty, sorted list without throwing.
            If Dir(strDirPath, FileAttribute.Directory) <> "" Then
                Dim dirObj As New DirectoryInfo(strDirPath)
                Dim appInfoObj As ECM_Application_Info = Nothing
                If searchSubdirectories Then
                    For Each fileObj As FileInfo In dirObj.GetFiles("*." & ECM_Application.AppFileType, _
                                                                    SearchOption.AllDirectories)
                        Dim fileName As String = fileObj.Name
                        Dim filePath As String = fileObj.DirectoryName
                        Try
                            ' The file's own folder is passed, so LoadApplicationInfo finds the
                            ' file directly and does not search subfolders again.
                            appInfoObj = LoadApplicationInfo(filePath, fileName, plantFilter)

                            ' Nothing means the info loader rejected the file, for example when it
                            ' does not match plantFilter. Such files are skipped without raising
                            ' an error.
                            If appInfoObj IsNot Nothing Then
                                retVal.Add(appInfoObj)
                            End If
                        Catch ex As Exception
                            'do nothing
                        End Try
                    Next

                    For Each fileObj As FileInfo In dirObj.GetFiles("*." & ECM_Application.AppLegacyFileType, _
                                                                    SearchOption.AllDirectories)
                        Dim fileName As String = fileObj.Name
                        Dim filePath As String = fileObj.DirectoryName
                        Try
                            appInfoObj = LoadApplicationInfo(filePath, fileName, plantFilter)

                            If appInfoObj IsNot Nothing Then
                                retVal.Add(appInfoObj)
                            End If
                        Catch ex As Exception
                            'do nothing
                        End Try
                    Next
                Else
                    For Each fileObj As FileInfo In dirObj.GetFiles("*." & ECM_Application.AppFileType)
                        Dim fileName As String = fileObj.Name
                        Dim filePath As String = fileObj.DirectoryName
                        Try
                            appInfoObj = LoadApplicationInfo(filePath, fileName, plantFilter)

                            If appInfoObj IsNot Nothing Then
                                retVal.Add(appInfoObj)
                            End If
                        Catch ex As Exception
                            'do nothing
                        End Try
                    Next

                    For Each fileObj As FileInfo In dirObj.GetFiles("*." & ECM_Application.AppLegacyFileType)
                        Dim fileName As String = fileObj.Name
                        Dim filePath As String = fileObj.DirectoryName
                        Try
                            appInfoObj = LoadApplicationInfo(filePath, fileName, plantFilter)

                            If appInfoObj IsNot Nothing Then
                                retVal.Add(appInfoObj)
                            End If
                        Catch ex As Exception
                            'do nothing
                        End Try
                    Next
                End If
            End If
        Catch ex As Exception
            ' Any failure outside the per-file handlers is rethrown as a
            ' ModelFileCompilerException that names only the folder. Per-file load errors are
            ' swallowed above, so one bad file does not stop the whole scan.
            Throw New ModelFileCompilerException("Attempt to enumerate applications which do not exist. Dir: " & strDirPath)
        End Try

        Dim comparer As New ECM_Application_Info_Comparer
        retVal.Sort(comparer)

        Return retVal

    End Function

    ' Loads the info for appropriate apps - looking at the modelFile
    Public Function EnumerateECMApplications(ByVal strDirPath As String, _
                                             ByVal plantFilter As String, _
                                             ByVal MotorProductTypes() As UserMemory.ProductTypes, _
                                             Optional ByRef objFilesInDirectoryToScan As FileInfo() = Nothing, _
                                             Optional ByRef lstFailedToLoadFilenames As List(Of String) = Nothing _
                                             ) As ECM_Application_Infos

        Dim retVal As New ECM_Application_Infos

        ' The list is passed ByRef and created here when it is missing, so the caller always gets
        ' back the names of files that could not be loaded. A name is added at most once.
        If lstFailedToLoadFilenames Is Nothing Then
            lstFailedToLoadFilenames = New List(Of String)
        End If

        Try
            'Only enumerate specified applications
            If Not objFilesInDirectoryToScan Is Nothing Then
                For Each objFileInDirectoryToScan As FileInfo In objFilesInDirectoryToScan
                    Dim fileName As String = objFileInDirectoryToScan.Name
                    Dim filePath As String = objFileInDirectoryToScan.DirectoryName
                    Try
                        Dim appInfoObj As ECM_Application_Info = LoadApplicationInfo(filePath, fileName, plantFilter)

                        If appInfoObj IsNot Nothing Then
                            ' Enum.Parse throws when the stored product type is not a ProductTypes
                            ' name. The inner Catch then records that file as failed. A file that
                            ' loads but belongs to a product type that was not requested is
                            ' neither returned nor recorded as failed.
                            If MotorProductTypes.Contains(
                                    CType([Enum].Parse(GetType(UserMemory.ProductTypes), appInfoObj.MotorProductType), UserMemory.ProductTypes)) Then
                                retVal.Add(appInfoObj)

                            ElseIf MotorProductTypes.Contains(UserMemory.ProductTypes.ENDURA_PRO) AndAlso
                                   (appInfoObj.MotorProductType = UserMemory.ProductTypes.LUMENA OrElse
                                    appInfoObj.MotorProductType = UserMemory.ProductTypes.EnduraM_CR59) Then
                                'Correction for legacy Endura apps
                                retVal.Add(appInfoObj)
                            End If

                        ElseIf Not lstFailedToLoadFilenames.Contains(objFileInDirectoryToScan.Name) Then
                            lstFailedToLoadFilenames.Add(objFileInDirectoryToScan.Name)
                        End If

                    Catch ex As Exception
                        If Not lstFailedToLoadFilenames.Contains(objFileInDirectoryToScan.Name) Then
                            lstFailedToLoadFilenames.Add(objFileInDirectoryToScan.Name)
                        End If
                    End Try
                Next
            End If

        Catch ex As Exception
            Throw New ModelFileCompilerException("Attempt to enumerate applications which do not exist. Dir: " & strDirPath)
        End Try

        Dim comparer As New ECM_Application_Info_Comparer
        retVal.Sort(comparer)

        Return retVal

    End Function

    ''' <summary>
    ''' The existence check comes before the Try, so a missing file produces its own message. Any
    ''' error during Load is wrapped together with the full text of the inner exception. MapPath
    ''' goes to the ECM_Application constructor, and the plant filter comes from appInfo.
    ''' </summary>
    Public Function LoadApplication(ByVal appInfo As ECM_Application_Info, _
                                    Optional ByVal MapPath As String = "") As ECM_Application

        If Not File.Exists(appInfo.FileSpec) Then
            Throw New ModelFileCompilerException("Attempt to load application which does not exist. " & appInfo.FileSpec)
        End If

        Dim ECM_App As New ECM_Application(MapPath)
        Try
            ECM_App.Load(appInfo.FileSpec, appInfo.PlantFilter)
        Catch ex As Exception
            Throw New ModelFileCompilerException("Unable to load the following application: " & appInfo.FileSpec & vbNewLine & vbNewLine & "Details follow: " & ex.ToString)
        End Try

        Return ECM_App
    End Function

    ''' <summary>
    ''' Looks for strAppName in strDirPath first. If it is not there, every subfolder at any depth
    ''' is searched and the first match in GetDirectories order is used. Returns Nothing when
    ''' ECM_Application_Info.Load returns False.
    ''' </summary>
    Public Function LoadApplicationInfo(ByVal strDirPath As String, _
                                        ByVal strAppName As String, _
                                        ByVal plantFilter As String) As ECM_Application_Info

        Dim strFullFileSpec As String = Path.Combine(strDirPath, strAppName)

        ' If file in dir path and subsequently subdirectories, grab fullfilespec
        If Not File.Exists(strFullFileSpec) Then
            ' Directory.GetDirectories throws when strDirPath itself does not exist. That error is
            ' not inside the Try, so it reaches the caller unwrapped.
            For Each subDirPath As String In Directory.GetDirectories(strDirPath, "*", SearchOption.AllDirectories)
                Dim tmpFullFileSpec As String = Path.Combine(subDirPath, strAppName)
                If File.Exists(tmpFullFileSpec) Then
                    strFullFileSpec = tmpFullFileSpec
                    Exit For
                End If
            Next

            If Not File.Exists(strFullFileSpec) Then
                ' This exception is raised before the Try, so callers get it as it is and not as
                ' the generic "Unable to load" message.
                Throw New ModelFileCompilerException("Attempt to load application which does not exist. " & strFullFileSpec)
            End If
        End If

        Dim retVal As New ECM_Application_Info
        Try
            If retVal.Load(strFullFileSpec, plantFilter) Then
                Return retVal
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Only the file path is kept in this message. The inner exception is not attached.
            Throw New ModelFileCompilerException("Unable to load the following application: " & strFullFileSpec)
        End Try

    End Function

    ''' <summary>
    ''' Writes App back to the file named by its own Info.FileSpec. The model name and GUID are
    ''' passed on to ECM_Application.Save unchanged.
    ''' </summary>
    Public Sub SaveApplication(ByRef App As ECM_Application, _
                               Optional ModelName As String = "", _
                               Optional NewGUID As String = "")

        ' Passes the file to be saved with overwrite.
        App.Save(App.Info.FileSpec, ModelName, NewGUID)

    End Sub

    ' remove old model
    Public Sub SaveModel(ByVal App As ECM_Application, _
                         ByVal Mdl As ECM_Model, _
                         Optional ByVal MapPath As String = "")

        Dim AppName As String

        AppName = App.Info.AppName

        ' Directory.Exists internally handles relative directory paths.
        If Not Directory.Exists(Path.GetDirectoryName(App.Info.FileSpec)) Then
            ' Fails before anything is read or written when the target folder is missing.
            Throw New DirectoryNotFoundException("Unable to save model " & Mdl.MdlName & " to application " & App.Info.AppName & _
                ". Folder " & Path.GetDirectoryName(App.Info.FileSpec) & " does not exist.")
        End If

        ' Get the app if it exists
        Dim appNew As ECM_Application
        Dim appInfo As ECM_Application_Info
        If File.Exists(App.Info.FileSpec) Then
            Dim fileName As String = System.IO.Path.GetFileName(App.Info.FileSpec)
            Dim filePath As String = System.IO.Path.GetDirectoryName(App.Info.FileSpec)
            ' An empty plant filter is passed so that the loader does not leave out any model of
            ' the stored application.
            appInfo = LoadApplicationInfo(filePath, fileName, "")

            If IsNothing(appInfo) Then
                appNew = App
            Else
                appNew = LoadApplication(appInfo, MapPath)
                appNew.Info = appInfo
                ' The reloaded info replaces the one on disk, but CustomerID is taken from the
                ' caller's App. This keeps the caller's customer in the saved file.
                appNew.Info.CustomerID = App.Info.CustomerID
            End If

        Else
            appNew = App
        End If

        ' If a model with Mdl.MdlName exists in appNew, remove it
        For Each m As ECM_Model In appNew.Models
            ' Exit For follows the Remove straight away. Moving to the next item after changing
            ' the collection would make its enumerator throw. Only the first model with a matching
            ' name is removed.
            If m.MdlName = Mdl.MdlName Then
                appNew.Models.Remove(m)
                Exit For
            End If
        Next

        ' add mdl to appNew and save
        appNew.Models.Add(Mdl)
        ' The model name and the default empty NewGUID go on to ECM_Application.Save, together
        ' with the merged application.
        SaveApplication(appNew, Mdl.MdlName)

    End Sub

    ''' <summary>
    ''' Reads the full text of every file under Path, at any depth, and loads the application info
    ''' of the first file whose text contains GUIDValue. Any exception during the search, such as an
    ''' unreadable file, makes the whole call return Nothing. The parameter named Path hides
    ''' System.IO.Path, so that class has to be written out in full inside this method.
    ''' </summary>
    Public Function GetAppInfoForGUID(ByVal Path As String, ByVal GUIDValue As String) As ECM_Application_Info
        Try
            If Not Directory.Exists(Path) Then
                Return Nothing
            End If

            Dim dirInfo As New DirectoryInfo(Path)
            Dim fileInfoA() As FileInfo = dirInfo.GetFiles("*", System.IO.SearchOption.AllDirectories)

            ' No files under the folder means there is nothing to search.
            If fileInfoA.Length < 1 Then
                Return Nothing
            End If

            Dim AppFileName As String = String.Empty
            For Each fileInfo As FileInfo In fileInfoA
                Dim txtRdr As TextReader = fileInfo.OpenText
                Dim TempStr As String
                TempStr = txtRdr.ReadToEnd
                ' The first file whose text holds the GUID anywhere is taken.
                If TempStr.IndexOf(GUIDValue) >= 0 Then
                    AppFileName = fileInfo.FullName
                    txtRdr.Close()
                    Exit For
                End If
                txtRdr.Close()
            Next

            ' A app with that guid does not exist.
            If AppFileName = "" Then
                Return Nothing
            End If

            Dim appInf As New ECM_Application_Info
            ' The folder and name of the file that holds the GUID are passed on, so that exact
            ' file is loaded.
            appInf = LoadApplicationInfo(System.IO.Path.GetDirectoryName(AppFileName), System.IO.Path.GetFileName(AppFileName), "")

            ' This can still be Nothing when the matching file is rejected by
            ' ECM_Application_Info.Load.
            Return appInf

        Catch
            Return Nothing
        End Try
    End Function
End Class

''' <summary>
''' Adds no members to ArrayList, so items are stored and returned as Object and any type can be put
''' in the list.
''' </summary>
Public Class ECM_Models
    Inherits ArrayList

End Class
