' The server's part of the licence state (the class is the console's Activation.vb, linked): the
' licence period, the device types and the devices found on this host.
Partial Class Activation
    Friend Enum AlgInfo
        Enhance
    End Enum

    Friend Enum EquipmentInfo
        HDD
        USB
    End Enum

    ''' <summary>
    ''' How the licence is checked; Enhance also checks its period.
    ''' </summary>
    Friend Alg As AlgInfo = AlgInfo.Enhance
    ''' <summary>
    ''' The licence period; outside it NoProblem is cleared (States_BG). Unset dates lie outside.
    ''' </summary>
    Friend StartDate As Date
    Friend StopDate As Date
    ''' <summary>
    ''' The device a console was last shown the licence for.
    ''' </summary>
    Friend BlockedAutirizedID As String = ""
    Friend NoProblemStaff As Boolean = False

    Partial Public Class ActDev
        Friend Equipment As EquipmentInfo
        ''' <summary>
        ''' Not 0 for a device of another host.
        ''' </summary>
        Friend Remote As Integer

        Sub New(ID_ As String, Name_ As String, Equipment_ As EquipmentInfo, Remote_ As Integer)
            Me.New(ID_, Name_)
            Equipment = Equipment_
            Remote = Remote_
        End Sub

        Friend ReadOnly Property IsRemoteDevice As Boolean
            Get
                Return Remote <> 0
            End Get
        End Property

        ''' <summary>
        ''' The ID without surrounding spaces and zero characters.
        ''' </summary>
        Friend ReadOnly Property CleanID As String
            Get
                Return ID.Trim(" "c, ChrW(0))
            End Get
        End Property
    End Class
End Class
