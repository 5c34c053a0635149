Imports System.Text.RegularExpressions

Namespace Configuration
    ''' <summary>
    ''' Checks a parameter value against a list of allowed values (the first is the default), a
    ''' pattern, or a fixed answer (False: the value can't be set).
    ''' </summary>
    Public Class Matcher
        Private values() As String
        Private pattern As Regex
        Private accept As Boolean

        Public Sub New(ByVal values() As String)
            Me.values = values
        End Sub

        Public Sub New(ByVal pattern As Regex)
            Me.pattern = pattern
        End Sub

        Public Sub New(ByVal accept As Boolean)
            Me.accept = accept
        End Sub

        Public Function Match(ByVal value As String) As Boolean
            If values IsNot Nothing Then Return Array.IndexOf(values, value) >= 0
            If pattern IsNot Nothing Then Return value IsNot Nothing AndAlso pattern.IsMatch(value)
            Return accept
        End Function

        Public Function getDefault() As String
            If values IsNot Nothing Then Return values(0)
            Return Nothing
        End Function
    End Class
End Namespace
