Imports System.ServiceModel

Namespace ZentaLia.BadHosts

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     MessageContractAttribute(IsWrapped:=False)> _
    Friend Class sendRequestResponse

        <MessageBodyMemberAttribute(Name:="sendRequestResponse", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As sendRequestResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As sendRequestResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     MessageContractAttribute(IsWrapped:=False)> _
    Friend Class getResultRequest

        <MessageBodyMemberAttribute(Name:="getResult", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As getResultRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As getResultRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="")> _
    Friend Class getResultRequestBody

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public code As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal code As String)
            MyBase.New()
            Me.code = code
        End Sub
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     MessageContractAttribute(IsWrapped:=False)> _
    Friend Class getResultResponse

        <MessageBodyMemberAttribute(Name:="getResultResponse", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As getResultResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As getResultResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

End Namespace
