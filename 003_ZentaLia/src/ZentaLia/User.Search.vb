' The names the client list's search (AcceptFilter, 006_MellaRio/src/Core.AcceptFilter.vb, which both consoles
' build) reads of a client's personal data: the console's names of this record's fields, and their
' upper-case forms (the console's record keeps them; here they are made when read). The record
' has no MAX messenger field.
Namespace ZentaLia
Partial Class User
    Partial Friend Class PersonalInfo2
        Friend ReadOnly Property Surname As String
            Get
                Return SecondName
            End Get
        End Property
        Friend ReadOnly Property MiddleName As String
            Get
                Return ThirdName
            End Get
        End Property
        Friend ReadOnly Property MailUP As String
            Get
                Return _MailUP
            End Get
        End Property
        Friend ReadOnly Property Telegram_UP As String
            Get
                Return ICQ.ToUpper
            End Get
        End Property
        Friend ReadOnly Property WhatsApp_UP As String
            Get
                Return Skype.ToUpper
            End Get
        End Property
        Friend ReadOnly Property MAX_UP As String
            Get
                Return ""
            End Get
        End Property
        Friend ReadOnly Property CommentsUP As String
            Get
                Return Comments.ToUpper
            End Get
        End Property
        Friend ReadOnly Property Comments2UP As String
            Get
                Return Comments2.ToUpper
            End Get
        End Property
        Friend ReadOnly Property Comments3UP As String
            Get
                Return Comments3.ToUpper
            End Get
        End Property
        Friend ReadOnly Property Comments4UP As String
            Get
                Return Comments4.ToUpper
            End Get
        End Property
        Friend ReadOnly Property Company_UP As String
            Get
                Return Company.ToUpper
            End Get
        End Property
        Friend ReadOnly Property Principal_UP As String
            Get
                Return Principal.ToUpper
            End Get
        End Property
        Friend ReadOnly Property LegalAddress_UP As String
            Get
                Return LegalAddress.ToUpper
            End Get
        End Property
        Friend ReadOnly Property MailingAddress_UP As String
            Get
                Return MailingAddress.ToUpper
            End Get
        End Property
        Friend ReadOnly Property BillingAddress_UP As String
            Get
                Return BillingAddress.ToUpper
            End Get
        End Property
        Friend ReadOnly Property ContactPerson_UP As String
            Get
                Return ContactPerson.ToUpper
            End Get
        End Property
    End Class
End Class
End Namespace
