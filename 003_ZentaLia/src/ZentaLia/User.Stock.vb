Namespace ZentaLia
Partial Class User
    Partial Friend Class PersonalInfo2
        Partial Friend Class FieldsAndValues
            ''' <summary>
            ''' A copy of the field's value, as the stock window's item editor takes it.
            ''' </summary>
            Friend Function Clone() As FieldsAndValues
                Return DirectCast(MemberwiseClone(), FieldsAndValues)
            End Function
        End Class
    End Class
End Class
End Namespace
