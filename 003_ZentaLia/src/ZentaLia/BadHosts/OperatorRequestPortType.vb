' Declares a WCF service contract for a generated client proxy that calls four SOAP operations,
' each sending a wrapped request message and getting back a wrapped response. The
' ConfigurationName links the contract to an endpoint entry of that name in the application
' configuration.
Imports System
Imports System.CodeDom.Compiler
Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace ZentaLia.BadHosts

    <GeneratedCode("System.ServiceModel", "4.0.0.0"),
     ServiceContract(Namespace:="http://vigruzki.rkn.gov.ru/OperatorRequest/", ConfigurationName:="BadHosts.OperatorRequestPortType")>
    Friend Interface OperatorRequestPortType

        ''' <summary>
        ''' MessageParameter names the reply's return element lastDumpDate so that the response
        ''' deserializes under that element name.
        ''' </summary>
        <OperationContract(Action:="https://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDate", ReplyAction:="*")>
        Function getLastDumpDate(ByVal request As ZentaLia.BadHosts.getLastDumpDateRequest) As <MessageParameter(Name:="lastDumpDate")> ZentaLia.BadHosts.getLastDumpDateResponse

        <OperationContract(Action:="https://vigruzki.rkn.gov.ru/services/OperatorRequest/getLastDumpDateEx", ReplyAction:="*")>
        Function getLastDumpDateEx(ByVal request As ZentaLia.BadHosts.getLastDumpDateExRequest) As ZentaLia.BadHosts.getLastDumpDateExResponse

        ''' <summary>
        ''' Each Action here uses the https scheme, while the GoodHosts contract uses http for the
        ''' same operations, so the two contracts send different action headers.
        ''' </summary>
        <OperationContract(Action:="https://vigruzki.rkn.gov.ru/services/OperatorRequest/sendRequest", ReplyAction:="*")>
        Function sendRequest(ByVal request As ZentaLia.BadHosts.sendRequestRequest) As ZentaLia.BadHosts.sendRequestResponse

        <OperationContract(Action:="https://vigruzki.rkn.gov.ru/services/OperatorRequest/getResult", ReplyAction:="*")>
        Function getResult(ByVal request As ZentaLia.BadHosts.getResultRequest) As ZentaLia.BadHosts.getResultResponse
    End Interface

End Namespace
