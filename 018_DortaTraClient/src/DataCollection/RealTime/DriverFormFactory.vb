Imports DortaTra.DataStructures.Instrumentation.Drivers


Namespace DataCollection.RealTime

  ''' ----------------------------------------------------------------------
  ''' <summary>
  ''' Factory class for making the Driver Form objects based on the Driver Type.
  ''' </summary>
  ''' ----------------------------------------------------------------------
  Public Class DriverFormFactory

    ''' <summary>
    ''' Private so the factory is only used through its shared methods.
    ''' </summary>
    Private Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' Delegates on the type's ID; passing Nothing throws a NullReferenceException before any
    ''' lookup.
    ''' </summary>
    Public Shared Function MakeSetupForm(ByVal typeDriver As DriverType) As IFormSetupDriver
      Return MakeSetupForm(typeDriver.ID)
    End Function
    ''' <summary>
    ''' Each call builds a new form, so instances are never shared between calls.
    ''' </summary>
    Public Shared Function MakeSetupForm(ByVal iDriverTypeID As DriverTypeID) As IFormSetupDriver
      Select Case iDriverTypeID
        Case DriverTypeID.LORLEDOR_APC
          Return New FormSetupDriverLorledorApc
        Case DriverTypeID.LORLEDOR_MANIFOLD_CONTROLLER_AT
          Return New FormSetupDriverLorledorAmcManifoldController
        Case DriverTypeID.LORLEDOR_MANIFOLD_CONTROLLER
          Return New FormSetupDriverLorledorManifoldController
        Case DriverTypeID.LORLEDOR_MINI_MANIFOLD_CONTROLLER
          Return New FormSetupDriverLorledorMiniManifoldController
        Case DriverTypeID.LORLEDOR_MINI_MULTIPLEXER
          Return New FormSetupDriverLorledorMiniMultiplexer
        Case DriverTypeID.LORLEDOR_CPC
          Return New FormSetupDriverLorledorActiveCountSampler
        Case DriverTypeID.LORLEDOR_TOC
          Return New FormSetupDriverLorledorToc
        Case DriverTypeID.LORLEDOR_APC_CEMS
          Return New FormSetupDriverLorledorApcCEMS
        Case DriverTypeID.IcpDas7017
          Return New FormSetupDriverIcpDas7017
        Case DriverTypeID.IcpDas7045
          Return New FormSetupDriverIcpDas7045
        Case DriverTypeID.COM_FRI_CPC_ZPS
          Return New FormSetupDriverApexZ

        ' Unsupported types get Nothing rather than an exception, so every caller must check the
        ' result before showing the form.
        Case Else
          Return Nothing
      End Select
    End Function
  End Class

End Namespace
