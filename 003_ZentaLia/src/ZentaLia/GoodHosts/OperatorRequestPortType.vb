' Declares the WCF service contract for the GoodHosts client proxy, which calls SOAP operations
' that send wrapped request messages and receive wrapped responses. Each operation comes as a
' pair: a blocking form and an Async form that returns a Task. Both forms of a pair share one
' Action, so callers can use either without changing the message on the wire. ReplyAction "*"
' accepts a reply whatever action header it carries.
Imports System
Imports System.CodeDom.Compiler
Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.Threading.Tasks
Imports System.Xml.Serialization

Namespace ZentaLia.GoodHosts

    ''' <summary>
    ''' ConfigurationName must match the endpoint contract name in configuration, or the proxy
    ''' cannot find its binding and address.
    ''' </summary>
    <GeneratedCode("System.ServiceModel", "4.0.0.0"),
     ServiceContract(Namespace:="http://vigruzki.rkn.gov.ru/OperatorRequest/", ConfigurationName:="GoodHosts.OperatorRequestPortType")>
    Public Interface OperatorRequestPortType

        <OperationContract(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDate", ReplyAction:="*")>
        Function getLastDumpDate(ByVal request As ZentaLia.GoodHosts.getLastDumpDateRequest) As <MessageParameter(Name:="lastDumpDate")> ZentaLia.GoodHosts.getLastDumpDateResponse

        ''' <summary>
        ''' WCF treats an operation named with the Async suffix and returning Task as the task-based
        ''' form of the operation without that suffix, so it needs the same Action as its blocking
        ''' twin.
        ''' </summary>
        <OperationContract(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDate", ReplyAction:="*")>
        Function getLastDumpDateAsync(ByVal request As ZentaLia.GoodHosts.getLastDumpDateRequest) As Task(Of ZentaLia.GoodHosts.getLastDumpDateResponse)

        <OperationContract(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDateEx", ReplyAction:="*")>
        Function getLastDumpDateEx(ByVal request As ZentaLia.GoodHosts.getLastDumpDateExRequest) As ZentaLia.GoodHosts.getLastDumpDateExResponse

        <OperationContract(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDateEx", ReplyAction:="*")>
        Function getLastDumpDateExAsync(ByVal request As ZentaLia.GoodHosts.getLastDumpDateExRequest) As Task(Of ZentaLia.GoodHosts.getLastDumpDateExResponse)

        <OperationContract(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/sendRequest", ReplyAction:="*")>
        Function sendRequest(ByVal request As ZentaLia.GoodHosts.sendRequestRequest) As ZentaLia.GoodHosts.sendRequestResponse

        <OperationContract(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/sendRequest", ReplyAction:="*")>
        Function sendRequestAsync(ByVal request As ZentaLia.GoodHosts.sendRequestRequest) As Task(Of ZentaLia.GoodHosts.sendRequestResponse)

        ''' <summary>
        ''' getResult is sent under the getResultSocResources action, not under a getResult action.
        ''' </summary>
        <OperationContract(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getResultSocResources", ReplyAction:="*")>
        Function getResult(ByVal request As ZentaLia.GoodHosts.getResultRequest) As ZentaLia.GoodHosts.getResultResponse

        <OperationContract(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getResultSocResources", ReplyAction:="*")>
        Function getResultAsync(ByVal request As ZentaLia.GoodHosts.getResultRequest) As Task(Of ZentaLia.GoodHosts.getResultResponse)

        ''' <summary>
        ''' Shares its Action and its getResultResponse return type with getResult, and differs only
        ''' in its request type.
        ''' </summary>
        <OperationContract(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getResultSocResources", ReplyAction:="*")>
        Function getResultSocResources(ByVal request As ZentaLia.GoodHosts.getResultSocResourcesRequest) As ZentaLia.GoodHosts.getResultResponse

        <OperationContract(Action:="http://vigruzki.rkn.gov.ru/services/OperatorRequest/getResultSocResources", ReplyAction:="*")>
        Function getResultSocResourcesAsync(ByVal request As ZentaLia.GoodHosts.getResultSocResourcesRequest) As Task(Of ZentaLia.GoodHosts.getResultResponse)
    End Interface

End Namespace
