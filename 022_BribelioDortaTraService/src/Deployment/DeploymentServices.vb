Imports System.IO
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports DortaTra
Imports DortaTra.Core

Namespace Deployment
    ''' <summary>
    ''' Contains methods the InstallApp and UnInstallApp class use
    ''' to determine if the program is currently installed, as well
    ''' as retrieve information about installation like the current version.
    ''' No method in this class should cause any modification to the
    ''' software, it just retrieves information.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class DeploymentServices

        ''' <summary>
        ''' Only shared members are exposed, so the constructor is private to stop instances being
        ''' created.
        ''' </summary>
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Path to the application.
        ''' </summary>
        ''' <remarks>
        ''' The default install folder created by the installer under Program Files.
        ''' </remarks>
        Private Shared s_sDefaultInstallationPath As String

        Public Shared ReadOnly Property DefaultApplicationInstallPath() As String
            Get
                ' Built once and cached for the process lifetime. With Program Files at C:\Program
                ' Files this gives C:\Program Files\<vendor folder>\<product folder>.
                If (s_sDefaultInstallationPath Is Nothing) Then
                    ' ProgramFiles follows process bitness, so a 32-bit process on 64-bit Windows
                    ' gets the x86 Program Files folder here.
                    s_sDefaultInstallationPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
                    s_sDefaultInstallationPath = Path.Combine(s_sDefaultInstallationPath, "Bribelio Worldwide Solutions")
                    s_sDefaultInstallationPath = Path.Combine(s_sDefaultInstallationPath, "DortaTra 7")
                End If

                Return s_sDefaultInstallationPath
            End Get
        End Property
        ''' <summary>
        ''' licences are stored in a common folder where DortaTra users can get them.
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared s_sDefaultLicensePath As String

        Public Shared ReadOnly Property DefaultApplicationLicensePath() As String
            Get
                If (s_sDefaultLicensePath Is Nothing) Then
                    ' GetFolderPath returns an empty string when no x86 Program Files folder
                    ' exists. This lets 32-bit and 64-bit processes resolve the same licence
                    ' folder.
                    If (Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86).Length > 0) Then 'Then you're running on a 64bit machine
                        s_sDefaultLicensePath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)
                    Else
                        s_sDefaultLicensePath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
                    End If
                    s_sDefaultLicensePath = Path.Combine(s_sDefaultLicensePath, "Bribelio Worldwide Solutions")
                    s_sDefaultLicensePath = Path.Combine(s_sDefaultLicensePath, "Licenses")
                End If

                Return s_sDefaultLicensePath
            End Get
        End Property

        ''' <summary>
        ''' The database lives in the same folder as the application, so this always equals
        ''' DefaultApplicationInstallPath.
        ''' </summary>
        Public Shared ReadOnly Property DefaultDatabaseInstallPath() As String
            Get
                Return DefaultApplicationInstallPath
            End Get
        End Property

        ''' <summary>
        ''' True only when the Install key exists and the client executable is present in the folder
        ''' named by its Path value. A registry entry left behind after the files are removed
        ''' therefore reads as not installed.
        ''' </summary>
        Public Shared Function IsApplicationInstalled() As Boolean
            'This uses the installer key in the registery, not the first checked run key, because the services
            'application should be able to interact with the database without a specific installation and let
            'the user choose the installation to make it more robust.
            Const sInstallerRegistryKeyName As String = "Software\Bribelio Worldwide Solutions\DortaTra\Install"
            ' OpenSubKey opens read-only and returns Nothing for a missing key. A 32-bit process
            ' sees the redirected 32-bit registry view.
            Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(sInstallerRegistryKeyName)
            If regKey Is Nothing Then
                Return False
            End If
            ' DirectCast throws if Path is stored as a non-string type. A missing Path gives
            ' Nothing, which makes Path.Combine throw rather than return False.
            Dim sInstallationPath As String = DirectCast(regKey.GetValue("Path"), String)
            ' The key is closed before the file check so no registry handle is held during disk
            ' access.
            regKey.Close()

            If Not File.Exists(Path.Combine(sInstallationPath, "DortaTra.Client.exe")) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Same registry lookup as IsApplicationInstalled, but tests for the database file instead
        ''' of the client executable.
        ''' </summary>
        Public Shared Function IsDatabaseInstalled() As Boolean
            'This uses the installer key in the registery, not the first checked run key, because the services
            'application should be able to interact with the database without a specific installation and let
            'the user choose the installation to make it more robust.
            Const sInstallerRegistryKeyName As String = "Software\Bribelio Worldwide Solutions\DortaTra\Install"
            Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(sInstallerRegistryKeyName)
            If regKey Is Nothing Then
                Return False
            End If
            Dim sInstallationPath As String = DirectCast(regKey.GetValue("Path"), String)
            regKey.Close()

            If Not File.Exists(Path.Combine(sInstallationPath, "main.mdb")) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Retrieves the installation path of the installed application.
        ''' If the application is not installed, an InvalidOperationException is thrown.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property ApplicationInstallPath() As String
            Get
                ' The installed check opens the key once and this getter opens it again. The key
                ' can vanish in between, hence the second Nothing check.
                If Not IsApplicationInstalled() Then
                    Throw New InvalidOperationException(Strings.ErrorCannotFetchInstallInfoForApp)
                End If

                'This uses the installer key in the registry, not the first checked run key, because the services
                'application and the client need to see the same path
                Const sInstallerRegistryKeyName As String = "Software\Bribelio Worldwide Solutions\DortaTra\Install"
                Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(sInstallerRegistryKeyName)
                If regKey Is Nothing Then
                    Throw New InvalidOperationException(Strings.ErrorCannotFetchInstallInfoForApp)
                End If
                Dim sInstallationPath As String = DirectCast(regKey.GetValue("Path"), String)
                regKey.Close()

                Return sInstallationPath
            End Get
        End Property

        Public Shared ReadOnly Property DatabaseInstallPath() As String
            Get
                ' Throws InvalidOperationException under the same conditions as
                ' ApplicationInstallPath.
                Return Deployment.DeploymentServices.ApplicationInstallPath
            End Get
        End Property

        Private Shared s_appVersion As Version

        ''' <summary>
        ''' Returns the Version of the current application 
        ''' (the one that's executing this call). 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property CurrentApplicationVersion() As Version
            Get
                If s_appVersion Is Nothing Then
                    'Have to use reflection, because this object has to be agnostic to whether 
                    'the client or Tech Tool are accessing it. 
                    Dim assemblyVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo( _
                        System.Reflection.Assembly.GetExecutingAssembly().Location)

                    'get the version of the executing assembly
                    s_appVersion = New Version(assemblyVersion.FileMajorPart, assemblyVersion.FileMinorPart, assemblyVersion.FileBuildPart)
                End If
                Return s_appVersion
            End Get
        End Property

        ''' <summary>
        ''' Returns a string readable version of the application version.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <param name="bShowBuildNumber">Whether or not to include the build number with Version.</param>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property CurrentApplicationVersionString(ByVal bShowBuildNumber As Boolean) As String
            Get
                Dim appVersion As Version = CurrentApplicationVersion
                Dim sVersion As String
                ' For 7.2.5 this gives "7.2", or "7.2.05" with the build shown. The build is
                ' padded to at least two digits, so 123 stays "123".
                sVersion = appVersion.Major.ToString & "." & appVersion.Minor.ToString
                If bShowBuildNumber Then
                    sVersion = sVersion & "." & appVersion.Build.ToString("00")
                End If

                Return sVersion
            End Get
        End Property


        ''' <summary>
        ''' Returns the version of the application once it was installed. This can differentiate
        ''' from the Current version if the current application has not yet been reinstalled
        ''' with the newest installation. This must be the same as the first 3 digits
        ''' of the Version property in the DortaTra.vdproj file.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property InstalledApplicationVersion() As Version
            Get
                ' The Version constructor throws when the stored string is Nothing or is not two
                ' to four numeric parts.
                Return New Version(InstalledApplicationVersionString)
            End Get
        End Property

        Public Shared ReadOnly Property InstalledApplicationVersionString() As String
            Get
                If Not IsApplicationInstalled() Then
                    Throw New InvalidOperationException(Strings.ErrorCannotFetchInstallInfoForApp)
                End If

                'This uses the installer key in the registry, not the first checked run key, because the services
                'application and the client need to see the same path
                Const sInstallerRegistryKeyName As String = "Software\Bribelio Worldwide Solutions\DortaTra\Install"
                Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(sInstallerRegistryKeyName)
                If regKey Is Nothing Then
                    Throw New InvalidOperationException(Strings.ErrorCannotFetchInstallInfoForApp)
                End If
                ' Nothing when the Install key has no Version value.
                Dim sInstallationVersion As String = DirectCast(regKey.GetValue("Version"), String)
                regKey.Close()

                Return sInstallationVersion
            End Get
        End Property

        ''' <summary>
        ''' Parent of the Install key. Licence and logging preferences are read from here.
        ''' </summary>
        Public Const DortaTraRegistryKeyName As String = "Software\Bribelio Worldwide Solutions\DortaTra"

        ''' <summary>
        ''' The name of the license file that was last used.. 
        ''' This property stores the license file path/name in the registry.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Property LicenseFilePathString() As String
            Get
                ' Reads with ExecuteKey (read-only) rights. Returns Nothing when no licence path
                ' has been stored yet.
                If Not IsApplicationInstalled() Then
                    Throw New InvalidOperationException(Strings.ErrorCannotFetchInstallInfoForApp)
                End If

                'This uses the installer key in the registry, not the first checked run key, because the services
                'application and the client need to see the same path
                Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(DortaTraRegistryKeyName, RegistryKeyPermissionCheck.Default, RegistryRights.ExecuteKey)
                If regKey Is Nothing Then
                    Throw New InvalidOperationException(Strings.ErrorCannotFetchInstallInfoForApp)
                End If
                Dim sLicenseFilePath As String = DirectCast(regKey.GetValue("LicenseFilePath"), String)
                regKey.Close()

                Return sLicenseFilePath
            End Get
            Set(ByVal value As String)
                ' A missing key, missing write access or a Nothing value all leave the registry
                ' unchanged. Failures are only logged, so the caller gets no error.
                If Not IsApplicationInstalled() Then
                    Throw New InvalidOperationException(Strings.ErrorCannotFetchInstallInfoForApp)
                End If

                'This uses the installer key in the registry, not the first checked run key, because the services
                'application and the client need to see the same path
                Dim regKey As RegistryKey
                Try
                    ' Opening for SetValue under LocalMachine throws without write access to this
                    ' key. That exception is caught below.
                    regKey = Registry.LocalMachine.OpenSubKey(DortaTraRegistryKeyName, _
                                                              RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.SetValue)
                    If regKey Is Nothing Then
                        Exit Property 'Not much we can do to set it if it doesn't exist.
                    End If
                    ' Stored as a string value. SetValue throws on a Nothing value, and that is
                    ' logged like any other failure.
                    regKey.SetValue("LicenseFilePath", value)
                    regKey.Close()
                Catch ex As Exception
                    Logging.DiagnosticServices.Log(ex.Message)
                End Try
            End Set
        End Property
        ''' <summary>
        ''' This function returns the maximum number of log files allowed.  Documented in CDC-560.
        ''' This preference is stored in the registry and the default is 1 file per day, meaning each day
        ''' a daily log file is created, when the limit is reached the oldest beyond the max allowed is deleted
        ''' at a specific event time.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property MaxDiagnosticLogFiles() As Integer
            Get
                'This uses the installer key in the registry, not the first checked run key, because the services
                'application and the client need to see the same path
                Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(DortaTraRegistryKeyName, RegistryKeyPermissionCheck.Default, RegistryRights.ExecuteKey)
                ' -1 covers a missing key, a missing value and text that is not an integer.
                If regKey Is Nothing Then
                    Return -1
                End If
                ' The value must be a string type; a numeric registry type makes the DirectCast
                ' throw. "30" gives 30 and "abc" gives -1. A stored "-1" or "0" is returned as-is,
                ' so a stored -1 cannot be told apart from no setting.
                Dim sMaxLogFiles As String = DirectCast(regKey.GetValue("MaxDiagLogFiles"), String)
                regKey.Close()
                If (sMaxLogFiles Is Nothing) Then
                    Return -1
                End If
                Dim iMaxLogFiles As Integer = -1
                If Integer.TryParse(sMaxLogFiles, iMaxLogFiles) Then
                    Return iMaxLogFiles
                Else
                    Return -1
                End If

            End Get
        End Property
        ''' <summary>
        ''' CDC-944 New preference to display data for instruments once per second
        ''' That is a concern because actinos like a graph display or a command line issue that has data
        ''' being written at once per second can cause CPU issues
        ''' models stored in a preference and could be changed in the future
        ''' MaxLogPeriod from the command line is once per second so it can kick off this feature
        ''' This function gets the string of instrument models that have a one second data change rate
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property OneSecondDataUpdateSupportedModels() As String
            Get
                'This uses the installer key in the registry, not the first checked run key, because the services
                'application and the client need to see the same path
                Dim sOneSecondDataUpdateSupportedModels As String = String.Empty
                ' A missing key returns an empty string. A present key without the value returns
                ' Nothing, so callers must handle both.
                Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(DortaTraRegistryKeyName, RegistryKeyPermissionCheck.Default, RegistryRights.ExecuteKey)
                If regKey Is Nothing Then
                    Return sOneSecondDataUpdateSupportedModels
                End If
                ' Returned as raw text; any list separator is interpreted by callers.
                sOneSecondDataUpdateSupportedModels = DirectCast(regKey.GetValue("OneSecondDataUpdateSupportedModels"), String)
                regKey.Close()
                Return sOneSecondDataUpdateSupportedModels
            End Get
        End Property
    End Class
End Namespace
