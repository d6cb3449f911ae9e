' Return drive information.
Public Class DriveInfo
    ' Public members.
    Public Sub New(ByVal sDriveName As String)
        ' Two 256-character buffers receive the volume label and the file system name. Their
        ' Capacity is passed as the buffer size so the native call knows how much it may write.
        Dim sVolumeName As New System.Text.StringBuilder(256)
        Dim sFileSystemName As New System.Text.StringBuilder(256)

        ' A null name becomes empty, which skips both native queries and leaves every field at the
        ' defaults set below.
        If sDriveName Is Nothing Then sDriveName = String.Empty

        m_sDriveName = sDriveName
        m_sVolumeName = String.Empty
        m_iSerialNumber = 0
        ' These defaults stand whenever the volume query fails. The native call writes the serial
        ' number, maximum name length and flags through ByRef arguments.
        m_iMaxFileNameLength = 8
        m_iFileSystemFlags = 0
        m_sFileSystemName = String.Empty
        m_lFreeSpace = 0
        m_lCapacity = 0
        Dim dlFreeBytesAvailableToCaller As ULong
        Dim dlTotalNumberOfBytes As ULong
        Dim dlTotalNumberOfFreeBytes As ULong

        ' Each query has its own Try, so a failed volume lookup still lets the capacity lookup
        ' run. Failures are only logged and never reach the caller.
        If m_sDriveName.Length > 0 Then
            ' Get volume information.
            Try
                ' A nonzero return means success, and only then are the buffer strings copied, so
                ' the volume and file system names stay empty on failure.
                If GetVolumeInformation(m_sDriveName, _
                    sVolumeName, sVolumeName.Capacity, _
                    m_iSerialNumber, m_iMaxFileNameLength, _
                    m_iFileSystemFlags, sFileSystemName, _
                    sFileSystemName.Capacity) <> 0 Then
                    m_sVolumeName = sVolumeName.ToString
                    m_sFileSystemName = sFileSystemName.ToString
                End If
            Catch ex As Exception
                Logging.DiagnosticServices.Log(ex)
            End Try

            ' Get disk capacity.
            Try
                ' Free space is the amount available to the calling user, which can be less than
                ' the total free bytes on the disk when quotas apply.
                If GetDiskFreeSpaceEx(m_sDriveName, dlFreeBytesAvailableToCaller, dlTotalNumberOfBytes, dlTotalNumberOfFreeBytes) <> 0 Then
                    m_lFreeSpace = Convert.ToInt64(dlFreeBytesAvailableToCaller)
                    m_lCapacity = Convert.ToInt64(dlTotalNumberOfBytes)
                End If
            Catch ex As Exception
                Logging.DiagnosticServices.Log(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Matches a name against the system's logical drives, ignoring case. Entries come back in the
    ''' form "C:\", so "c:\" matches while "C:" does not.
    ''' </summary>
    Public Shared Function IsValidDrive(ByVal sDriveName As String) As Boolean
        If sDriveName Is Nothing Then Return False
        If sDriveName.Length <= 0 Then Return False

        Dim arrDrives As String()
        arrDrives = System.IO.Directory.GetLogicalDrives()
        If arrDrives Is Nothing Then Return False

        sDriveName = sDriveName.ToUpper()
        For Each sTestDriveName As String In arrDrives
            ' Each drive entry is uppercased as well, so the comparison works whatever case either
            ' side uses.
            If (Not sTestDriveName Is Nothing) AndAlso (sDriveName.Equals(sTestDriveName.ToUpper())) Then
                Return True
            End If
        Next

        Return False
    End Function

    Public ReadOnly Property DriveName() As String
        Get
            Return (m_sDriveName)
        End Get
    End Property
    Public ReadOnly Property VolumeName() As String
        Get
            Return (m_sVolumeName)
        End Get
    End Property
    Public ReadOnly Property FileSystemName() As String
        Get
            Return (m_sFileSystemName)
        End Get
    End Property
    Public ReadOnly Property SerialNumber() As Integer
        Get
            Return (m_iSerialNumber)
        End Get
    End Property
    Public ReadOnly Property FreeSpace() As Long
        Get
            Return (m_lFreeSpace)
        End Get
    End Property
    Public ReadOnly Property Capacity() As Long
        Get
            Return (m_lCapacity)
        End Get
    End Property

    ' Private members.
    Private m_sDriveName As String
    Private m_sVolumeName As String
    Private m_iSerialNumber As Integer
    Private m_iMaxFileNameLength As Integer
    Private m_iFileSystemFlags As Integer
    Private m_sFileSystemName As String
    Private m_lFreeSpace As Long
    Private m_lCapacity As Long

    Private Declare Function GetDiskFreeSpaceEx Lib "kernel32" _
        Alias "GetDiskFreeSpaceExA" ( _
        ByVal lpDirectoryName As String, _
        ByRef lpFreeBytesAvailableToCaller As ULong, _
        ByRef lpTotalNumberOfBytes As ULong, _
        ByRef lpTotalNumberOfFreeBytes As ULong) As Integer
    Private Declare Function GetVolumeInformation Lib "kernel32" _
        Alias "GetVolumeInformationA" ( _
        ByVal lpRootPathName As String, _
        ByVal pVolumeNameBuffer As System.Text.StringBuilder, _
        ByVal nVolumeNameSize As Integer, _
        ByRef lpVolumeSerialNumber As Integer, _
        ByRef lpMaximumComponentLength As Integer, _
        ByRef lpFileSystemFlags As Integer, _
        ByVal lpFileSystemNameBuffer As System.Text.StringBuilder, _
        ByVal nFileSystemNameSize As Integer) As Integer
End Class
