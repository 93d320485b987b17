''' <summary>
''' Keeps activation and licensing state as mutable Friend fields with defaults: device lists, CPU
''' identifiers, a login, per-feature enable flags, beta flags, an update end date and user limits.
''' </summary>
Class Activation
    Friend Dev As New List(Of String)
    Friend DevLayout As New List(Of ActDev)

    Friend CPUcode As String = ""
    Friend CPUname As String = ""

    ' za PROD verzije NoProblem = False / BETA uvek true
    Friend NoProblem As Boolean = True
    Friend Login As String = ""
    Friend NoProblemPayEngine As Boolean = False
    Friend NoProblemTV As Boolean = False
    Friend NoProblemFiscalize As Boolean = False
    Friend NoProblemMikroEXPORT As Boolean = False
    Friend Property NoProblemMSG As Boolean = False
    Friend Property NoProblemMikroCHAT As Boolean = False
    Friend NoProblemSoft As Boolean = False
    Friend NoProblemStock As Boolean = False
    Friend BetaTester As Boolean
    Friend BetaTester2 As Boolean
    ''' <summary>
    ''' Assigning Nothing to a Date yields Date.MinValue, so an unset end date holds that minimum
    ''' rather than an empty value.
    ''' </summary>
    Friend EndUpdatesDate As Date = Nothing
    Friend Property USR_LIM As Long = 10
    Friend ETALON_USR_LIM As Long = 10

    Public Class ActDev
        Friend ID As String = ""
        Friend Name As String = ""

        ''' <summary>
        ''' This is the only constructor, so every entry is created with both an ID and a name.
        ''' </summary>
        Sub New(ID_ As String, Name_ As String)
            ID = ID_
            Name = Name_
        End Sub
    End Class
End Class
