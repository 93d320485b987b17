' Holds an empty ProcessDelayedActions_new class with no members.
Namespace ZentaLia
Class ProcessDelayedActions_new

End Class
End Namespace
