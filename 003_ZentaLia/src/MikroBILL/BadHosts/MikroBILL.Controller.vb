' Defines the WCF message contracts that shape the SOAP envelopes for three operations: reading
' the last dump date, its extended form, and sending a request. WCF serializes a request instance
' into the outgoing message body and fills a response type's public fields from the reply. The
' getLastDumpDate pair is wrapped, so its members sit inside an element that the attribute names.
' The Ex and sendRequest types are unwrapped, and each carries one Body member whose element name
' plays that wrapper role.
Imports System.ServiceModel

Namespace ZentaLia.BadHosts

    ''' <summary>
    ''' No body members are declared, so the wrapped message is just an empty getLastDumpDate
    ''' element in the service namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     MessageContractAttribute(WrapperName:="getLastDumpDate", WrapperNamespace:="http://vigruzki.rkn.gov.ru/OperatorRequest/", IsWrapped:=True)> _
    Friend Class getLastDumpDateRequest

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     MessageContractAttribute(WrapperName:="getLastDumpDateResponse", WrapperNamespace:="http://vigruzki.rkn.gov.ru/OperatorRequest/", IsWrapped:=True)> _
    Friend Class getLastDumpDateResponse

        ''' <summary>
        ''' An empty namespace leaves the lastDumpDate element unqualified inside the
        ''' namespace-qualified wrapper. Order 0 places it first in the body.
        ''' </summary>
        <MessageBodyMemberAttribute([Namespace]:="", Order:=0)> _
        Public lastDumpDate As Long

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The parameterless constructor above serves deserialization. This overload lets calling
        ''' code build a filled response.
        ''' </summary>
        Public Sub New(ByVal lastDumpDate As Long)
            MyBase.New()
            Me.lastDumpDate = lastDumpDate
        End Sub
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     MessageContractAttribute(IsWrapped:=False)> _
    Friend Class getLastDumpDateExRequest

        ''' <summary>
        ''' With IsWrapped False, the Name here becomes the top-level body element. This produces
        ''' the same outer shape a wrapped contract would.
        ''' </summary>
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

    ''' <summary>
    ''' It is a data contract with no data members, so it serializes as an empty element. The
    ''' operation therefore sends no parameters.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.Runtime.Serialization.DataContractAttribute()> _
    Friend Class getLastDumpDateExRequestBody

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     MessageContractAttribute(IsWrapped:=False)> _
    Friend Class getLastDumpDateExResponse

        ''' <summary>
        ''' The Name and Namespace must match the reply's element for deserialization to populate
        ''' Body.
        ''' </summary>
        <MessageBodyMemberAttribute(Name:="getLastDumpDateExResponse", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As getLastDumpDateExResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As getLastDumpDateExResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     MessageContractAttribute(IsWrapped:=False)> _
    Friend Class sendRequestRequest

        ''' <summary>
        ''' The sendRequest element is written from this Body, following the same unwrapped pattern
        ''' as the Ex request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="sendRequest", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/", Order:=0)> _
        Public Body As sendRequestRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Body is stored without a Nothing check, so any null handling falls to the serializer.
        ''' </summary>
        Public Sub New(ByVal Body As sendRequestRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

End Namespace
