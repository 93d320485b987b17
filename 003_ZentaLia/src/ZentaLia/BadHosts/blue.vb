' Defines a SOAP client for an operator request service and the message bodies it exchanges, in
' two namespaces. In BadHosts, OperatorRequestPortTypeClient exposes each operation in two forms.
' One is an interface method that passes a whole request message straight to the WCF channel. The
' other is a convenience overload that builds that message from plain arguments, calls the
' interface method and unpacks the response body into a return value and ByRef outputs. The body
' classes are data contracts whose Order values fix element order on the wire and whose
' EmitDefaultValue settings decide which empty fields are dropped. GoodHosts holds public body
' classes of the same shape with extra members, and no client.
Imports System.ServiceModel

Namespace ZentaLia.BadHosts
    ''' <summary>
    ''' Response body for getLastDumpDateEx, which the client copies out field by field. The two
    ''' Long members have no EmitDefaultValue setting, so a value of 0 is still written, while a
    ''' string that is Nothing is left out of the message. The empty Namespace puts every element in
    ''' no XML namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="")> _
    Friend Class getLastDumpDateExResponseBody

        ''' <summary>
        ''' Becomes the function result of the convenience getLastDumpDateEx overload; every other
        ''' member goes to one of its ByRef outputs.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)> _
        Public lastDumpDate As Long

        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)> _
        Public lastDumpDateUrgently As Long

        ''' <summary>
        ''' With EmitDefaultValue False, a Nothing value is omitted from the message rather than
        ''' sent as nil, and an absent element reads back as Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public webServiceVersion As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)> _
        Public dumpFormatVersion As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)> _
        Public docVersion As String

        ''' <summary>
        ''' Leaves every field at its default: 0 for the Longs and Nothing for the strings.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Assigns the five members in the same sequence as their Order values 0 to 4.
        ''' </summary>
        Public Sub New(ByVal lastDumpDate As Long, ByVal lastDumpDateUrgently As Long, ByVal webServiceVersion As String, ByVal dumpFormatVersion As String, ByVal docVersion As String)
            MyBase.New()
            Me.lastDumpDate = lastDumpDate
            Me.lastDumpDateUrgently = lastDumpDateUrgently
            Me.webServiceVersion = webServiceVersion
            Me.dumpFormatVersion = dumpFormatVersion
            Me.docVersion = docVersion
        End Sub
    End Class

    ''' <summary>
    ''' Request body for sendRequest, filled by the convenience overload from its three arguments.
    ''' Each member omits itself when Nothing, so passing Nothing for signatureFile sends no
    ''' signature element at all. The DataContractSerializer writes the byte arrays as base64 text.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="")> _
    Friend Class sendRequestRequestBody

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public requestFile As Byte()

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public signatureFile As Byte()

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public dumpFormatVersion As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal requestFile As Byte(), ByVal signatureFile As Byte(), ByVal dumpFormatVersion As String)
            MyBase.New()
            Me.requestFile = requestFile
            Me.signatureFile = signatureFile
            Me.dumpFormatVersion = dumpFormatVersion
        End Sub
    End Class

    ''' <summary>
    ''' Response body for sendRequest. result is always serialized, even when False, because it has
    ''' no EmitDefaultValue setting. resultComment and code may be absent and then read back as
    ''' Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="")> _
    Friend Class sendRequestResponseBody

        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)> _
        Public result As Boolean

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public resultComment As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public code As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal result As Boolean, ByVal resultComment As String, ByVal code As String)
            MyBase.New()
            Me.result = result
            Me.resultComment = resultComment
            Me.code = code
        End Sub
    End Class

    ''' <summary>
    ''' Response body for getResult. Both value-type members, result and resultCode, are always
    ''' written. A resultCode of 0 and an element that never arrived both read back as 0.
    ''' registerZipArchive is omitted whenever it is Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="")> _
    Friend Class getResultResponseBody

        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)> _
        Public result As Boolean

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public resultComment As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public registerZipArchive As Byte()

        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)> _
        Public resultCode As Integer

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)> _
        Public dumpFormatVersion As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal result As Boolean, ByVal resultComment As String, ByVal registerZipArchive As Byte(), ByVal resultCode As Integer, ByVal dumpFormatVersion As String)
            MyBase.New()
            Me.result = result
            Me.resultComment = resultComment
            Me.registerZipArchive = registerZipArchive
            Me.resultCode = resultCode
            Me.dumpFormatVersion = dumpFormatVersion
        End Sub
    End Class

    ''' <summary>
    ''' Client proxy for OperatorRequestPortType built on ClientBase, which creates and owns the
    ''' channel that every interface method forwards to. Each instance holds one channel, so close
    ''' or dispose it after use as with any ClientBase. Once the channel has faulted, use a new
    ''' instance.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Friend Class OperatorRequestPortTypeClient
        Inherits System.ServiceModel.ClientBase(Of BadHosts.OperatorRequestPortType)
        Implements BadHosts.OperatorRequestPortType

        ''' <summary>
        ''' Uses the single endpoint configured for this contract in the application configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Selects a named endpoint element from configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Uses the named configured endpoint but replaces its address with remoteAddress, given as
        ''' a URI string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Needs no configuration, because the binding and address are supplied in code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Interface implementation that hands the request to the channel unchanged. Communication
        ''' errors and SOAP faults surface here as exceptions. EditorBrowsable Advanced keeps it out
        ''' of default IntelliSense, so callers normally see the plain overload.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function getLastDumpDate(ByVal request As BadHosts.getLastDumpDateRequest) As BadHosts.getLastDumpDateResponse Implements BadHosts.OperatorRequestPortType.getLastDumpDate
            Return MyBase.Channel.getLastDumpDate(request)
        End Function

        ''' <summary>
        ''' Sends a new getLastDumpDateRequest with nothing set on it. It reads lastDumpDate
        ''' directly from the response object rather than from a Body, unlike the Ex overload.
        ''' </summary>
        Public Function getLastDumpDate() As Long
            Dim inValue As BadHosts.getLastDumpDateRequest = New BadHosts.getLastDumpDateRequest
            ' Casting Me to the interface routes the call through the Implements method above,
            ' which is the member bound to the interface.
            Dim retVal As BadHosts.getLastDumpDateResponse = CType(Me, BadHosts.OperatorRequestPortType).getLastDumpDate(inValue)
            Return retVal.lastDumpDate
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function getLastDumpDateEx(ByVal request As BadHosts.getLastDumpDateExRequest) As BadHosts.getLastDumpDateExResponse Implements BadHosts.OperatorRequestPortType.getLastDumpDateEx
            Return MyBase.Channel.getLastDumpDateEx(request)
        End Function

        ''' <summary>
        ''' Unwraps the response into one return value and four outputs: lastDumpDate is returned
        ''' and the rest are written to the ByRef arguments. The outputs are assigned only after the
        ''' call returns, so if it throws they keep whatever the caller passed in.
        ''' </summary>
        Public Function getLastDumpDateEx(<System.Runtime.InteropServices.OutAttribute()> ByRef lastDumpDateUrgently As Long, <System.Runtime.InteropServices.OutAttribute()> ByRef webServiceVersion As String, <System.Runtime.InteropServices.OutAttribute()> ByRef dumpFormatVersion As String, <System.Runtime.InteropServices.OutAttribute()> ByRef docVersion As String) As Long
            Dim inValue As BadHosts.getLastDumpDateExRequest = New BadHosts.getLastDumpDateExRequest()
            ' A body is attached with no members set, since this overload takes no inputs.
            inValue.Body = New BadHosts.getLastDumpDateExRequestBody()
            Dim retVal As BadHosts.getLastDumpDateExResponse = CType(Me, BadHosts.OperatorRequestPortType).getLastDumpDateEx(inValue)
            lastDumpDateUrgently = retVal.Body.lastDumpDateUrgently
            ' Each of these three strings is Nothing when the response left its element out,
            ' because those members omit defaults.
            webServiceVersion = retVal.Body.webServiceVersion
            dumpFormatVersion = retVal.Body.dumpFormatVersion
            docVersion = retVal.Body.docVersion
            Return retVal.Body.lastDumpDate
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function sendRequest(ByVal request As BadHosts.sendRequestRequest) As BadHosts.sendRequestResponse Implements BadHosts.OperatorRequestPortType.sendRequest
            Return MyBase.Channel.sendRequest(request)
        End Function

        ''' <summary>
        ''' Packs the request file, its signature and the format version into a body and sends it.
        ''' It returns result and delivers resultComment and code through ByRef. For example, a
        ''' response of result True, resultComment absent and code "abc" returns True, sets
        ''' resultComment to Nothing and sets code to "abc".
        ''' </summary>
        Public Function sendRequest(ByVal requestFile() As Byte, ByVal signatureFile() As Byte, ByVal dumpFormatVersion As String, <System.Runtime.InteropServices.OutAttribute()> ByRef resultComment As String, <System.Runtime.InteropServices.OutAttribute()> ByRef code As String) As Boolean
            Dim inValue As BadHosts.sendRequestRequest = New BadHosts.sendRequestRequest
            inValue.Body = New BadHosts.sendRequestRequestBody
            inValue.Body.requestFile = requestFile
            inValue.Body.signatureFile = signatureFile
            inValue.Body.dumpFormatVersion = dumpFormatVersion
            ' Goes through the interface method, so a fault from the channel propagates before any
            ' output is assigned.
            Dim retVal As BadHosts.sendRequestResponse = CType(Me, BadHosts.OperatorRequestPortType).sendRequest(inValue)
            resultComment = retVal.Body.resultComment
            code = retVal.Body.code
            Return retVal.Body.result
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function getResult(ByVal request As BadHosts.getResultRequest) As BadHosts.getResultResponse Implements BadHosts.OperatorRequestPortType.getResult
            Return MyBase.Channel.getResult(request)
        End Function

        ''' <summary>
        ''' Sends only the code string and spreads the five-member response across the return value
        ''' and four ByRef outputs. Its code parameter has the same name as the value sendRequest
        ''' hands back. When the response omits them, registerZipArchive comes back as Nothing and
        ''' resultCode as 0.
        ''' </summary>
        Public Function getResult(ByVal code As String, <System.Runtime.InteropServices.OutAttribute()> ByRef resultComment As String, <System.Runtime.InteropServices.OutAttribute()> ByRef registerZipArchive() As Byte, <System.Runtime.InteropServices.OutAttribute()> ByRef resultCode As Integer, <System.Runtime.InteropServices.OutAttribute()> ByRef dumpFormatVersion As String) As Boolean
            Dim inValue As BadHosts.getResultRequest = New BadHosts.getResultRequest()
            inValue.Body = New BadHosts.getResultRequestBody()
            inValue.Body.code = code
            Dim retVal As BadHosts.getResultResponse = CType(Me, BadHosts.OperatorRequestPortType).getResult(inValue)
            resultComment = retVal.Body.resultComment
            registerZipArchive = retVal.Body.registerZipArchive
            resultCode = retVal.Body.resultCode
            dumpFormatVersion = retVal.Body.dumpFormatVersion
            Return retVal.Body.result
        End Function
    End Class
End Namespace

Namespace ZentaLia.GoodHosts
    ''' <summary>
    ''' Public counterpart of the BadHosts body, with two more members, lastDumpDateSocResources and
    ''' dumpFormatVersionSocResources. Inserting them shifts the Order of later members:
    ''' webServiceVersion moves from 2 to 3 and docVersion from 4 to 6. As a result, the two classes
    ''' expect different element sequences.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="")> _
    Public Class getLastDumpDateExResponseBody

        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)> _
        Public lastDumpDate As Long

        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)> _
        Public lastDumpDateUrgently As Long

        ''' <summary>
        ''' Like the other Longs, this is always written, even when 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)> _
        Public lastDumpDateSocResources As Long

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)> _
        Public webServiceVersion As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)> _
        Public dumpFormatVersion As String

        ''' <summary>
        ''' Omitted when Nothing, like the other strings in this body.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)> _
        Public dumpFormatVersionSocResources As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)> _
        Public docVersion As String

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Takes the seven values in Order sequence.
        ''' </summary>
        Public Sub New(ByVal lastDumpDate As Long, ByVal lastDumpDateUrgently As Long, ByVal lastDumpDateSocResources As Long, ByVal webServiceVersion As String, ByVal dumpFormatVersion As String, ByVal dumpFormatVersionSocResources As String, ByVal docVersion As String)
            MyBase.New()
            Me.lastDumpDate = lastDumpDate
            Me.lastDumpDateUrgently = lastDumpDateUrgently
            Me.lastDumpDateSocResources = lastDumpDateSocResources
            Me.webServiceVersion = webServiceVersion
            Me.dumpFormatVersion = dumpFormatVersion
            Me.dumpFormatVersionSocResources = dumpFormatVersionSocResources
            Me.docVersion = docVersion
        End Sub
    End Class

    ''' <summary>
    ''' Has the same three members, orders and omission rules as the BadHosts
    ''' sendRequestRequestBody, but is Public and has no EditorBrowsable attribute.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="")> _
    Public Class sendRequestRequestBody

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public requestFile As Byte()

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public signatureFile As Byte()

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public dumpFormatVersion As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal requestFile As Byte(), ByVal signatureFile As Byte(), ByVal dumpFormatVersion As String)
            MyBase.New()
            Me.requestFile = requestFile
            Me.signatureFile = signatureFile
            Me.dumpFormatVersion = dumpFormatVersion
        End Sub
    End Class

    ''' <summary>
    ''' Its members and Order values match the BadHosts sendRequestResponseBody, so both classes
    ''' read the same message shape.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="")> _
    Public Class sendRequestResponseBody

        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)> _
        Public result As Boolean

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public resultComment As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public code As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal result As Boolean, ByVal resultComment As String, ByVal code As String)
            MyBase.New()
            Me.result = result
            Me.resultComment = resultComment
            Me.code = code
        End Sub
    End Class

    ''' <summary>
    ''' Extends the BadHosts getResultResponseBody with operatorName and inn at Orders 5 and 6,
    ''' after the five shared members. Because they come last, the first five elements keep the same
    ''' sequence in both classes.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="")> _
    Public Class getResultResponseBody

        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)> _
        Public result As Boolean

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public resultComment As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public registerZipArchive As Byte()

        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)> _
        Public resultCode As Integer

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)> _
        Public dumpFormatVersion As String

        ''' <summary>
        ''' Both added strings are dropped from the message when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)> _
        Public operatorName As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)> _
        Public inn As String

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Takes all seven values in Order sequence. The two added ones come last, so the first
        ''' five arguments line up with the BadHosts constructor.
        ''' </summary>
        Public Sub New(ByVal result As Boolean, ByVal resultComment As String, ByVal registerZipArchive As Byte(), ByVal resultCode As Integer, ByVal dumpFormatVersion As String, ByVal operatorName As String, ByVal inn As String)
            MyBase.New()
            Me.result = result
            Me.resultComment = resultComment
            Me.registerZipArchive = registerZipArchive
            Me.resultCode = resultCode
            Me.dumpFormatVersion = dumpFormatVersion
            Me.operatorName = operatorName
            Me.inn = inn
        End Sub
    End Class
End Namespace
