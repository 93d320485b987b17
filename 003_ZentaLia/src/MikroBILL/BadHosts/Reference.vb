' Defines the data-contract bodies for a SOAP operator-request service and a client class that
' calls that service. Each public convenience method builds a request wrapper, fills its Body from
' the arguments, and calls its own message-level contract member through the interface. That
' member forwards the wrapper to ClientBase.Channel, where the network call happens. The method
' then copies the response Body fields into ByRef out arguments and returns the main value.
' sendRequest hands back a code string through an out argument, and getResult takes a code string
' as its only input.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace ZentaLia.BadHosts
    
    ''' <summary>
    ''' Payload for sendRequest. EmitDefaultValue:=false on all three members means a Nothing array
    ''' or string is left out of the serialized XML rather than sent as an empty element. Order
    ''' fixes the element sequence as requestFile, signatureFile, dumpFormatVersion. Namespace:=""
    ''' leaves the elements unqualified.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="")>  _
    Friend Class sendRequestRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public requestFile() As Byte
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public signatureFile() As Byte
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public dumpFormatVersion As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the two arrays by reference, not as copies, so changes the caller makes to them
        ''' before the message is serialized are sent.
        ''' </summary>
        Public Sub New(ByVal requestFile() As Byte, ByVal signatureFile() As Byte, ByVal dumpFormatVersion As String)
            MyBase.New
            Me.requestFile = requestFile
            Me.signatureFile = signatureFile
            Me.dumpFormatVersion = dumpFormatVersion
        End Sub
    End Class
    
    ''' <summary>
    ''' Response body for sendRequest. result has no EmitDefaultValue:=false, so it is always
    ''' written, false included; resultComment and code are written only when they are not Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="")>  _
    Friend Class sendRequestResponseBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public result As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public resultComment As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public code As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal result As Boolean, ByVal resultComment As String, ByVal code As String)
            MyBase.New
            Me.result = result
            Me.resultComment = resultComment
            Me.code = code
        End Sub
    End Class
    
    ''' <summary>
    ''' Response body for getResult. result and resultCode are always serialized, so a resultCode of
    ''' 0 appears on the wire instead of being dropped. registerZipArchive, resultComment and
    ''' dumpFormatVersion are left out when Nothing. On reading, a missing optional element leaves
    ''' the field at its default (Nothing, False or 0).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="")>  _
    Friend Class getResultResponseBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public result As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public resultComment As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public registerZipArchive() As Byte
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public resultCode As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public dumpFormatVersion As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal result As Boolean, ByVal resultComment As String, ByVal registerZipArchive() As Byte, ByVal resultCode As Integer, ByVal dumpFormatVersion As String)
            MyBase.New
            Me.result = result
            Me.resultComment = resultComment
            Me.registerZipArchive = registerZipArchive
            Me.resultCode = resultCode
            Me.dumpFormatVersion = dumpFormatVersion
        End Sub
    End Class
    
    ''' <summary>
    ''' ClientBase owns the channel's lifetime and configuration. Each member here either forwards a
    ''' message wrapper to that channel or is a convenience overload that builds the wrapper and
    ''' unpacks the response.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Friend Class OperatorRequestPortTypeClient
        Inherits System.ServiceModel.ClientBase(Of MikroBILL.BadHosts.OperatorRequestPortType)
        Implements MikroBILL.BadHosts.OperatorRequestPortType
        
        ''' <summary>
        ''' Uses the default endpoint from configuration. The overloads below select a named
        ''' endpoint, override its address, or take a binding and address directly so that no
        ''' configuration entry is needed.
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
        ''' Message-level contract member. It is the only place the remote call is made for this
        ''' operation. The typed overload reaches it by casting Me to the interface, which picks
        ''' this signature over the public one with the same name.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getLastDumpDate(ByVal request As MikroBILL.BadHosts.getLastDumpDateRequest) As MikroBILL.BadHosts.getLastDumpDateResponse Implements MikroBILL.BadHosts.OperatorRequestPortType.getLastDumpDate
            Return MyBase.Channel.getLastDumpDate(request)
        End Function
        
        ''' <summary>
        ''' Sends a request that has no Body set and returns lastDumpDate, which is read straight
        ''' from the response rather than from a Body.
        ''' </summary>
        Public Function getLastDumpDate() As Long
            Dim inValue As MikroBILL.BadHosts.getLastDumpDateRequest = New MikroBILL.BadHosts.getLastDumpDateRequest
            Dim retVal As MikroBILL.BadHosts.getLastDumpDateResponse = CType(Me,MikroBILL.BadHosts.OperatorRequestPortType).getLastDumpDate(inValue)
            Return retVal.lastDumpDate
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getLastDumpDateEx(ByVal request As MikroBILL.BadHosts.getLastDumpDateExRequest) As MikroBILL.BadHosts.getLastDumpDateExResponse Implements MikroBILL.BadHosts.OperatorRequestPortType.getLastDumpDateEx
            Return MyBase.Channel.getLastDumpDateEx(request)
        End Function
        
        ''' <summary>
        ''' The request Body is a new, empty instance with no fields set. One round trip fills four
        ''' out arguments and returns lastDumpDate. Because the assignments come after the call, an
        ''' exception from the channel leaves the caller's variables unchanged.
        ''' </summary>
        Public Function getLastDumpDateEx(<System.Runtime.InteropServices.OutAttribute()> ByRef lastDumpDateUrgently As Long, <System.Runtime.InteropServices.OutAttribute()> ByRef webServiceVersion As String, <System.Runtime.InteropServices.OutAttribute()> ByRef dumpFormatVersion As String, <System.Runtime.InteropServices.OutAttribute()> ByRef docVersion As String) As Long
            Dim inValue As MikroBILL.BadHosts.getLastDumpDateExRequest = New MikroBILL.BadHosts.getLastDumpDateExRequest()
            inValue.Body = New MikroBILL.BadHosts.getLastDumpDateExRequestBody()
            Dim retVal As MikroBILL.BadHosts.getLastDumpDateExResponse = CType(Me,MikroBILL.BadHosts.OperatorRequestPortType).getLastDumpDateEx(inValue)
            lastDumpDateUrgently = retVal.Body.lastDumpDateUrgently
            webServiceVersion = retVal.Body.webServiceVersion
            dumpFormatVersion = retVal.Body.dumpFormatVersion
            docVersion = retVal.Body.docVersion
            Return retVal.Body.lastDumpDate
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function sendRequest(ByVal request As MikroBILL.BadHosts.sendRequestRequest) As MikroBILL.BadHosts.sendRequestResponse Implements MikroBILL.BadHosts.OperatorRequestPortType.sendRequest
            Return MyBase.Channel.sendRequest(request)
        End Function
        
        ''' <summary>
        ''' Copies the three arguments into a fresh Body and makes one call. It returns the
        ''' response's result flag and passes resultComment and code back through out arguments.
        ''' </summary>
        Public Function sendRequest(ByVal requestFile() As Byte, ByVal signatureFile() As Byte, ByVal dumpFormatVersion As String, <System.Runtime.InteropServices.OutAttribute()> ByRef resultComment As String, <System.Runtime.InteropServices.OutAttribute()> ByRef code As String) As Boolean
            Dim inValue As MikroBILL.BadHosts.sendRequestRequest = New MikroBILL.BadHosts.sendRequestRequest()
            inValue.Body = New MikroBILL.BadHosts.sendRequestRequestBody()
            inValue.Body.requestFile = requestFile
            inValue.Body.signatureFile = signatureFile
            inValue.Body.dumpFormatVersion = dumpFormatVersion
            Dim retVal As MikroBILL.BadHosts.sendRequestResponse = CType(Me,MikroBILL.BadHosts.OperatorRequestPortType).sendRequest(inValue)
            resultComment = retVal.Body.resultComment
            code = retVal.Body.code
            Return retVal.Body.result
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getResult(ByVal request As MikroBILL.BadHosts.getResultRequest) As MikroBILL.BadHosts.getResultResponse Implements MikroBILL.BadHosts.OperatorRequestPortType.getResult
            Return MyBase.Channel.getResult(request)
        End Function
        
        ''' <summary>
        ''' Sends only the code. It returns result and unpacks four more fields. registerZipArchive
        ''' comes back Nothing when the response carries no archive element. resultCode is an
        ''' Integer, so it reads 0 when absent.
        ''' </summary>
        Public Function getResult(ByVal code As String, <System.Runtime.InteropServices.OutAttribute()> ByRef resultComment As String, <System.Runtime.InteropServices.OutAttribute()> ByRef registerZipArchive() As Byte, <System.Runtime.InteropServices.OutAttribute()> ByRef resultCode As Integer, <System.Runtime.InteropServices.OutAttribute()> ByRef dumpFormatVersion As String) As Boolean
            Dim inValue As MikroBILL.BadHosts.getResultRequest = New MikroBILL.BadHosts.getResultRequest()
            inValue.Body = New MikroBILL.BadHosts.getResultRequestBody()
            inValue.Body.code = code
            Dim retVal As MikroBILL.BadHosts.getResultResponse = CType(Me,MikroBILL.BadHosts.OperatorRequestPortType).getResult(inValue)
            resultComment = retVal.Body.resultComment
            registerZipArchive = retVal.Body.registerZipArchive
            resultCode = retVal.Body.resultCode
            dumpFormatVersion = retVal.Body.dumpFormatVersion
            Return retVal.Body.result
        End Function
    End Class
End Namespace
