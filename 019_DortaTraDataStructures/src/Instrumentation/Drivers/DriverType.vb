' Wraps a DriverTypeID as a small value type that exposes it as the enum, as a Short, and as a
' display name. The name comes from resource strings for most types and from fixed text for a few.
' ToString returns that name, so the type can be shown directly in lists. Equality looks only at
' the wrapped ID.
Imports DortaTra.Core

Namespace Instrumentation.Drivers
    Public Structure DriverType
        ''' <summary>
        ''' A default DriverType holds ID 0, which maps to no name here, and DriverQueue.Push
        ''' refuses any driver whose type ID is 0.
        ''' </summary>
        Private m_siDriverTypeID As DriverTypeID

#Region "Constructors  --------------------------------------- ---------------------------------------"
        ''' <summary>
        ''' The number is cast straight to DriverTypeID without a range check. An undefined value is
        ''' stored as is, and Name then returns String.Empty.
        ''' </summary>
        Public Sub New(ByVal siDriverTypeID As Short)
            MyClass.New(CType(siDriverTypeID, DriverTypeID))
        End Sub

        Public Sub New(ByVal siDriverTypeID As DriverTypeID)
            m_siDriverTypeID = siDriverTypeID
        End Sub
#End Region

#Region "Access to Data  ------------------------------------- ---------------------------------------"
        ''' <summary>The system status type of the device type.</summary>
        Public ReadOnly Property ID() As DriverTypeID
            Get
                Return (m_siDriverTypeID)
            End Get
        End Property

        ''' <summary>The id as a short.</summary>
        Public ReadOnly Property Int16ID() As Short
            Get
                ' Round-trips the value given to the Short constructor, so New
                ' DriverType(CShort(5)).Int16ID is 5.
                Return (CType(m_siDriverTypeID, Short))
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                ' Looked up again on every read; nothing is cached.
                Return (GetDriverName(m_siDriverTypeID))
            End Get
        End Property
#End Region

#Region "Access to Data - IComparable Interface  ------------- ---------------------------------------"
        ''' <summary>Gets the name of the driver type.</summary>
        Public Overrides Function ToString() As String
            Return (Name)
        End Function

        ''' <summary>Gets name of given device type.</summary>
        ''' <param name="iDriverTypeID">Driver type to get the name of.</param>
        ''' <returns>Name of driver</returns>
        Private Shared Function GetDriverName(ByVal iDriverTypeID As DriverTypeID) As String
            ' Eight IDs resolve through the Strings resource class, so their text follows that
            ' class. The ICPDas and ApexZ cases return fixed literals. Every other value,
            ' including 0, falls to Case Else.
            Select Case iDriverTypeID
                Case DriverTypeID.RtLorledorApc
                    Return (Strings.DriverTypeLorledorApc)
                Case DriverTypeID.RtLorledorApcCEMS
                    Return (Strings.DriverTypeLorledorApcCEMS)
                Case DriverTypeID.RtLorledorManifoldController
                    Return (Strings.DriverTypeLorledorManifold32Controller)
                Case DriverTypeID.RtLorledorMiniManifoldController
                    Return (Strings.DriverTypeLorledorManifold6Controller)
                Case DriverTypeID.RtLorledorMiniMultiplexer
                    Return (Strings.DriverTypeLorledorMiniMultiplexer)
                Case DriverTypeID.RtLorledorAmcManifoldController
                    Return (Strings.DriverTypeLorledorAmcManifoldController)
                Case DriverTypeID.RtLorledorActiveCountSampler
                    Return (Strings.DriverTypeLorledorActiveCountSampler)
                Case DriverTypeID.RtLorledorToc
                    Return (Strings.DriverTypeLorledorToc)
                Case DriverTypeID.RtIcpDas7017
                    Return "ICPDas 7017"
                Case DriverTypeID.RtIcpDas7045
                    Return "ICPDas 7045"
                Case DriverTypeID.RtLorledorApexZ
                    Return "ApexZ"
                Case Else
                    Return (String.Empty)
            End Select
        End Function

        ''' <summary>Compares 2 device types</summary>
        ''' <returns>True if devices are the same, false if different</returns>
        Public Overloads Function Equals(ByVal typeDriver As DriverType) As Boolean
            ' Two DriverType values are equal exactly when their IDs match.
            If (m_siDriverTypeID = typeDriver.m_siDriverTypeID) Then
                Return (True)
            End If
            Return (False)
        End Function

        ''' <summary>Compares this device type to an object</summary>
        ''' <returns>True if the object is the same device type, false otherwise</returns>
        Public Overrides Overloads Function Equals(ByVal obj As Object) As Boolean
            If Not (obj Is Nothing) Then
                ' Returns False for Nothing and for any other type, including a boxed DriverTypeID
                ' with the same value.
                If (TypeOf (obj) Is DriverType) Then
                    Return (Me.Equals(CType(obj, DriverType)))
                End If
            End If
            Return (False)
        End Function
#End Region
    End Structure
End Namespace
