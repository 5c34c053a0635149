Namespace Configuration
    ''' <summary>
    ''' One line of Config.ini: "Type=Prefix" & "Value", e.g. "ScanParam=F0,98,01" or "CodeID=Enabled".
    ''' </summary>
    Public Class Parameter
        Private type As String
        Private prefix As String
        Public Property Value As String

        Public Sub New(ByVal type As String, ByVal value As String, ByVal prefix As String)
            Me.type = type
            Me.Value = value
            Me.prefix = prefix
        End Sub

        Public Overrides Function ToString() As String
            Return type & "=" & prefix & Value
        End Function
    End Class
End Namespace
