' Stand-in for the MES application server's dispatcher service wsInvoke.asmx: each web method
' takes a service method name such as "wsSYS.LoadSystemFunction" and its parameters, calls
' that web method of that service class (wsSYS, wsUSR) and answers with its result. An
' unknown method gives a failure reply. A DataSet or DataTable travelling as an Object
' (parameter or result) is carried in a DataHolder.
Imports System.Reflection
Imports System.Xml.Serialization

<WebService(Namespace:=wsInvoke.Ns), XmlInclude(GetType(DataHolder))>
Public Class wsInvoke
    Inherits WebService

    Public Const Ns As String = "http://tempuri.org/MESSmartClient/wsInvoke"

    <WebMethod()>
    Public Function invokeSrv(ByVal Method As String, ByVal parameters() As Object) As Object
        Return Wrap(Dispatch(Method, parameters))
    End Function

    <WebMethod()>
    Public Function invokeSrv_EnableLog(ByVal Method As String, ByVal parameters() As Object, ByVal LogOn As Boolean) As Object
        If LogOn Then Log(Method, parameters, "", Nothing)
        Return Wrap(Dispatch(Method, parameters))
    End Function

    ''' <summary>pDataTable receives the first table of the reply.</summary>
    <WebMethod()>
    Public Function invokeSrv_DataTable(ByVal Method As String, ByVal InXml As String, ByRef pDataTable As DataTable) As String
        Dim reply As String = CStr(Dispatch(Method, New Object() {InXml}))
        Dim ds As DataSet = ReplyDataSet(reply)
        pDataTable = If(ds.Tables.Count > 0, ds.Tables(0), New DataTable())
        Return reply
    End Function

    ''' <summary>pDataSet receives the tables of the reply.</summary>
    <WebMethod()>
    Public Function invokeSrv_DataSet(ByVal Method As String, ByVal InXml As String, ByRef pDataSet As DataSet) As String
        Dim reply As String = CStr(Dispatch(Method, New Object() {InXml}))
        pDataSet = ReplyDataSet(reply)
        Return reply
    End Function

    ''' <summary>The method takes the parameters and then a ByRef table that comes back in dtResultDataTable.</summary>
    <WebMethod()>
    Public Function invokeSrv_DataTableParameter(ByVal Method As String, ByVal parameters() As Object, ByRef dtResultDataTable As DataTable) As String
        Dim args As Object() = If(parameters, New Object() {}).Concat(New Object() {dtResultDataTable}).ToArray()
        Dim reply As Object = Dispatch(Method, args)
        dtResultDataTable = TryCast(args(args.Length - 1), DataTable)
        Return CStr(reply)
    End Function

    ''' <summary>Calls the method within the caller's session.</summary>
    <WebMethod(EnableSession:=True)>
    Public Function invokeSrv_Session(ByVal Method As String, ByVal parameters() As Object) As Object
        Return Wrap(Dispatch(Method, parameters))
    End Function

    <WebMethod()>
    Public Function invokeSrv_Module(ByVal Method As String, ByVal parameters() As Object, ByVal pInvokeType As _enuInvokeType, ByVal LogKeyFields() As String, ByVal LogOn As Boolean) As String
        If LogOn Then Log(Method, parameters, pInvokeType.ToString(), LogKeyFields)
        Return CStr(Dispatch(Method, parameters))
    End Function

    <WebMethod()>
    Public Function invokeSrv_Module_DataSet(ByVal Method As String, ByVal parameters() As Object, ByVal pInvokeType As _enuInvokeType, ByVal LogKeyFields() As String, ByVal LogOn As Boolean, ByRef pDataSet As DataSet) As String
        If LogOn Then Log(Method, parameters, pInvokeType.ToString(), LogKeyFields)
        Dim reply As String = CStr(Dispatch(Method, parameters))
        pDataSet = ReplyDataSet(reply)
        Return reply
    End Function

    ''' <summary>Calls web method Name of service class Service for "Service.Name"; ByRef results come back in args.</summary>
    Private Function Dispatch(ByVal Method As String, ByVal args() As Object) As Object
        Dim dot As Integer = If(Method, "").IndexOf("."c)
        Dim service As Type = If(dot > 0, GetType(wsInvoke).Assembly.GetType("MESServer." & Method.Substring(0, dot), False, True), Nothing)
        Dim mi As MethodInfo = Nothing
        If service IsNot Nothing AndAlso service IsNot GetType(wsInvoke) AndAlso GetType(WebService).IsAssignableFrom(service) Then
            mi = service.GetMethod(Method.Substring(dot + 1), BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
        End If
        If mi Is Nothing Then
            Return Failure("0000-200404", "Unknown service method: " & Method, "[%Unknown%] [%method%] " & Method, "")
        End If
        Dim ps As ParameterInfo() = mi.GetParameters()
        Dim given As Integer = If(args Is Nothing, 0, args.Length)
        ' Parameters not given are passed as Nothing.
        Dim callArgs(ps.Length - 1) As Object
        For i As Integer = 0 To given - 1
            callArgs(i) = Unwrap(args(i))
        Next
        Try
            Dim result As Object = mi.Invoke(Activator.CreateInstance(service), callArgs)
            For i As Integer = 0 To given - 1
                args(i) = callArgs(i)
            Next
            Return result
        Catch ex As Exception
            Dim inner As Exception = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            Return Failure("0000-899999", inner.Message, "[%Execute%] " & Method & " [%fail%]", inner.StackTrace)
        End Try
    End Function

    Private Shared Function RequestOf(ByVal parameters() As Object) As MESRequest
        If parameters Is Nothing OrElse parameters.Length = 0 OrElse Not TypeOf parameters(0) Is String Then Return Nothing
        Try
            Return New MESRequest(CStr(parameters(0)))
        Catch ex As XmlException
            Return Nothing
        End Try
    End Function

    ''' <summary>Writes the call to the log: time, user of the request XML, method, invoke type and log key fields.</summary>
    Private Shared Sub Log(ByVal Method As String, ByVal parameters() As Object, ByVal invokeType As String, ByVal keyFields() As String)
        Dim req As MESRequest = RequestOf(parameters)
        Dim user As String = If(req Is Nothing, "", req.Identity("CurUserNo"))
        Dim keys As String = If(keyFields Is Nothing, "", String.Join(",", keyFields))
        Console.WriteLine("LOG " & FormatTime(Now) & " user=" & user & " method=" & Method & " type=" & invokeType & " keys=" & keys)
    End Sub

    Private Shared Function Wrap(ByVal value As Object) As Object
        If TypeOf value Is DataSet Then Return New DataHolder With {.DataSet = CType(value, DataSet)}
        If TypeOf value Is DataTable Then Return New DataHolder With {.DataTable = CType(value, DataTable)}
        Return value
    End Function

    Private Shared Function Unwrap(ByVal value As Object) As Object
        If TypeOf value Is DataHolder Then
            Dim holder As DataHolder = CType(value, DataHolder)
            Return If(CObj(holder.DataSet), holder.DataTable)
        End If
        Return value
    End Function
End Class

''' <summary>Carries a DataSet or DataTable where SOAP allows only an Object.</summary>
<XmlType(Namespace:=wsInvoke.Ns)>
Public Class DataHolder
    Public Property DataSet As DataSet
    Public Property DataTable As DataTable
End Class

<XmlType(Namespace:=wsInvoke.Ns)>
Public Enum _enuInvokeType
    _Load
    _Add
    _Edit
    _Delete
End Enum
