Imports ECM_Toolbox_Exception_Lib
Imports System.IO
Imports System.Math

Public Class ModelFileCompiler

  ' This class allows the inspection and editing of model data: it enumerates, loads and saves
  ' applications and their models.

#Region " Constructors "

  Public Sub New()

  End Sub

#End Region

#Region " Methods "

#Region " Host Pathing Methods "

    Public Shared Customer As String
    Public Shared SchemaVersion As String

    Public Shared ForeignProgramAllowed As Boolean = False
    Public Shared ZALVOLORUser As Boolean = False

#End Region

    Public Shared MotorProductType As String

#Region " Utility Methods "

#Region " Load/Enumerate ECM X13 x.13.app files methods "

  ''' <summary>
  ''' Lists both current and legacy app files. A path Dir does not find gives an empty result, not
  ''' an error.
  ''' </summary>
  Public Function EnumerateECMX13Applications(ByVal strDirPath As String, ByVal plantFilter As String) As ECM_Application_Infos


    ' returns all ECM apps in strDirPath.  This is a dirt directory.
    ' It is used by OBJExplore to get a list of existing app names.

    Dim appInfos As New ECM_Application_Infos
    Dim strFilePath As String

    Try


        If (Dir(strDirPath, FileAttribute.Directory) <> "") Then

            Dim appInf As ECM_Application_Info

            'enumerate all the files in the specified folder with an extension of "x.13.app"
          Dim dirInfo As New IO.DirectoryInfo(strDirPath)
          ' Apps for which LoadApplicationInfo returns Nothing, e.g. excluded by plantFilter, are
          ' skipped.
          For Each fInfo As IO.FileInfo In dirInfo.GetFiles("*." & ECM_Application.AppFileType)

          'for each file we find, add it's path+file info to the array
          strFilePath = fInfo.FullName

          appInf = LoadApplicationInfo(strFilePath, plantFilter)

          If Not appInf Is Nothing Then
            appInfos.Add(appInf)
          End If

        Next

          'can also be called to read .app files (used only for reading by old systems)
          'enumerate all the files in the specified folder with an extension of "x.app"
          For Each fInfo As IO.FileInfo In dirInfo.GetFiles("*." & ECM_Application.AppLegacyFileType)

            'for each file we find, add it's path+file info to the array
            strFilePath = fInfo.FullName

            appInf = LoadApplicationInfo(strFilePath, plantFilter)

            If Not appInf Is Nothing Then
              appInfos.Add(appInf)
            End If

          Next

        End If

    Catch
        ' Any failure, including one bad app file, aborts the whole listing with this one message
        ' and no inner exception.
        Throw New ModelFileCompilerException("Attempt to enumerate applications which do not exist. Dir: " + strDirPath)
    End Try

    Return appInfos

    End Function

  ''' <summary>
  ''' Keeps only apps whose MotorProductType string equals the enum's integer value, e.g. a value of
  ''' 3 matches "3".
  ''' </summary>
  Public Function EnumerateECMApplications(ByVal strDirPath As String, ByVal plantFilter As String, ByVal MotorProductType As UserMemory.ProductTypes) As ECM_Application_Infos


    ' returns all ECM apps in strDirPath. This is a dirt directory.
    ' It is used by OBJExplore to get a list of existing app names.

    Dim appInfos As New ECM_Application_Infos
    Dim strFilePath As String

    Try

      If (Dir(strDirPath, FileAttribute.Directory) <> "") Then

        Dim appInf As ECM_Application_Info

        'enumerate all the files in the specified folder with an extension of "x.app"
        Dim dirInfo As New IO.DirectoryInfo(strDirPath)
        For Each fInfo As IO.FileInfo In dirInfo.GetFiles("*." & ECM_Application.AppFileType)

          'for each file we find, add it's path+file info to the array
          strFilePath = fInfo.FullName

          appInf = LoadApplicationInfo(strFilePath, plantFilter)

          'Only add the files of the requested product type.
          If appInf IsNot Nothing AndAlso _
            appInf.MotorProductType = Convert.ToString(CInt(MotorProductType)) Then
            appInfos.Add(appInf)
          End If

        Next

        'can also be called to read .app files (used only for reading by old systems)
        'enumerate all the files in the specified folder with an extension of "x.app"
        For Each fInfo As IO.FileInfo In dirInfo.GetFiles("*." & ECM_Application.AppLegacyFileType)

          'for each file we find, add it's path+file info to the array
          strFilePath = fInfo.FullName

          appInf = LoadApplicationInfo(strFilePath, plantFilter)

          If appInf IsNot Nothing AndAlso _
            appInf.MotorProductType = Convert.ToString(CInt(MotorProductType)) Then
            appInfos.Add(appInf)
          End If

        Next

      End If

    Catch
      Throw New ModelFileCompilerException("Attempt to enumerate applications which do not exist. Dir: " + strDirPath)
    End Try

    Return appInfos

  End Function

  ''' <summary>
  ''' Keeps only apps whose MotorProductType is the empty string, i.e. apps with no product type.
  ''' </summary>
  Public Function EnumerateECMApplications(ByVal strDirPath As String, ByVal plantFilter As String) As ECM_Application_Infos


    ' returns all ECM apps in strDirPath. This is a dirt directory.
    ' It is used by OBJExplore to get a list of existing app names.

    Dim appInfos As New ECM_Application_Infos
    Dim strFilePath As String

    Try

      If (Dir(strDirPath, FileAttribute.Directory) <> "") Then

        Dim appInf As ECM_Application_Info

        'enumerate all the files in the specified folder with an extension of "x.app"
        Dim dirInfo As New IO.DirectoryInfo(strDirPath)
        For Each fInfo As IO.FileInfo In dirInfo.GetFiles("*." & ECM_Application.AppFileType)

          'for each file we find, add it's path+file info to the array
          strFilePath = fInfo.FullName

          appInf = LoadApplicationInfo(strFilePath, plantFilter)

          'Only add the files without a product type.
          If appInf IsNot Nothing AndAlso _
            appInf.MotorProductType = "" Then
            appInfos.Add(appInf)
          End If

        Next

        'can also be called to read .app files (used only for reading by old systems)
        'enumerate all the files in the specified folder with an extension of "x.app"
        For Each fInfo As IO.FileInfo In dirInfo.GetFiles("*." & ECM_Application.AppLegacyFileType)

          'for each file we find, add it's path+file info to the array
          strFilePath = fInfo.FullName

          appInf = LoadApplicationInfo(strFilePath, plantFilter)

          If appInf IsNot Nothing AndAlso _
            appInf.MotorProductType = "" Then
            appInfos.Add(appInf)
          End If

        Next

      End If

    Catch
      Throw New ModelFileCompilerException("Attempt to enumerate applications which do not exist. Dir: " + strDirPath)
    End Try

    Return appInfos

  End Function

#End Region

  ''' <summary>
  ''' Throws if the file is missing. Load failures are rethrown with the full original exception
  ''' text in the message.
  ''' </summary>
  Public Function LoadApplication(ByVal appInfo As ECM_Application_Info, ByVal MapPath As String) As ECM_Application

    'Added so caller does not have to check that it exists
    If Not File.Exists(appInfo.FileSpec) Then
      Throw New ModelFileCompilerException("Attempt to load application which does not exist. " + appInfo.FileSpec)
    End If

    Dim ECMApp As New ECM_Application(MapPath)
    Try

      ECMApp.Load(appInfo.FileSpec, appInfo.PlantFilter)
    Catch ex As Exception
      Throw New ModelFileCompilerException("Unable to load the following application: " + appInfo.FileSpec + vbCrLf + vbCrLf + _
                                           "Details follow: " + ex.ToString())
    End Try
    Return ECMApp

  End Function

  ''' <summary>
  ''' Returns Nothing when Load reports False. A missing file or an exception from Load becomes a
  ''' ModelFileCompilerException.
  ''' </summary>
  Public Function LoadApplicationInfo(ByVal strFilePath As String, ByVal plantFilter As String) As ECM_Application_Info


    'Added so caller does not have to check that it exists
    If Not File.Exists(strFilePath) Then
      Throw New ModelFileCompilerException("Attempt to load application which does not exist. " + strFilePath)
    End If

    Dim newApp As New ECM_Application_Info
    Try


      If newApp.Load(strFilePath, plantFilter) = True Then
        Return newApp
      End If

      Return Nothing

    Catch
      Throw New ModelFileCompilerException("Unable to load the following application: " + strFilePath)
    End Try

  End Function

    ''' <summary>
    ''' Writes back to the file the app was loaded from; the third argument is always empty here.
    ''' </summary>
    Public Sub SaveApplication(ByRef App As ECM_Application, Optional ByVal ModelName As String = "")

        App.Save(App.Info.FileSpec, ModelName, "")

    End Sub

    ''' <summary>
    ''' If the app file exists, it is reloaded from disk with no plant filter. Models stored there
    ''' but absent from App are kept, and Mdl then replaces or joins them by name.
    ''' </summary>
    Public Sub SaveModel(ByVal App As ECM_Application, ByVal Mdl As ECM_Model, ByVal MapPath As String)

        Dim modApp As ECM_Application


        'Load up the corresponding application info for the input application.
        'If it already exists on disk, then load it.

        Try

            If File.Exists(App.Info.FileSpec) = True Then

                Dim modAppInfo As ECM_Application_Info = LoadApplicationInfo(App.Info.FileSpec, "")

                If IsNothing(modAppInfo) = True Then
                    'If processing makes it this far,
                    'it may be because the original application could not be compiled when initially loaded
                    'perhaps because it is not-applicable in this plant or market.

                    modApp = App
                Else

                    modApp = LoadApplication(modAppInfo, MapPath)
                    ' Keeps the info loaded without a plant filter, not the one produced inside
                    ' LoadApplication.
                    modApp.Info = modAppInfo
                End If

            Else
                'In this case, the app does not yet exist (e.g. Dryer.13.x.app does not yet exist)
                modApp = App
            End If



            'add or replace the new model
            Dim itm As ECM_Model

            ' Only the first model with the same name is replaced.
            For Each itm In modApp.Models
                If itm.MdlName = Mdl.MdlName Then

                    'item found, remove it first
                    modApp.Models.Remove(itm)
                    ' Leaving the loop right after Remove avoids continuing an enumeration over a
                    ' changed collection.
                    Exit For
                End If
            Next

            'add the new model
            modApp.Models.Add(Mdl)

            'save the application
            SaveApplication(modApp, Mdl.MdlName)

        Catch ex As Exception
            ' The original exception is kept as the inner exception.
            Throw New ModelFileCompilerException("Unable to save model " + Mdl.MdlName + " to application " + App.Info.AppName + ".", ex)
        End Try

    End Sub


#Region "Find specific app file associated with selected GUID"

  ''' <summary>
  ''' Returns info for the first file in the folder whose text contains the GUID. It returns Nothing
  ''' when the folder is missing or empty, nothing matches, or any error occurs.
  ''' </summary>
  Public Function GetAppInfoForGUID(ByVal Path As String, ByVal GUIDValue As String) As ECM_Application_Info

    Try

      'Get all the files in our path
      Dim folderInfo As DirectoryInfo = New DirectoryInfo(Path)

      If folderInfo.Exists = False Then
        Return Nothing
      End If

      Dim fileInfo As FileInfo()

      'Get all the files in the specified directory
      fileInfo = folderInfo.GetFiles()

      If fileInfo.Length < 1 Then
        Return Nothing
      End If

      Dim SearchGUIDValue As String = String.Empty
      'Loop through all the files in the specified folder
      For Each theFile As FileInfo In fileInfo

        ' Every file in the folder is read whole as text, whatever its extension.
        Dim reader As TextReader = theFile.OpenText()

        'Check whether the file contains the GUID
        If reader.ReadToEnd().IndexOf(GUIDValue) >= 0 Then
          SearchGUIDValue = theFile.FullName
          reader.Close()
          Exit For
        End If

        reader.Close()

      Next

      If SearchGUIDValue = "" Then
        Return Nothing
      End If

      Dim ecmAppsInfo As New ECM_Application_Info

      ' No plant filter is applied to the matched file.
      Return LoadApplicationInfo(SearchGUIDValue, "")

    Catch

      Return Nothing

    End Try

  End Function

#End Region

#End Region

#End Region

End Class
