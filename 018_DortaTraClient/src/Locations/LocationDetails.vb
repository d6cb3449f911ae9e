Option Explicit On 
Option Strict On

Imports lnqs = DortaTra.DataStructures

Namespace Locations

   ''' <summary>
   ''' The LocationDetails class is a conveninece class that contains
   ''' all the isntrumentation information for a given location.
   ''' </summary>
   Public Class LocationDetails
      ''' <summary>
      ''' Gets or sets the connection information where the instrument
      ''' in the location resides.
      ''' </summary>
      Public Property Connection As lnqs.Instrumentation.IO.ConfigConn
      ''' <summary>
      ''' Gets or sets the contact driver information for the instrument
      ''' in the location.
      ''' </summary>
      Public Property Contact As lnqs.Instrumentation.Drivers.ConfigInstrumentContact
      ''' <summary>
      ''' Gets or sets the glocal driver settings information for the instrument
      ''' in the location.
      ''' </summary>
      Public Property Driver As lnqs.Instrumentation.Drivers.ConfigDriver

   End Class

End Namespace
