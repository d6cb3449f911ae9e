Namespace Instrumentation.Drivers
  ''' <summary>
  ''' Raised when a request results in a timeout. The sender object is the Driver object
  ''' issuing the request.
  ''' </summary>
  Public Delegate Sub TimeoutHandler(ByVal sender As Object, ByVal e As EventArgsDriverMsgTimeout)
End Namespace
