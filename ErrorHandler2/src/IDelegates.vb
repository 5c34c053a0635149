''' <summary>
''' Callback contract for mail sending: success and failure notifications, plus a request to send.
''' </summary>
Public Interface IDelegates

    Sub mailSend()

    Sub mailFailure(ByVal message As String)

    Sub sendEmail(ByVal sendScreenshot As Boolean, ByVal sendDefaultLogfile As Boolean, ByVal sendErrorLogfile As Boolean)


End Interface
