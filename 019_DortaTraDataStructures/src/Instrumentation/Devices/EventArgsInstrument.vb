' Event arguments carrying one instrument configuration to handlers; the constructor's reference
' is returned unchanged and cannot be replaced afterward.
Namespace Instrumentation.Devices

    Public Class EventArgsInstrument
        Inherits EventArgs


        Private m_cfgInstrument As ConfigInstrument

        Public Sub New(ByVal cfgInstrument As ConfigInstrument)
            m_cfgInstrument = cfgInstrument
        End Sub

        Public ReadOnly Property Instrument As ConfigInstrument
            Get
                Return m_cfgInstrument
            End Get
        End Property

    End Class
End Namespace
