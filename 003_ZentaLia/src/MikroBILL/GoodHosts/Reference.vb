' Declares a message contract for the last-dump-date response and a client class for the same kind
' of SOAP operator-request service, with both blocking and Task-based calls. Every call goes to
' ClientBase.Channel through a message-level member that implements the contract interface.
' Blocking convenience methods fill a request Body, call through the interface, and spread the
' response Body across ByRef out arguments. Task-based methods build the request the same way but
' return the whole response for the caller to read. getResult and getResultSocResources send
' different request types but share one response type, so both unpack the same fields.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace ZentaLia.GoodHosts
    
    ''' <summary>
    ''' IsWrapped:=true makes the body a single wrapper element named getLastDumpDateResponse in the
    ''' given namespace. Its members are the body parts inside that element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getLastDumpDateResponse", WrapperNamespace:="http://vigruzki.rkn.gov.ru/OperatorRequest/", IsWrapped:=true)>  _
    Public Class getLastDumpDateResponse
        
        ''' <summary>
        ''' Namespace:="" makes this part an unqualified child of the wrapper. Because it is a Long,
        ''' a response that omits it yields 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="", Order:=0)>  _
        Public lastDumpDate As Long
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal lastDumpDate As Long)
            MyBase.New
            Me.lastDumpDate = lastDumpDate
        End Sub
    End Class
    
    ''' <summary>
    ''' Inherits channel management from ClientBase and implements every contract member by
    ''' forwarding to Channel. The Public overloads are the entry points meant for everyday callers.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class OperatorRequestPortTypeClient
        Inherits System.ServiceModel.ClientBase(Of MikroBILL.GoodHosts.OperatorRequestPortType)
        Implements MikroBILL.GoodHosts.OperatorRequestPortType
        
        ''' <summary>
        ''' Reads the default endpoint from configuration. The other constructors pick a named
        ''' endpoint, replace its address, or supply a binding and address without any
        ''' configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Forwards the message wrapper unchanged. The convenience overload reaches it by casting
        ''' Me to the interface, because its own signature differs.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getLastDumpDate(ByVal request As MikroBILL.GoodHosts.getLastDumpDateRequest) As MikroBILL.GoodHosts.getLastDumpDateResponse Implements MikroBILL.GoodHosts.OperatorRequestPortType.getLastDumpDate
            Return MyBase.Channel.getLastDumpDate(request)
        End Function
        
        ''' <summary>
        ''' Sends a request with no Body assigned and returns the lastDumpDate field of the response
        ''' directly.
        ''' </summary>
        Public Function getLastDumpDate() As Long
            Dim inValue As MikroBILL.GoodHosts.getLastDumpDateRequest = New MikroBILL.GoodHosts.getLastDumpDateRequest
            Dim retVal As MikroBILL.GoodHosts.getLastDumpDateResponse = CType(Me,MikroBILL.GoodHosts.OperatorRequestPortType).getLastDumpDate(inValue)
            Return retVal.lastDumpDate
        End Function
        
        ''' <summary>
        ''' Returns the channel's Task as it is. Any failure surfaces through that Task, not through
        ''' this method.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getLastDumpDateAsync(ByVal request As MikroBILL.GoodHosts.getLastDumpDateRequest) As System.Threading.Tasks.Task(Of MikroBILL.GoodHosts.getLastDumpDateResponse) Implements MikroBILL.GoodHosts.OperatorRequestPortType.getLastDumpDateAsync
            Return MyBase.Channel.getLastDumpDateAsync(request)
        End Function
        
        ''' <summary>
        ''' Builds the same request as the blocking form but returns the full response. The caller
        ''' reads lastDumpDate from the completed Task.
        ''' </summary>
        Public Function getLastDumpDateAsync() As System.Threading.Tasks.Task(Of MikroBILL.GoodHosts.getLastDumpDateResponse)
            Dim inValue As MikroBILL.GoodHosts.getLastDumpDateRequest = New MikroBILL.GoodHosts.getLastDumpDateRequest
            Return CType(Me,MikroBILL.GoodHosts.OperatorRequestPortType).getLastDumpDateAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getLastDumpDateEx(ByVal request As MikroBILL.GoodHosts.getLastDumpDateExRequest) As MikroBILL.GoodHosts.getLastDumpDateExResponse Implements MikroBILL.GoodHosts.OperatorRequestPortType.getLastDumpDateEx
            Return MyBase.Channel.getLastDumpDateEx(request)
        End Function
        
        ''' <summary>
        ''' Sends an empty Body and, in one round trip, fills six out arguments and returns
        ''' lastDumpDate. The out assignments run only after the call returns, so a thrown exception
        ''' leaves the caller's variables untouched.
        ''' </summary>
        Public Function getLastDumpDateEx(<System.Runtime.InteropServices.OutAttribute()> ByRef lastDumpDateUrgently As Long, <System.Runtime.InteropServices.OutAttribute()> ByRef lastDumpDateSocResources As Long, <System.Runtime.InteropServices.OutAttribute()> ByRef webServiceVersion As String, <System.Runtime.InteropServices.OutAttribute()> ByRef dumpFormatVersion As String, <System.Runtime.InteropServices.OutAttribute()> ByRef dumpFormatVersionSocResources As String, <System.Runtime.InteropServices.OutAttribute()> ByRef docVersion As String) As Long
            Dim inValue As MikroBILL.GoodHosts.getLastDumpDateExRequest = New MikroBILL.GoodHosts.getLastDumpDateExRequest()
            inValue.Body = New MikroBILL.GoodHosts.getLastDumpDateExRequestBody()
            Dim retVal As MikroBILL.GoodHosts.getLastDumpDateExResponse = CType(Me,MikroBILL.GoodHosts.OperatorRequestPortType).getLastDumpDateEx(inValue)
            lastDumpDateUrgently = retVal.Body.lastDumpDateUrgently
            lastDumpDateSocResources = retVal.Body.lastDumpDateSocResources
            webServiceVersion = retVal.Body.webServiceVersion
            dumpFormatVersion = retVal.Body.dumpFormatVersion
            dumpFormatVersionSocResources = retVal.Body.dumpFormatVersionSocResources
            docVersion = retVal.Body.docVersion
            Return retVal.Body.lastDumpDate
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getLastDumpDateExAsync(ByVal request As MikroBILL.GoodHosts.getLastDumpDateExRequest) As System.Threading.Tasks.Task(Of MikroBILL.GoodHosts.getLastDumpDateExResponse) Implements MikroBILL.GoodHosts.OperatorRequestPortType.getLastDumpDateExAsync
            Return MyBase.Channel.getLastDumpDateExAsync(request)
        End Function
        
        ''' <summary>
        ''' Sets an empty Body just like the blocking form, then returns the Task of the whole
        ''' response so the caller can reach all of its fields.
        ''' </summary>
        Public Function getLastDumpDateExAsync() As System.Threading.Tasks.Task(Of MikroBILL.GoodHosts.getLastDumpDateExResponse)
            Dim inValue As MikroBILL.GoodHosts.getLastDumpDateExRequest = New MikroBILL.GoodHosts.getLastDumpDateExRequest()
            inValue.Body = New MikroBILL.GoodHosts.getLastDumpDateExRequestBody()
            Return CType(Me,MikroBILL.GoodHosts.OperatorRequestPortType).getLastDumpDateExAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function sendRequest(ByVal request As MikroBILL.GoodHosts.sendRequestRequest) As MikroBILL.GoodHosts.sendRequestResponse Implements MikroBILL.GoodHosts.OperatorRequestPortType.sendRequest
            Return MyBase.Channel.sendRequest(request)
        End Function
        
        ''' <summary>
        ''' Copies the file arrays and format string into a new Body by reference. It returns result
        ''' and passes resultComment and code back through out arguments.
        ''' </summary>
        Public Function sendRequest(ByVal requestFile() As Byte, ByVal signatureFile() As Byte, ByVal dumpFormatVersion As String, <System.Runtime.InteropServices.OutAttribute()> ByRef resultComment As String, <System.Runtime.InteropServices.OutAttribute()> ByRef code As String) As Boolean
            Dim inValue As MikroBILL.GoodHosts.sendRequestRequest = New MikroBILL.GoodHosts.sendRequestRequest()
            inValue.Body = New MikroBILL.GoodHosts.sendRequestRequestBody()
            inValue.Body.requestFile = requestFile
            inValue.Body.signatureFile = signatureFile
            inValue.Body.dumpFormatVersion = dumpFormatVersion
            Dim retVal As MikroBILL.GoodHosts.sendRequestResponse = CType(Me,MikroBILL.GoodHosts.OperatorRequestPortType).sendRequest(inValue)
            resultComment = retVal.Body.resultComment
            code = retVal.Body.code
            Return retVal.Body.result
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function sendRequestAsync(ByVal request As MikroBILL.GoodHosts.sendRequestRequest) As System.Threading.Tasks.Task(Of MikroBILL.GoodHosts.sendRequestResponse) Implements MikroBILL.GoodHosts.OperatorRequestPortType.sendRequestAsync
            Return MyBase.Channel.sendRequestAsync(request)
        End Function
        
        ''' <summary>
        ''' Task-returning methods cannot hand values back through ByRef, so this returns the whole
        ''' response. The caller reads result, resultComment and code from its Body.
        ''' </summary>
        Public Function sendRequestAsync(ByVal requestFile() As Byte, ByVal signatureFile() As Byte, ByVal dumpFormatVersion As String) As System.Threading.Tasks.Task(Of MikroBILL.GoodHosts.sendRequestResponse)
            Dim inValue As MikroBILL.GoodHosts.sendRequestRequest = New MikroBILL.GoodHosts.sendRequestRequest()
            inValue.Body = New MikroBILL.GoodHosts.sendRequestRequestBody()
            inValue.Body.requestFile = requestFile
            inValue.Body.signatureFile = signatureFile
            inValue.Body.dumpFormatVersion = dumpFormatVersion
            Return CType(Me,MikroBILL.GoodHosts.OperatorRequestPortType).sendRequestAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getResult(ByVal request As MikroBILL.GoodHosts.getResultRequest) As MikroBILL.GoodHosts.getResultResponse Implements MikroBILL.GoodHosts.OperatorRequestPortType.getResult
            Return MyBase.Channel.getResult(request)
        End Function
        
        ''' <summary>
        ''' Sends only code. It returns result and unpacks six Body fields. A response without
        ''' registerZipArchive leaves that argument Nothing.
        ''' </summary>
        Public Function getResult(ByVal code As String, <System.Runtime.InteropServices.OutAttribute()> ByRef resultComment As String, <System.Runtime.InteropServices.OutAttribute()> ByRef registerZipArchive() As Byte, <System.Runtime.InteropServices.OutAttribute()> ByRef resultCode As Integer, <System.Runtime.InteropServices.OutAttribute()> ByRef dumpFormatVersion As String, <System.Runtime.InteropServices.OutAttribute()> ByRef operatorName As String, <System.Runtime.InteropServices.OutAttribute()> ByRef inn As String) As Boolean
            Dim inValue As MikroBILL.GoodHosts.getResultRequest = New MikroBILL.GoodHosts.getResultRequest()
            inValue.Body = New MikroBILL.GoodHosts.getResultRequestBody()
            inValue.Body.code = code
            Dim retVal As MikroBILL.GoodHosts.getResultResponse = CType(Me,MikroBILL.GoodHosts.OperatorRequestPortType).getResult(inValue)
            resultComment = retVal.Body.resultComment
            registerZipArchive = retVal.Body.registerZipArchive
            resultCode = retVal.Body.resultCode
            dumpFormatVersion = retVal.Body.dumpFormatVersion
            operatorName = retVal.Body.operatorName
            inn = retVal.Body.inn
            Return retVal.Body.result
        End Function
        
        ''' <summary>
        ''' Bracketed name differs from the contract member it implements. Callers reach this
        ''' message-level form only through the interface, while the public getResultAsync(code)
        ''' below keeps the plain name.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function [GoodHosts_OperatorRequestPortType_getResultAsync](ByVal request As MikroBILL.GoodHosts.getResultRequest) As System.Threading.Tasks.Task(Of MikroBILL.GoodHosts.getResultResponse) Implements MikroBILL.GoodHosts.OperatorRequestPortType.getResultAsync
            Return MyBase.Channel.getResultAsync(request)
        End Function
        
        ''' <summary>
        ''' Wraps code in a new Body and returns the Task of the full response. The caller reads
        ''' result and the other fields from its Body.
        ''' </summary>
        Public Function getResultAsync(ByVal code As String) As System.Threading.Tasks.Task(Of MikroBILL.GoodHosts.getResultResponse)
            Dim inValue As MikroBILL.GoodHosts.getResultRequest = New MikroBILL.GoodHosts.getResultRequest()
            inValue.Body = New MikroBILL.GoodHosts.getResultRequestBody()
            inValue.Body.code = code
            Return CType(Me,MikroBILL.GoodHosts.OperatorRequestPortType).getResultAsync(inValue)
        End Function
        
        ''' <summary>
        ''' Takes its own request type but returns getResultResponse, the same type getResult
        ''' returns.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getResultSocResources(ByVal request As MikroBILL.GoodHosts.getResultSocResourcesRequest) As MikroBILL.GoodHosts.getResultResponse Implements MikroBILL.GoodHosts.OperatorRequestPortType.getResultSocResources
            Return MyBase.Channel.getResultSocResources(request)
        End Function
        
        ''' <summary>
        ''' Fills the getResultSocResources request Body with code. Because the response type is
        ''' shared, it unpacks exactly the same seven values as getResult.
        ''' </summary>
        Public Function getResultSocResources(ByVal code As String, <System.Runtime.InteropServices.OutAttribute()> ByRef resultComment As String, <System.Runtime.InteropServices.OutAttribute()> ByRef registerZipArchive() As Byte, <System.Runtime.InteropServices.OutAttribute()> ByRef resultCode As Integer, <System.Runtime.InteropServices.OutAttribute()> ByRef dumpFormatVersion As String, <System.Runtime.InteropServices.OutAttribute()> ByRef operatorName As String, <System.Runtime.InteropServices.OutAttribute()> ByRef inn As String) As Boolean
            Dim inValue As MikroBILL.GoodHosts.getResultSocResourcesRequest = New MikroBILL.GoodHosts.getResultSocResourcesRequest()
            inValue.Body = New MikroBILL.GoodHosts.getResultSocResourcesRequestBody()
            inValue.Body.code = code
            Dim retVal As MikroBILL.GoodHosts.getResultResponse = CType(Me,MikroBILL.GoodHosts.OperatorRequestPortType).getResultSocResources(inValue)
            resultComment = retVal.Body.resultComment
            registerZipArchive = retVal.Body.registerZipArchive
            resultCode = retVal.Body.resultCode
            dumpFormatVersion = retVal.Body.dumpFormatVersion
            operatorName = retVal.Body.operatorName
            inn = retVal.Body.inn
            Return retVal.Body.result
        End Function
        
        ''' <summary>
        ''' Has no convenience overload. The caller must build the request and set Body.code before
        ''' calling, then read the fields from the response's Body.
        ''' </summary>
        Public Function getResultSocResourcesAsync(ByVal request As MikroBILL.GoodHosts.getResultSocResourcesRequest) As System.Threading.Tasks.Task(Of MikroBILL.GoodHosts.getResultResponse) Implements MikroBILL.GoodHosts.OperatorRequestPortType.getResultSocResourcesAsync
            Return MyBase.Channel.getResultSocResourcesAsync(request)
        End Function
    End Class
End Namespace
