Imports DortaTra.DataStructures.Instrumentation.Drivers

Namespace DataCollection.RealTime
''' <summary>
''' Setup driver properties form interface.
''' </summary>
Public Interface IFormSetupDriver
    ''' <summary>
    ''' Gets the associated configuration information.  Note the instrument must be compatible.
    ''' </summary>
    Property Config() As ConfigDriver

    ''' <summary>
    ''' Gets/sets the instrument contact information.
    ''' </summary>
    Property InstrumentContact() As ConfigInstrumentContact

    ''' <summary>
    ''' Reports the associated form.
    ''' </summary>
    ReadOnly Property Form() As Form
End Interface
End Namespace
