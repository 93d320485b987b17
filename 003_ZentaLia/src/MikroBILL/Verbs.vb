' Telnet command bytes: IAC introduces a command, and the rest negotiate options.
Namespace ZentaLia
Friend Enum Verbs
    WILL = 251
    WONT = 252
    [DO] = 253
    DONT = 254
    IAC = 255
End Enum
End Namespace
