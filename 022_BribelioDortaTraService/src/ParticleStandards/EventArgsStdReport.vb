Option Explicit On
Option Strict On


Namespace ParticleStandards
    '' <summary>
    '' Summary of EventArgsStdReport.
    '' </summary>
    Public Class EventArgsStdReport : Inherits EventArgs

        Private m_cfgReport As ConfigStdReport


        ''' <summary>
        ''' Carries a report configuration to event handlers. The argument is stored as given and is
        ''' not checked for Nothing.
        ''' </summary>
        Public Sub New(ByVal cfg As ConfigStdReport)
            m_cfgReport = cfg
        End Sub

        Public ReadOnly Property StdReport() As ConfigStdReport
            '' <summary>Gets the configuration for the report.
            '' </summary>
            Get
                Return (m_cfgReport)
            End Get
        End Property

    End Class
End Namespace
