''' <summary>
''' Provides an empty Main, so running this project does nothing.
''' </summary>
Module Module1

    Sub Main()

    End Sub

End Module
