Imports DortaTra.DataStructures.Locations

Namespace ParticleStandards

    ''' <summary>
    ''' Contains configuration information for locations to be used for particle concentration testing
    ''' </summary>
    Public Class ConfigStdReportLocation

        Inherits Global.DortaTra.Core.Config

#Region " Member Variables "

        Private m_iID As Integer = -1
        Private m_iStdReportID As Integer = -1
        ''' <summary>
        ''' Defaults to -1, like the other ID fields.
        ''' </summary>
        Private m_iLocationID As Integer = -1
#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Gets or sets the config object ID
        ''' </summary>
        ''' <remarks>This value should be set by the DB layer (if used)</remarks>
        Public Property ID As Integer
            Get
                Return m_iID
            End Get
            Set(value As Integer)
                ' WasModified is set only when the value actually changes. The same holds for
                ' StdReportID and LocationID.
                If Not m_iID = value Then
                    m_iID = value
                    WasModified = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the ID of the Standard Report associated with this location
        ''' </summary>
        ''' <remarks>This value should be set by the DB layer (if used)</remarks>
        Public Property StdReportID As Integer
            Get
                Return m_iStdReportID
            End Get
            Set(value As Integer)
                If Not m_iStdReportID = value Then
                    m_iStdReportID = value
                    WasModified = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a ID of a location of this standard rules instance
        ''' </summary>
        Public Property LocationID As Integer
            Get
                Return m_iLocationID
            End Get
            Set(value As Integer)
                If Not m_iLocationID = value Then
                    m_iLocationID = value
                    WasModified = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets the name associated with the ID
        ''' </summary>
        Public ReadOnly Property LocationName As String
            Get
                ' Looked up on every read. The name reflects the current location data and is
                ' empty when LocationID is not found.
                Dim location As ConfigLocation = Global.DortaTra.Database.Locations.LocationServices.Items(m_iLocationID)

                If location Is Nothing Then
                    Return String.Empty
                End If

                Return location.NameLong
            End Get
        End Property

        ''' <summary>
        ''' This returns true if the config IDs are the same, not necessarily the same object reference
        ''' </summary>
        Public Overloads Function Equals(cfg As ConfigStdReportLocation) As Boolean

            ' Compares IDs only. Two unsaved locations, both with ID -1, are equal, and so are
            ' different locations sharing an ID.
            If cfg IsNot Nothing AndAlso Me.m_iID = cfg.m_iID Then
                Return True
            End If

            Return False
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean

            If obj IsNot Nothing AndAlso TypeOf obj Is ConfigStdReportLocation Then
                Return Me.Equals(CType(obj, ConfigStdReportLocation))
            End If

            Return False

        End Function

#End Region

    End Class

End Namespace
