''' <summary>
''' Reply kinds that CIPHERLAB compares against the parser's Response after each command.
''' </summary>
Public Enum Responses
    Unrecognized
    Incomplete
    Ack
    Nak
    Over
    Nofile
End Enum
