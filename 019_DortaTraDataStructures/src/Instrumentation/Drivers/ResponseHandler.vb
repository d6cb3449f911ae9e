Namespace Instrumentation.Drivers
  ''' <summary>
  ''' Raised when a device responds with any type of response. The sender object is the Driver object
  ''' raising the response.
  ''' </summary>
  Public Delegate Sub ResponseHandler(ByVal sender As Object, ByVal e As EventArgsDriverMsgResponse)
End Namespace
