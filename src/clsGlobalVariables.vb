' Shared fields keep session, user, web-service host, resource and configuration values in one
' place for the whole process. The class has no methods and no locking, so every reader and writer
' works on the same single copy.
Imports System.Xml
Public Class clsGlobalVariables
    Public Shared gEnableSSL As Boolean = False
    Public Shared gSessionID, gComputerName, gReturnKeyValue, gUserNo, gUserName, gUserLevel, gLanguageMode, gAppPath, gPassword, gMESWebServiceHost, gCUSWebServiceHost, gRTDWebServiceHost, gSFCWebServiceHost, gERPWebServiceHost As String
    Public Shared drSearch As DataRow
    Public Shared PRODUCT_NAME As String = "MESSERIES"
    Public Shared gEnterpriseNo As String = "IMESTECH"
    ''' <summary>
    ''' This list is created once when the type initializes, so its contents carry over between uses
    ''' until something clears it.
    ''' </summary>
    Public Shared gReturnArray As New ArrayList
    Public Shared drMulti() As DataRow
    ''' <summary>
    ''' Declared with upper bound 5, so it holds six elements, indexed 0 to 5.
    ''' </summary>
    Public Shared gReturnValue(5) As String
    Public Shared gMsg As String
    Public Shared gMsgCht As String
    Public Shared gLoadResurceFileFlag As Boolean = False
    'Enable Style
    Public Shared gEnableStyle As Boolean = False
    Public Shared gSettingMode As String = ""
    ''' <summary>
    ''' Starts as the text "Null", which matches defString in modConstant.
    ''' </summary>
    Public Shared gSYSmode As String = "Null"

    'Security
    Public Shared gConfigFile As New XmlDocument()
    Public Shared dsControl As New DataSet()
    Public Shared tblSysFunction As String
    Public Shared gConfigFileFullName As String
    Public Shared gResourceDictionary As New Dictionary(Of String, String)
    Public Shared gSYSFunctionTable As DataTable
    Public Shared gReturnDateTime As DateTime
End Class
