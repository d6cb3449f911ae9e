' Carries one ConfigStdReportParticleSize as event data.
Option Explicit On
Option Strict On


Namespace ParticleStandards
    '' <summary>
    '' Summary description for EventArgsStdReportParticleSize.
    '' </summary>
    Public Class EventArgsStdReportParticleSize : Inherits EventArgs

        Private m_cfgReportParticleSize As ConfigStdReportParticleSize


        ''' <summary>
        ''' The constructor stores cfg without any Nothing check, and StdReportParticleSize returns
        ''' exactly what was stored.
        ''' </summary>
        Public Sub New(ByVal cfg As ConfigStdReportParticleSize)
            m_cfgReportParticleSize = cfg
        End Sub

        Public ReadOnly Property StdReportParticleSize() As ConfigStdReportParticleSize
            '' <summary>Gets the configuration.
            '' </summary>
            Get
                Return (m_cfgReportParticleSize)
            End Get
        End Property

    End Class
End Namespace
