Option Explicit On
Option Strict On


Namespace ParticleStandards
    '' <summary>
    '' Summary of EventArgsStdReportLocation.
    '' </summary>
    Public Class EventArgsStdReportLocation : Inherits EventArgs

        Private m_cfgReportLocation As ConfigStdReportLocation


        ''' <summary>
        ''' Passes one report location configuration to event handlers. The argument is stored as
        ''' given and is not checked for Nothing.
        ''' </summary>
        Public Sub New(ByVal cfg As ConfigStdReportLocation)
            m_cfgReportLocation = cfg
        End Sub

        Public ReadOnly Property StdReportLocation() As ConfigStdReportLocation
            '' <summary>Gets the configuration for the report location.
            '' </summary>
            Get
                Return (m_cfgReportLocation)
            End Get
        End Property

    End Class
End Namespace
