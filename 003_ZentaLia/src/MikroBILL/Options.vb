' Telnet option codes used during negotiation; 3 is Suppress Go Ahead.
Namespace ZentaLia
Friend Enum Options
    SGA = 3
End Enum
End Namespace
