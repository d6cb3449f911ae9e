Namespace Locations
    ''' <summary>Supplies info about a configuration item in an event.</summary>
    Public Class EventArgsLocation : Inherits EventArgs
        ''' <summary>
        ''' Holds the location reference as passed, not a clone, so handlers see and can change the
        ''' sender's object.
        ''' </summary>
        Private m_cfgLocation As ConfigLocation

#Region "Constructors ------------------------------------ ---------------------------------------"
        Public Sub New(ByVal cfgLocation As ConfigLocation)
            MyBase.New()
            m_cfgLocation = cfgLocation
        End Sub
#End Region

#Region "Access to Data ------------------------------------ ---------------------------------------"
        ''' <summary>Gets the location from the event</summary>
        Public ReadOnly Property Location() As ConfigLocation
            Get
                Return (m_cfgLocation)
            End Get
        End Property
#End Region
    End Class
End Namespace
