''' <summary>
''' Status parameters of the application.
''' </summary>
Public Class AppInfo
    Public Shared Event MainFormChanged As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Read once, from the executing assembly's file, when the class is first used; every getter
    ''' below guards against it being Nothing.
    ''' </summary>
    Private Shared m_verInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location)
    Private Shared m_frmMain As Form = Nothing

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reports the application major version number.
    ''' </summary>
    Public Shared ReadOnly Property VerMajor() As Integer
        Get
            ' Without version information the version reports as 1.0.0.
            If m_verInfo Is Nothing Then Return 1
            Return m_verInfo.FileMajorPart
        End Get
    End Property

    ''' <summary>
    ''' Reports the application minor version number.
    ''' </summary>
    Public Shared ReadOnly Property VerMinor() As Integer
        Get
            If m_verInfo Is Nothing Then Return 0
            Return m_verInfo.FileMinorPart
        End Get
    End Property

    ''' <summary>
    ''' Reports the application build version number.
    ''' </summary>
    Public Shared ReadOnly Property VerBuild() As Integer
        Get
            If m_verInfo Is Nothing Then Return 0
            Return m_verInfo.FileBuildPart
        End Get
    End Property

    ''' <summary>
    ''' Reports the application version number as a string.
    ''' </summary>
    Public Shared ReadOnly Property VerString() As String
        Get
            ' Major and minor only, so a file version of 3.2.145 reports as "3.2".
            Return VerString(False)
        End Get
    End Property

    ''' <summary>
    ''' Reports the version information as a string.
    ''' </summary>
    ''' <param name="bShowBuildNum">If true, the build number will be appended to the version information, otherwise only major and minor.</param>
    Public Shared ReadOnly Property VerString(ByVal bShowBuildNum As Boolean) As String
        Get
            ' Stays empty when no version information is available.
            Dim strVer As String = String.Empty

            If m_verInfo IsNot Nothing Then
                strVer = m_verInfo.FileMajorPart.ToString() + _
                                   "." + _
                                   m_verInfo.FileMinorPart.ToString()

                ' With the build number, 3.2.145 reports as "3.2.145".
                If bShowBuildNum Then strVer += "." + m_verInfo.FileBuildPart.ToString()
            End If
            Return strVer
        End Get
    End Property

    ''' <summary>
    ''' Gets the application's main form.
    ''' </summary>
    Public Shared Property MainForm() As Form
        Get
            Return m_frmMain
        End Get
        Set(ByVal value As Form)
            ' Reassigning the same form raises no event; the sender is Nothing because the event
            ' is shared.
            If m_frmMain Is value Then Return
            m_frmMain = value
            RaiseEvent MainFormChanged(Nothing, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Reports the current program copyright information.
    ''' </summary>
    Public Shared ReadOnly Property Copyright() As String
        Get
            If m_verInfo Is Nothing Then Return String.Empty
            Return m_verInfo.LegalCopyright
        End Get
    End Property

    ''' <summary>
    ''' Reports the application company name.
    ''' </summary>
    Public Shared ReadOnly Property CompanyName() As String
        Get
            Return Application.CompanyName
        End Get
    End Property

    ''' <summary>
    ''' Reports the application product information.
    ''' </summary>
    Public Shared ReadOnly Property ProductName() As String
        Get
            Dim strProd As String = Application.ProductName

            'check for real time license
            If DortaTra.Database.Licensing.LicenseMonitor.StartupLicense.SupportsRealTimeDataCollection Then
                strProd &= " RT"

                'check for infinity license
                If DortaTra.Database.Licensing.LicenseMonitor.StartupLicense.SupportsUnlimitedRealTimeInstruments Then
                    strProd &= " Infinity"
                End If
            End If

            'check for license that is not 'registered'
            If DortaTra.Database.Licensing.LicenseMonitor.StartupLicense.LicenseType.ID > DortaTra.Database.Licensing.LicenseTypeID.Subscription Then
                strProd &= " (" & DortaTra.Database.Licensing.LicenseMonitor.StartupLicense.LicenseType.ToString() & ") "
            End If

            'check for prerelease
            If PrereleaseName.Length > 0 Then strProd &= " - " & PrereleaseName
            Return strProd
        End Get
    End Property

    ''' <summary>
    ''' Reports the application prerelease information.
    ''' </summary>
    Public Shared ReadOnly Property PrereleaseName() As String
        Get
            ' This reads LicenseServices.FetchLicense rather than the StartupLicense used by
            ' ProductName, so the two can disagree.
            If DortaTra.Database.Licensing.LicenseServices.FetchLicense.LicenseType.ID = DortaTra.Database.Licensing.LicenseTypeID.Beta Then Return "BETA"
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Reports the original filename of the application.
    ''' </summary>
    Public Shared ReadOnly Property FileName() As String
        Get
            If m_verInfo Is Nothing Then Return String.Empty
            Return m_verInfo.OriginalFilename
        End Get
    End Property
End Class
