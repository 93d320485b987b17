' Declares the synchronous WCF client contract for an operator-request SOAP service: each
' operation sends one generated request message type and returns its matching response type.
' ConfigurationName links this contract to an endpoint entry in the application configuration.
Imports System.CodeDom.Compiler
Imports System.ServiceModel

Namespace ZentaLia.BadHosts
<ServiceContractAttribute(ConfigurationName:="BadHosts.OperatorRequestPortType", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/")>
<GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
Interface OperatorRequestPortType

    ''' <summary>
    ''' A ReplyAction of * lets the client accept the reply whatever action header it carries.
    ''' MessageParameter names the returned part lastDumpDate.
    ''' </summary>
    <OperationContractAttribute(Action:="https://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDate", ReplyAction:="*")>
    Function getLastDumpDate(request As getLastDumpDateRequest) As <MessageParameterAttribute(Name:="lastDumpDate")> getLastDumpDateResponse

    <OperationContractAttribute(Action:="https://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDateEx", ReplyAction:="*")>
    Function getLastDumpDateEx(request As getLastDumpDateExRequest) As getLastDumpDateExResponse

    <OperationContractAttribute(Action:="https://vigruzki.rkn.gov.ru/services/OperatorRequest/sendRequest", ReplyAction:="*")>
    Function sendRequest(request As sendRequestRequest) As sendRequestResponse

    <OperationContractAttribute(Action:="https://vigruzki.rkn.gov.ru/services/OperatorRequest/getResult", ReplyAction:="*")>
    Function getResult(request As getResultRequest) As getResultResponse

End Interface
End Namespace
