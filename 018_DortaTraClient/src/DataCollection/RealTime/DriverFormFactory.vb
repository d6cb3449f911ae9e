' Builds the setup form that matches a real-time driver type, returned through the
' IFormSetupDriver interface. The overload that takes a DriverType passes its ID to the overload
' that takes a DriverTypeID, and a Select Case there picks the form class. Each call creates a new
' form, and an ID with no matching case gives Nothing.
Imports DortaTra.DataStructures.Instrumentation.Drivers


Namespace DataCollection.RealTime

  ''' ----------------------------------------------------------------------
  ''' <summary>
  ''' Factory class for making the Driver Form objects based on the Driver Type.
  ''' </summary>
  ''' ----------------------------------------------------------------------
  Public Class DriverFormFactory

    ''' <summary>
    ''' The constructor is private, so the class cannot be instantiated and is used only through its
    ''' shared functions.
    ''' </summary>
    Private Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' Delegates by the type's ID, so both overloads give the same form class for the same driver
    ''' type.
    ''' </summary>
    Public Shared Function MakeSetupForm(ByVal typeDriver As DriverType) As IFormSetupDriver
      Return MakeSetupForm(typeDriver.ID)
    End Function
    Public Shared Function MakeSetupForm(ByVal iDriverTypeID As DriverTypeID) As IFormSetupDriver
      Select Case iDriverTypeID
        Case DriverTypeID.RtLorledorApc
          Return New FormSetupDriverLorledorApc
        Case DriverTypeID.RtLorledorAmcManifoldController
          Return New FormSetupDriverLorledorAmcManifoldController
        Case DriverTypeID.RtLorledorManifoldController
          Return New FormSetupDriverLorledorManifoldController
        Case DriverTypeID.RtLorledorMiniManifoldController
          Return New FormSetupDriverLorledorMiniManifoldController
        Case DriverTypeID.RtLorledorMiniMultiplexer
          Return New FormSetupDriverLorledorMiniMultiplexer
        Case DriverTypeID.RtLorledorActiveCountSampler
          Return New FormSetupDriverLorledorActiveCountSampler
        Case DriverTypeID.RtLorledorToc
          Return New FormSetupDriverLorledorToc
        Case DriverTypeID.RtLorledorApcCEMS
          Return New FormSetupDriverLorledorApcCEMS
        Case DriverTypeID.RtIcpDas7017
          Return New FormSetupDriverIcpDas7017
        Case DriverTypeID.RtIcpDas7045
          Return New FormSetupDriverIcpDas7045
        Case DriverTypeID.RtLorledorApexZ
          Return New FormSetupDriverApexZ

        ' Any ID without a case here returns Nothing, so callers must check the result before
        ' using it.
        Case Else
          Return Nothing
      End Select
    End Function
  End Class

End Namespace
