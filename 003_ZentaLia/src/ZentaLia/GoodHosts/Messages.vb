Imports System.ServiceModel

Namespace ZentaLia.GoodHosts

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getLastDumpDate", WrapperNamespace:="http://vigruzki.rkn.gov.ru/OperatorRequest/", IsWrapped:=True)> _
    Public Class getLastDumpDateRequest

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class getLastDumpDateExRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="getLastDumpDateEx", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As getLastDumpDateExRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As getLastDumpDateExRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.Runtime.Serialization.DataContractAttribute()> _
    Public Class getLastDumpDateExRequestBody

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class getLastDumpDateExResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="getLastDumpDateExResponse", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As getLastDumpDateExResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As getLastDumpDateExResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class sendRequestRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="sendRequest", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As sendRequestRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As sendRequestRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class sendRequestResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="sendRequestResponse", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As sendRequestResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As sendRequestResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class getResultRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="getResult", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As getResultRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As getResultRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="")> _
    Public Class getResultRequestBody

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

    ''' <summary>
    ''' getResult and getResultSocResources are both sent with the getResultSocResources action
    ''' (see OperatorRequestPortType), so the reply body is the one of that operation.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class getResultResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="getResultSocResourcesResponse", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As getResultResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As getResultResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class getResultSocResourcesRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="getResultSocResources", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As getResultSocResourcesRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As getResultSocResourcesRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="")> _
    Public Class getResultSocResourcesRequestBody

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

End Namespace
