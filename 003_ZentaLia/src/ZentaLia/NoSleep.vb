' Holds an empty NoSleep class with no members or behavior.
Namespace ZentaLia
Class NoSleep

End Class
End Namespace
