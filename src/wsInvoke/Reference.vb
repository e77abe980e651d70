'------------------------------------------------------------------------------
' Web reference of the MES web service wsInvoke.asmx (SOAP client proxy), in the
' shape of the code that a web reference generates. The service takes the name of
' a service method ("wsSYS.LoadSystemFunction") and its parameters, and answers
' with that method's result.
' A DataSet or DataTable cannot travel as an Object (in parameters() or in an
' Object result), so both sides carry it in DataHolder: the proxy wraps such
' parameters before sending and unwraps such results.
'------------------------------------------------------------------------------

Option Strict Off
Option Explicit On

Imports System.Web.Services.Protocols

Namespace wsInvoke

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.42000"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Web.Services.WebServiceBindingAttribute(Name:="wsInvokeSoap", [Namespace]:="http://tempuri.org/MESSmartClient/wsInvoke"),
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DataHolder))>
    Partial Public Class wsInvoke
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Each operation's SOAP action is ns &amp; "/" plus the operation name. Requests and
        ''' responses are also read and written in this namespace.
        ''' </summary>
        Private Const ns As String = "http://tempuri.org/MESSmartClient/wsInvoke"

        ''' <summary>
        ''' The callback is created on the first invokeSrvAsync call and then reused for every later
        ''' call.
        ''' </summary>
        Private invokeSrvOperationCompleted As System.Threading.SendOrPostCallback

        Public Sub New()
            MyBase.New()
            ' This is the default endpoint. Callers change Url to reach another server.
            Me.Url = "http://localhost/MESSmartClient/wsInvoke.asmx"
        End Sub

        ''' <summary>
        ''' Raised by OninvokeSrvOperationCompleted once a call started by invokeSrvAsync finishes.
        ''' </summary>
        Public Event invokeSrvCompleted As invokeSrvCompletedEventHandler

        <SoapDocumentMethodAttribute(ns & "/invokeSrv", RequestNamespace:=ns, ResponseNamespace:=ns, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function invokeSrv(ByVal Method As String, ByVal parameters() As Object) As Object
            ' The request has two parts, the method name and the wrapped parameters. For example,
            ' invokeSrv("wsSYS.LoadSystemFunction", {ds}) sends a DataHolder whose DataSet is ds
            ' in place of ds.
            Dim results() As Object = Me.Invoke("invokeSrv", New Object() {Method, Wrap(parameters)})
            ' results(0) is the response's return value. Unwrap gives back the DataSet or
            ' DataTable a DataHolder carried, or the value itself.
            Return Unwrap(results(0))
        End Function

        Public Function BegininvokeSrv(ByVal Method As String, ByVal parameters() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The parameters are wrapped here, but the result is unwrapped only when EndinvokeSrv
            ' is called with the returned IAsyncResult.
            Return Me.BeginInvoke("invokeSrv", New Object() {Method, Wrap(parameters)}, callback, asyncState)
        End Function

        Public Function EndinvokeSrv(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return Unwrap(results(0))
        End Function

        Public Overloads Sub invokeSrvAsync(ByVal Method As String, ByVal parameters() As Object)
            ' Nothing is passed as the user state that the completed event carries.
            Me.invokeSrvAsync(Method, parameters, Nothing)
        End Sub

        Public Overloads Sub invokeSrvAsync(ByVal Method As String, ByVal parameters() As Object, ByVal userState As Object)
            If (Me.invokeSrvOperationCompleted Is Nothing) Then
                Me.invokeSrvOperationCompleted = AddressOf Me.OninvokeSrvOperationCompleted
            End If
            ' The result stays inside the raw results array until
            ' invokeSrvCompletedEventArgs.Result unwraps it.
            Me.InvokeAsync("invokeSrv", New Object() {Method, Wrap(parameters)}, Me.invokeSrvOperationCompleted, userState)
        End Sub

        Private Sub OninvokeSrvOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As InvokeCompletedEventArgs = CType(arg, InvokeCompletedEventArgs)
            ' Carries the framework's results, error, cancel flag and user state into this proxy's
            ' event arguments, so handlers read Result rather than results(0).
            RaiseEvent invokeSrvCompleted(Me, New invokeSrvCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        <SoapDocumentMethodAttribute(ns & "/invokeSrv_EnableLog", RequestNamespace:=ns, ResponseNamespace:=ns, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function invokeSrv_EnableLog(ByVal Method As String, ByVal parameters() As Object, ByVal LogOn As Boolean) As Object
            ' LogOn travels as a third part after the wrapped parameters.
            Dim results() As Object = Me.Invoke("invokeSrv_EnableLog", New Object() {Method, Wrap(parameters), LogOn})
            Return Unwrap(results(0))
        End Function

        Public Function BegininvokeSrv_EnableLog(ByVal Method As String, ByVal parameters() As Object, ByVal LogOn As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Sends the same three parts as invokeSrv_EnableLog. The caller completes the call
            ' through EndInvoke with the returned IAsyncResult.
            Return Me.BeginInvoke("invokeSrv_EnableLog", New Object() {Method, Wrap(parameters), LogOn}, callback, asyncState)
        End Function

        <SoapDocumentMethodAttribute(ns & "/invokeSrv_DataTable", RequestNamespace:=ns, ResponseNamespace:=ns, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function invokeSrv_DataTable(ByVal Method As String, ByVal InXml As String, ByRef pDataTable As DataTable) As String
            ' InXml and the table are typed members of the message rather than Object, so they
            ' travel without a DataHolder.
            Dim results() As Object = Me.Invoke("invokeSrv_DataTable", New Object() {Method, InXml, pDataTable})
            ' results(0) is the returned string and results(1) the outgoing value of the ByRef
            ' table, which replaces the caller's reference.
            pDataTable = CType(results(1), DataTable)
            Return CType(results(0), String)
        End Function

        <SoapDocumentMethodAttribute(ns & "/invokeSrv_DataSet", RequestNamespace:=ns, ResponseNamespace:=ns, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function invokeSrv_DataSet(ByVal Method As String, ByVal InXml As String, ByRef pDataSet As DataSet) As String
            ' Same shape as invokeSrv_DataTable: results(1) replaces the caller's DataSet and
            ' results(0) is the string answer.
            Dim results() As Object = Me.Invoke("invokeSrv_DataSet", New Object() {Method, InXml, pDataSet})
            pDataSet = CType(results(1), DataSet)
            Return CType(results(0), String)
        End Function

        Public Function BegininvokeSrv_DataSet(ByVal Method As String, ByVal InXml As String, ByVal pDataSet As DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' pDataSet is ByVal here because the returned set only comes back through
            ' EndinvokeSrv_DataSet's ByRef parameter.
            Return Me.BeginInvoke("invokeSrv_DataSet", New Object() {Method, InXml, pDataSet}, callback, asyncState)
        End Function

        Public Function EndinvokeSrv_DataSet(ByVal asyncResult As System.IAsyncResult, ByRef pDataSet As DataSet) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            pDataSet = CType(results(1), DataSet)
            Return CType(results(0), String)
        End Function

        <SoapDocumentMethodAttribute(ns & "/invokeSrv_DataTableParameter", RequestNamespace:=ns, ResponseNamespace:=ns, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function invokeSrv_DataTableParameter(ByVal Method As String, ByVal parameters() As Object, ByRef dtResultDataTable As DataTable) As String
            ' Only the Object parameters are wrapped. The result table is typed, so it is sent and
            ' read back as it is.
            Dim results() As Object = Me.Invoke("invokeSrv_DataTableParameter", New Object() {Method, Wrap(parameters), dtResultDataTable})
            dtResultDataTable = CType(results(1), DataTable)
            Return CType(results(0), String)
        End Function

        <SoapDocumentMethodAttribute(ns & "/invokeSrv_Session", RequestNamespace:=ns, ResponseNamespace:=ns, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function invokeSrv_Session(ByVal Method As String, ByVal parameters() As Object) As Object
            Dim results() As Object = Me.Invoke("invokeSrv_Session", New Object() {Method, Wrap(parameters)})
            Return Unwrap(results(0))
        End Function

        <SoapDocumentMethodAttribute(ns & "/invokeSrv_Module", RequestNamespace:=ns, ResponseNamespace:=ns, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function invokeSrv_Module(ByVal Method As String, ByVal parameters() As Object, ByVal pInvokeType As _enuInvokeType, ByVal LogKeyFields() As String, ByVal LogOn As Boolean) As String
            ' pInvokeType is sent as one of the _enuInvokeType values and LogKeyFields as a string
            ' array. Only the string result is returned.
            Dim results() As Object = Me.Invoke("invokeSrv_Module", New Object() {Method, Wrap(parameters), pInvokeType, LogKeyFields, LogOn})
            Return CType(results(0), String)
        End Function

        <SoapDocumentMethodAttribute(ns & "/invokeSrv_Module_DataSet", RequestNamespace:=ns, ResponseNamespace:=ns, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function invokeSrv_Module_DataSet(ByVal Method As String, ByVal parameters() As Object, ByVal pInvokeType As _enuInvokeType, ByVal LogKeyFields() As String, ByVal LogOn As Boolean, ByRef pDataSet As DataSet) As String
            ' The six parts go in this order. The DataSet that comes back is results(1), after the
            ' string answer in results(0).
            Dim results() As Object = Me.Invoke("invokeSrv_Module_DataSet", New Object() {Method, Wrap(parameters), pInvokeType, LogKeyFields, LogOn, pDataSet})
            pDataSet = CType(results(1), DataSet)
            Return CType(results(0), String)
        End Function

        ' A DataSet or DataTable among the parameters travels in a DataHolder.
        Private Shared Function Wrap(ByVal parameters() As Object) As Object()
            ' Nothing stays Nothing. An empty array gives an empty array, since Dim sent(-1)
            ' declares zero elements.
            If parameters Is Nothing Then Return Nothing
            ' A new array is built so that the caller's parameters array is left unchanged.
            Dim sent(parameters.Length - 1) As Object
            For i As Integer = 0 To parameters.Length - 1
                ' TypeOf is False for Nothing, so Nothing elements pass through as they are.
                If TypeOf parameters(i) Is DataSet Then
                    ' Option Strict Off lets the Object element be assigned to the DataSet
                    ' property without a cast.
                    sent(i) = New DataHolder With {.DataSet = parameters(i)}
                ElseIf TypeOf parameters(i) Is DataTable Then
                    sent(i) = New DataHolder With {.DataTable = parameters(i)}
                Else
                    sent(i) = parameters(i)
                End If
            Next
            Return sent
        End Function

        ''' <summary>
        ''' Friend so that invokeSrvCompletedEventArgs.Result can use it too. A holder yields its
        ''' DataSet when one is set, and otherwise its DataTable, which is Nothing if the holder
        ''' carries neither.
        ''' </summary>
        Friend Shared Function Unwrap(ByVal result As Object) As Object
            If TypeOf result Is DataHolder Then
                Dim holder As DataHolder = result
                If holder.DataSet IsNot Nothing Then Return holder.DataSet
                Return holder.DataTable
            End If
            Return result
        End Function
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/MESSmartClient/wsInvoke")>
    Partial Public Class DataHolder
        ''' <summary>
        ''' Wrap sets only one of these two properties on each holder.
        ''' </summary>
        Public Property DataSet As DataSet
        Public Property DataTable As DataTable
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/MESSmartClient/wsInvoke")>
    Public Enum _enuInvokeType
        _Load
        _Add
        _Edit
        _Delete
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.42000")>
    Public Delegate Sub invokeSrvCompletedEventHandler(ByVal sender As Object, ByVal e As invokeSrvCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.42000"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Partial Public Class invokeSrvCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' The raw response parts, still wrapped, as InvokeAsync delivered them.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object
            Get
                ' Throws instead of returning when the call failed (the error wrapped in a
                ' TargetInvocationException) or was cancelled (InvalidOperationException).
                Me.RaiseExceptionIfNecessary()
                ' The first response part is the method's return value, unwrapped the same way
                ' invokeSrv does it.
                Return wsInvoke.Unwrap(Me.results(0))
            End Get
        End Property
    End Class
End Namespace
