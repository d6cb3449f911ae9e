' Holds one location's ID, long and short names, portable flag and room number, and clips the
' names to fixed limits as they are set. The long-name limit depends on the ApexZ flag, which only
' the constructors set. For that reason the flag has to be in place before NameLong is assigned.
' Clone makes a memberwise copy of all fields.
Namespace Locations
    ''' <summary>Stores location configuration information.</summary>
    Public Class ConfigLocation
        Implements ICloneable

        Private m_iLocationID As Integer
        Private m_sNameLong As String
        Private m_sNameShort As String
        Private m_ValidForPortables As Boolean
        Private m_RoomNumber As Integer

        ''' <summary>
        ''' Has no setter, so the long-name limit chosen at construction holds for the object's
        ''' life.
        ''' </summary>
        Private m_IsApexZ As Boolean
        Public Const InvalidLocationID As Integer = -1
        Public Const MaxNameLongLength As Integer = 40
        ''' <summary>
        ''' Protected, so outside code reads the active limit through MaxLocationNameLongLength.
        ''' </summary>
        Protected Const MaxApexZNameLongLength As Integer = 136
        Public Const MaxNameShortLength As Integer = 8

#Region "Constructors ------------------ ---------------------------------------"
        Public Sub New()
            m_iLocationID = ConfigLocation.InvalidLocationID
            m_sNameLong = String.Empty
            m_sNameShort = String.Empty
            m_ValidForPortables = False
            m_IsApexZ = False
        End Sub

        Public Sub New(ByVal isApexZ As Boolean)
            m_iLocationID = ConfigLocation.InvalidLocationID
            m_sNameLong = String.Empty
            m_sNameShort = String.Empty
            m_ValidForPortables = False
            m_IsApexZ = isApexZ
        End Sub

        ''' <summary>
        ''' Leaves m_IsApexZ False, so the long name is clipped to 40 characters. No constructor
        ''' sets m_RoomNumber, so it starts at 0.
        ''' </summary>
        Public Sub New(ByVal iLocationID As Integer,
                       ByVal sNameLong As String,
                       ByVal sNameShort As String,
                       ByVal bValidForPortables As Boolean)
            m_iLocationID = iLocationID
            NameLong = sNameLong
            NameShort = sNameShort
            ValidForPortables = bValidForPortables
        End Sub

        Public Sub New(ByVal iLocationID As Integer,
                       ByVal sNameLong As String,
                       ByVal sNameShort As String,
                       ByVal bValidForPortables As Boolean,
                       ByVal isApexZ As Boolean)
            m_iLocationID = iLocationID
            ' Must stay ahead of the NameLong assignment. The setter reads
            ' MaxLocationNameLongLength, and if the flag were set afterward an ApexZ name would be
            ' cut at 40 instead of 136.
            m_IsApexZ = isApexZ
            NameLong = sNameLong
            NameShort = sNameShort
            ValidForPortables = bValidForPortables
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            ' Strings are shared between the copies; every other field is a value type.
            Return (MyClass.MemberwiseClone())
        End Function
#End Region

        Public ReadOnly Property MaxLocationNameLongLength() As Integer
            Get
                If (Not m_IsApexZ) Then
                    Return (ConfigLocation.MaxNameLongLength)
                Else
                    Return (ConfigLocation.MaxApexZNameLongLength)
                End If
            End Get
        End Property

        Public Property ID() As Integer
            Get
                Return (m_iLocationID)
            End Get
            Set(ByVal Value As Integer)
                m_iLocationID = Value
            End Set
        End Property

        Public Property NameLong() As String
            Get
                Return (m_sNameLong)
            End Get
            Set(ByVal Value As String)
                If (Value Is Nothing) Then
                    m_sNameLong = String.Empty
                ElseIf (Value.Length > MaxLocationNameLongLength) Then
                    m_sNameLong = Value.Substring(0, MaxLocationNameLongLength)
                Else
                    m_sNameLong = Value
                End If
            End Set
        End Property

        Public Property NameShort() As String
            Get
                Return (m_sNameShort)
            End Get
            Set(ByVal Value As String)
                If (Value Is Nothing) Then
                    m_sNameShort = String.Empty
                Else
                    ' For example, "Warehouse12" (11 characters) is stored as "Warehous".
                    If (Value.Length > ConfigLocation.MaxNameShortLength) Then
                        m_sNameShort = Value.Substring(0, ConfigLocation.MaxNameShortLength)
                    Else
                        m_sNameShort = Value
                    End If
                End If
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' Shows the long name whenever the location is listed or bound as text.
            Return (m_sNameLong)
        End Function

        Public Property ValidForPortables As Boolean
            Get
                Return (m_ValidForPortables)
            End Get
            Set
                m_ValidForPortables = Value
            End Set
        End Property

        Public Property RoomNumber As Integer
            Get
                Return (m_RoomNumber)
            End Get
            Set
                m_RoomNumber = Value
            End Set
        End Property
    End Class
End Namespace
