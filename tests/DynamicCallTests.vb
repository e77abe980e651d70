Imports System.IO
Imports System.Net
Imports System.Xml

''' <summary>Calling a service found by its WSDL (a proxy compiled by VBCodeProvider, so vbnc must be on PATH).</summary>
Public Class DynamicCallTests

    Private Const Host As String = "http://127.0.0.1:18080/MES/"

    ''' <summary>The request of wsSYS.LoadSysActiveModule: how many active modules have this number.</summary>
    Private Shared Function ActiveModuleRequest(ByVal moduleNo As String) As String
        Return clsKit.CombineXMLRequest(clsKit.CombineXMLIdentity("PC1", "U1", "t"),
            clsKit.CombineXMLParameter("ActiveModule", "String", moduleNo, ""))
    End Function

    Private Shared Function Reply(ByVal xml As String) As XmlDocument
        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        Return doc
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub InvokeSrvDirect(ByVal performanceLog As Boolean)
        Dim url As String = Host & "wsInvoke.asmx"
        ' SYS is an active module: the request reaches the service.
        Dim doc As XmlDocument = Reply(clsKit.invokeSrv_Direct(url, "wsSYS.LoadSysActiveModule", ActiveModuleRequest("SYS"), performanceLog))
        Assert.True(clsKit.ChkExecutionSuccess(doc))
        Assert.Equal("1", doc.SelectSingleNode("//ACTIVEMODULE").InnerText)
        ' An unknown service method comes back as the server's failure reply.
        doc = Reply(clsKit.invokeSrv_Direct(url, "wsSYS.NoSuchMethod", ActiveModuleRequest("SYS"), performanceLog))
        Assert.False(clsKit.ChkExecutionSuccess(doc))
        Assert.Equal("Unknown service method: wsSYS.NoSuchMethod", clsKit.GetExceptionSysMsg(doc))
    End Sub

    <Fact>
    Public Sub InvokeWSDynamic()
        Dim url As String = Host & "wsSYS.asmx"
        Dim doc As XmlDocument = Reply(clsKit.invokeWS_Dynamic(url, "LoadSysActiveModule", ActiveModuleRequest("SYS")))
        Assert.True(clsKit.ChkExecutionSuccess(doc))
        Assert.Equal("1", doc.SelectSingleNode("//ACTIVEMODULE").InnerText)
        ' A fault of the service (its request is no XML) reaches the caller with the server's message.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() clsKit.invokeWS_Dynamic(url, "LoadSysActiveModule", "<bad"))
        Assert.StartsWith("InvokeSrv Fail!" & vbCrLf & url & vbCrLf, ex.Message)
        Assert.Contains("Server was unable to process request. ---> System.Xml.XmlException", ex.Message)
        ' No such web method: the same exception, with the local error.
        ex = Assert.Throws(Of Exception)(Function() clsKit.invokeWS_Dynamic(url, "NoSuchMethod", ActiveModuleRequest("SYS")))
        Assert.StartsWith("InvokeSrv Fail!" & vbCrLf & url & vbCrLf, ex.Message)
    End Sub

    <Fact>
    Public Sub WsdlAndCompileFailuresReachCaller()
        ' No such service: the WSDL download fails.
        Assert.Throws(Of WebException)(Function() clsKit.invokeSrv_Direct(Host & "wsNone.asmx", "wsSYS.GetAPServerTime", ""))
        ' A WSDL whose two operations differ only in case gives a proxy that Visual Basic rejects.
        Dim wsdlFile As String = Path.GetTempFileName()
        Try
            Dim wsdl As String = New WebClient().DownloadString(Host & "wsSYS.asmx?WSDL")
            File.WriteAllText(wsdlFile, wsdl.Replace("GetDBServerTime", "GETAPSERVERTIME"))
            Dim ex As Exception = Assert.Throws(Of Exception)(Function() clsKit.invokeWS_Dynamic(New Uri(wsdlFile).AbsoluteUri, "GetAPServerTime", ""))
            Assert.Contains("error BC30269", ex.Message)
        Finally
            File.Delete(wsdlFile)
        End Try
    End Sub
End Class
