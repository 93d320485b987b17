' Declares the WCF client contract for the same operator-request service, with a Task-returning
' async twin beside each synchronous operation. Its ConfigurationName differs from the BadHosts
' contract, so it binds to its own endpoint entry in configuration.
Imports System.CodeDom.Compiler
Imports System.ServiceModel

Namespace ZentaLia.GoodHosts
<ServiceContractAttribute(ConfigurationName:="GoodHosts.OperatorRequestPortType", [Namespace]:="http://vigruzki.rkn.gov.ru/OperatorRequest/")>
<GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
Public Interface OperatorRequestPortType

    <OperationContractAttribute(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDate", ReplyAction:="*")>
    Function getLastDumpDate(request As getLastDumpDateRequest) As <MessageParameterAttribute(Name:="lastDumpDate")> getLastDumpDateResponse

    ''' <summary>
    ''' This method shares the Action of getLastDumpDate. WCF pairs a Task-returning method named
    ''' like a synchronous one plus Async into a single operation, so a caller may use either form.
    ''' </summary>
    <OperationContractAttribute(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDate", ReplyAction:="*")>
    Function getLastDumpDateAsync(request As getLastDumpDateRequest) As Task(Of getLastDumpDateResponse)

    <OperationContractAttribute(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDateEx", ReplyAction:="*")>
    Function getLastDumpDateEx(request As getLastDumpDateExRequest) As getLastDumpDateExResponse

    <OperationContractAttribute(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDateEx", ReplyAction:="*")>
    Function getLastDumpDateExAsync(request As getLastDumpDateExRequest) As Task(Of getLastDumpDateExResponse)

    <OperationContractAttribute(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/sendRequest", ReplyAction:="*")>
    Function sendRequest(request As sendRequestRequest) As sendRequestResponse

    <OperationContractAttribute(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/sendRequest", ReplyAction:="*")>
    Function sendRequestAsync(request As sendRequestRequest) As Task(Of sendRequestResponse)

    ''' <summary>
    ''' getResult is mapped to the getResultSocResources action. It therefore targets the same
    ''' service operation as getResultSocResources while sending a getResultRequest body.
    ''' </summary>
    <OperationContractAttribute(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getResultSocResources", ReplyAction:="*")>
    Function getResult(request As getResultRequest) As getResultResponse

    <OperationContractAttribute(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getResultSocResources", ReplyAction:="*")>
    Function getResultAsync(request As getResultRequest) As Task(Of getResultResponse)

    ''' <summary>
    ''' This operation takes its own request type but returns getResultResponse, the same response
    ''' type that getResult returns.
    ''' </summary>
    <OperationContractAttribute(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getResultSocResources", ReplyAction:="*")>
    Function getResultSocResources(request As getResultSocResourcesRequest) As getResultResponse

    <OperationContractAttribute(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getResultSocResources", ReplyAction:="*")>
    Function getResultSocResourcesAsync(request As getResultSocResourcesRequest) As Task(Of getResultResponse)

End Interface
End Namespace
