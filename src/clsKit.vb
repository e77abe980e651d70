Option Explicit On

Imports System.IO
Imports System.Xml

Imports System.Text

Imports Infragistics.Win.UltraWinGrid ' 2005/05/12

Partial Public Class clsKit

#Region "WebServices Tool Function"

    ''' <summary>
    ''' Combine Identity XML (Version:1.0 , Edition:1 , Edit Time: 2005/06/20)
    ''' </summary>
    ''' <param name="ComputerName">Client Computer Name</param>
    ''' <param name="CurUserNo">Current User No</param>
    ''' <param name="SendTime">Send XML Request Time</param>
    ''' <returns>Identity String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/20 - Original Design
    ''' 2016/04/19 XML Tag languagemode 추가(R2)
    ''' </history>
    Public Shared Function CombineXMLIdentity(ByRef ComputerName As String, _
            ByRef CurUserNo As String, _
            ByRef SendTime As String) As String

        Dim rtnString As String = "<computername>" & ComputerName & "</computername>" & _
                "<curuserno>" & CurUserNo & "</curuserno>" & _
                "<sendtime>" & SendTime & "</sendtime>"


        'XML Tag languagemode 추가(R2)
        If Not String.IsNullOrEmpty(clsGlobalVariables.gLanguageMode) Then
            rtnString &= "<languagemode>" & clsGlobalVariables.gLanguageMode & "</languagemode>"
        End If


        Return rtnString

    End Function

    ''' <summary>
    ''' Combine Identity XML (Version:1.0 , Edition:2 , Edit Time: 2006/01/05)
    ''' </summary>
    ''' <param name="TransactionID">Transaction ID</param>
    ''' <param name="ModuleID">Module ID</param>
    ''' <param name="FunctionID">Function ID</param>
    ''' <param name="ComputerName">Client Computer Name</param>
    ''' <param name="CurUserNo">Current User No</param>
    ''' <param name="SendTime">Send XML Request Time</param>
    ''' <returns>Identity String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/07/20 - Original Design
    ''' </history>
    Public Shared Function CombineXMLIdentity(ByRef TransactionID As String, _
            ByRef ModuleID As String, _
            ByRef FunctionID As String, _
            ByRef ComputerName As String, _
            ByRef CurUserNo As String, _
            ByRef SendTime As String) As String

        Dim rtnString As String = "<transactionid>" & TransactionID & "</transactionid>" & _
                "<moduleid>" & ModuleID & "</moduleid>" & _
                "<functionid>" & FunctionID & "</functionid>" & _
                "<computername>" & ComputerName & "</computername>" & _
                "<curuserno>" & CurUserNo & "</curuserno>" & _
                "<sendtime>" & SendTime & "</sendtime>"


        'XML Tag languagemode 추가(R2)
        If Not String.IsNullOrEmpty(clsGlobalVariables.gLanguageMode) Then
            rtnString &= "<languagemode>" & clsGlobalVariables.gLanguageMode & "</languagemode>"
        End If

        Return rtnString

    End Function

    ''' <summary>
    ''' Combine Parameter XML (Version:1.0 , Edition:1 , Edit Time: 2005/06/20)
    ''' </summary>
    ''' <param name="value_name">XML Value Tag Name</param>
    ''' <param name="name">Value Name</param>
    ''' <param name="type">Value Data Type</param>
    ''' <param name="value">Value</param>
    ''' <param name="desc">Value Description</param>
    ''' <returns>Single Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/20 - Original Design
    ''' 2007/09/30 - Metthod Overloading 처리 - Code 판단으로 처리하면 이전 XML 전문에 대한 처리가 불가능하여 추가
    ''' </history>
    Public Shared Function CombineXMLParameter(ByRef value_name As String, _
            ByRef name As String, _
            ByRef type As String, _
            ByRef value As String, _
            ByRef desc As String) As String

        If IsNothing(value) Then
            value = ""
        End If

        Return "<" & value_name.ToLower & ">" & _
                "<name>" & name & "</name>" & _
                "<type>" & type & "</type>" & _
                "<value>" & value.Trim & "</value>" & _
                "<desc>" & desc & "</desc>" & _
                "</" & value_name.ToLower & ">"
    End Function

    ''' <summary>
    ''' Combine Parameter XML (Version:1.0 , Edition:1 , Edit Time: 2005/06/20)
    ''' </summary>
    ''' <param name="name">Value Name </param>
    ''' <param name="type">Value Data Type</param>
    ''' <param name="value">Value</param>
    ''' <param name="desc">Value Description</param>
    ''' <returns>Single Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/20 - Original Design
    ''' </history>
    Public Shared Function CombineXMLParameter(ByRef name As String, _
            ByRef type As String, _
            ByRef value As String, _
            ByRef desc As String) As String

        If IsNothing(value) Then
            value = ""
        End If

        Return "<" & name.ToLower & ">" & _
                "<name>" & name & "</name>" & _
                "<type>" & type & "</type>" & _
                "<value>" & value.Trim & "</value>" & _
                "<desc>" & desc & "</desc>" & _
                "</" & name.ToLower & ">"

    End Function

    ''' <summary>
    ''' Combine Request XML
    ''' </summary>
    ''' <param name="strIdentity">Identity XML String</param>
    ''' <param name="strParameter">Parameter XML String</param>
    ''' <returns>Single Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/20 - Original Design
    ''' 2007/05/23 - Parameter XML 이 null 일경우 제외하고 처리 - Parameter XML 이 null 이면 에러처리됨 
    '''                                                             (아이디 패스워드 확인 WebServices)
    ''' </history>
    Public Shared Function CombineXMLRequest(ByRef strIdentity As String, _
            ByRef strParameter As String) As String


        Dim rtnString As String = "<request>" & _
                    "<identity>" & strIdentity & "</identity>"

        If strParameter <> "" Then
            rtnString &= "<parameter>" & strParameter & "</parameter>"
        End If

        rtnString &= "</request>"

        Return rtnString

    End Function


    ''' <summary>
    ''' Combine Common XML - Only TagName and Value
    ''' </summary>
    ''' <param name="TagName">Tag Name</param>
    ''' <param name="Value">Tag Value</param>
    ''' <returns>Combine String(XML Format)</returns>
    ''' <remarks>
    ''' 2007/09/05 - Original Design
    ''' </remarks>
    ''' <history>
    ''' 2007/09/05 - Original Design
    ''' </history>
    Public Shared Function CombineXMLValue(ByRef TagName As String, _
            ByRef Value As String) As String

        If IsNothing(Value) Then
            Value = ""
        End If

        Return "<" & TagName & ">" & Value.Trim & "</" & TagName & ">"

    End Function

    ''' <summary>
    ''' Combine Common XML - Only Value Tag Combine
    ''' </summary>
    ''' <param name="Value">Value</param>
    ''' <returns>Combine String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/20 - Original Design
    ''' </history>
    Public Shared Function CombineXMLValueTag(ByRef Value As String) As String

        Return "<value>" & Value & "</value>"

    End Function

    ''' <summary>
    ''' Combine Request XML - Label Print용.
    ''' </summary>
    ''' <param name="Label_Name">Label Name</param>
    ''' <param name="Print_Qty">Print Count</param>
    ''' <param name="strParameter">Parameter XML String</param>
    ''' <param name="PrintName">Printer Name</param>
    ''' <param name="PrintPort">Printer Port</param>
    ''' <returns>Single Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' Label Print XML
    ''' <request>
    ''' <label>
    ''' <print_var>
    '''	  <label_type>Label_Name(FG동봉)</label_type>
    '''   <label_path>경로</label_path>
    '''   <printer_name>LQP</printer_name>
    '''   <printer_port>LPT1:</printer_port>
    '''   <print_cnt>1</print_cnt>
    ''' </print_var>
    ''' <var>  
    '''     <작지번호>C020</작지번호>
    '''     <품번>GC020/C</품번>
    '''     <사양>.13ET&amp;5.0</사양>
    '''     <pp>퍼팩트본드</pp>
    '''     <배치수>1</배치수>
    '''     <라인>0402</라인>
    '''     <배치번호>C020</배치번호>
    '''     <처방코드>MC</처방코드>
    '''     <의뢰장번호>1A012</의뢰장번호>
    '''     <세부구분>100%S(4P2.4-10P1.9)</세부구분>
    '''     <규격>  13.0&lt;A&gt;</규격>
    '''     <수량>            1</수량>
    '''     <검사자>L</검사자>
    '''     <검사일>2007/10/09</검사일>
    '''     <제조일>2007/10/09</제조일>
    ''' </var>
    ''' </label>
    ''' </request>
    ''' </history>
    Public Shared Function CombineXMLRequest_Label(ByRef Label_Name As String, _
            ByRef Print_Qty As Integer, _
            ByRef strParameter As String, _
            ByRef PrintName As String, _
            ByRef PrintPort As String) As String

        Dim rtnString As String
        If PrintName = "" And PrintPort = "" Then
            rtnString = "<?xml version=""1.0"" encoding=""utf-8""?>" & _
                    "<LABEL><PRINT_VAR><LABEL_TYPE>" & Label_Name & "</LABEL_TYPE>" & _
                    "<LABEL_PATH/><PRINTER_NAME/><PRINTER_PORT/>" & _
                    "<PRINT_CNT>" & Print_Qty & "</PRINT_CNT></PRINT_VAR> "
        Else
            rtnString = "<?xml version=""1.0"" encoding=""utf-8""?>" & _
                    "<LABEL><PRINT_VAR><LABEL_TYPE>" & Label_Name & "</LABEL_TYPE>" & _
                    "<LABEL_PATH/><PRINTER_NAME>" & PrintName & "</PRINTER_NAME>" & _
                    "<PRINTER_PORT>" & PrintPort & " </PRINTER_PORT>" & _
                    "<PRINT_CNT>" & Print_Qty & "</PRINT_CNT></PRINT_VAR> "
        End If

        If strParameter <> "" Then
            rtnString &= "<VAR>" & strParameter & "</VAR>"
        End If

        rtnString &= "</LABEL>"

        Return rtnString

    End Function


    '2011.06.16 : 
    '"<" & value_name.ToLower & ">" 를 UCase문으로 수정함  
    ' Smartcard Print 프로그램 소스 변경.
    Public Shared Function CombineXMLParameter_Label(ByRef value_name As String, Optional ByVal value As String = "Null") As String
        If value <> "Null" Then
            Return "<" & UCase(value_name.ToLower) & ">" & value & "</" & UCase(value_name.ToLower) & ">"

        Else
            Return "<" & UCase(value_name.ToLower) & ">  </" & UCase(value_name.ToLower) & ">"
        End If

    End Function

    ''' <summary>
    ''' Combine Multi-Value Parameter XML (Version:1.0 , Edition:1 , Edit Time: 2006/08/22)
    ''' </summary>
    ''' <param name="value_name">XML Value Tag Name</param>
    ''' <param name="name">Value Name</param>
    ''' <param name="type">Value Data Type</param>
    ''' <param name="value">Value</param>
    ''' <param name="desc">Value Description</param>
    ''' <returns>Single Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2006/08/22 - Original Design
    ''' </history>
    Public Shared Function CombineXMLParameterMultiValue(ByRef value_name As String, _
            ByRef name As String, _
            ByRef type As String, _
            ByRef value As String, _
            ByRef desc As String) As String

        Return "<" & value_name.ToLower & ">" & _
                "<name>" & name & "</name>" & _
                "<type>" & type & "</type>" & _
                value & _
                "<desc>" & desc & "</desc>" & _
                "</" & value_name.ToLower & ">"

    End Function

    ''' <summary>
    ''' Combine Additional  Parameter XML (Version:1.0 , Edition:1 , Edit Time: 2005/06/22)
    ''' </summary>
    ''' <param name="strAdditional">XML Additional Tag</param> 
    ''' <returns>Single Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/22 - Original Design
    ''' </history>
    Public Shared Function CombineXMLAdditional(ByRef strAdditional As String) As String

        Dim rtnString As String = "<additional>" & strAdditional
        rtnString &= "</additional>"

        Return rtnString

    End Function

    ''' <summary>
    ''' Combine Single Additional Parameter XML for Add Module(Version:1.0 , Edition:1 , Edit Time: 2005/06/20)
    ''' </summary>
    ''' <param name="name">Value Name </param>
    ''' <param name="type">Value Data Type</param>
    ''' <param name="value">Value</param>
    ''' <returns>Single Additional Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/20 - Original Design
    ''' </history>
    Public Shared Function CombineAddXML_Add(ByRef name As String, _
            ByRef type As String, _
            ByRef value As String) As String

        If IsNothing(value) Then
            value = ""
        End If

        Return "<field>" & _
                "<name>" & name & "</name>" & _
                "<type>" & type & "</type>" & _
                "<value>" & value.Trim & "</value>" & _
                "</field>"

    End Function

    ''' <summary>
    ''' Combine Single Additional Parameter XML for Edit Module(Version:1.0 , Edition:1 , Edit Time: 2005/06/20)
    ''' </summary>
    ''' <param name="name">Field Name </param>
    ''' <param name="type">Field Data Type</param>
    ''' <param name="value">Value</param>
    ''' <returns>Single Additional Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/20 - Original Design
    ''' </history>
    Public Shared Function CombineAddXML_Edit(ByRef name As String, _
            ByRef type As String, _
            ByRef value As String) As String

        If IsNothing(value) Then
            value = ""
        End If

        Return "<field>" & _
                "<name>" & name & "</name>" & _
                "<type>" & type & "</type>" & _
                "<value>" & value.Trim & "</value>" & _
                "</field>"

    End Function

    ''' <summary>
    ''' Combine Single Additional Parameter XML for Delete Module(Version:1.0 , Edition:1 , Edit Time: 2005/06/20)
    ''' </summary>
    ''' <param name="name">Field Name </param>
    ''' <returns>Single Additional Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/20 - Original Design
    ''' </history>
    Public Shared Function CombineAddXML_Field(ByRef name As String) As String

        Return "<field>" & _
                "<name>" & name & "</name>" & _
                "</field>"

    End Function


    ''' <summary>
    ''' Combine Single Additional Parameter XML(Version:1.0 , Edition:1 , Edit Time: 2005/06/20)
    ''' </summary>
    ''' <param name="condition">Condition Parameter </param>
    ''' <returns>Single Additional Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/20 - Original Design
    ''' </history>
    Public Shared Function CombineAddXML_Condition(ByVal condition As String) As String

        Return "<condition>" & condition & "</condition>"

    End Function

    ''' <summary>
    ''' Combine Single Additional Parameter XML(Version:1.0 , Edition:1 , Edit Time: 2005/06/20)
    ''' </summary>
    ''' <param name="SQL">SQL </param>
    ''' <returns>Single Additional Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/20 - Original Design
    ''' </history>
    Public Shared Function CombineAddXML_SQL(ByVal SQL As String) As String

        Return "<sql>" & SQL & "</sql>"

    End Function

    ''' <summary>
    ''' Change Input String - Control ( ' & > < )
    ''' </summary>
    ''' <param name="strInput">String </param>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/06/20 - Original Design
    ''' </history>
    Public Shared Function CInput(ByRef strInput As String) As String

        Dim rtnString As String
        rtnString = Replace(strInput, "'", "''")
        rtnString = Replace(rtnString, "&", "&amp;")
        rtnString = Replace(rtnString, ">", "&gt;")
        rtnString = Replace(rtnString, "<", "&lt;")
        Return rtnString

    End Function

    ''' <summary>
    ''' Change Input String(WithOutSingleQuotes) - Control ( & > < )
    ''' </summary>
    ''' <param name="strInput">String </param>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/09/11 - Original Design
    ''' </history>
    Public Shared Function CInputWithOutSingleQuotes(ByRef strInput As String) As String

        Dim rtnString As String

        rtnString = Replace(strInput, "&", "&amp;")
        rtnString = Replace(rtnString, ">", "&gt;")
        rtnString = Replace(rtnString, "<", "&lt;")
        Return rtnString

    End Function

    ''' <summary>
    ''' Change Input String - Control ( ' & > < )
    ''' </summary>
    ''' <param name="Password">String </param>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2005/10/24 - Original Design
    ''' </history>
    Public Shared Function PasswordEncoding(ByRef Password As String) As String

        Dim strShift As String = "YOUR_PASSWORD_SHIFT_KEY"

        Dim strXor, strNewPassword As String
        Dim intIndex, intShift, intChar As Integer

        For intIndex = 1 To Len(Password)
            intShift = Asc(Mid(strShift, intIndex, 1))
            intChar = Asc(Mid(Password, intIndex, 1))
            'Java와 Encoding 방식이 다름 (Value 123일 경우 XOR or Java Not 연산)
            strXor = CStr(intShift Xor intChar)
            strNewPassword &= Chr(CInt(strXor))
        Next
        Return System.Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(strNewPassword))

    End Function

    ''' <summary>
    ''' Initialize XMLRequest
    ''' </summary>
    ''' <param name="pXmlDoc">XML Document </param>
    ''' <returns>True or False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function InitRequestXmlDoc(ByRef pXmlDoc As XmlDocument) As Boolean

        Dim boolResult As Boolean = False
        Dim objElement As XmlElement = Nothing

        Try
            pXmlDoc = New XmlDocument()
            objElement = pXmlDoc.CreateElement("request")
            pXmlDoc.AppendChild(objElement)
            boolResult = True
        Catch ex As Exception
            Throw
        End Try
        Return boolResult

    End Function

    ''' <summary>
    ''' Initialize XMLRequest
    ''' </summary>
    ''' <param name="pXmlDoc">XMl Document </param>
    ''' <param name="pVersion">Version String</param>
    ''' <param name="pEncoding">Encoiding String</param>
    ''' <returns>True or False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function InitRequestXmlDoc(ByRef pXmlDoc As XmlDocument, _
                        ByVal pVersion As String, _
                        ByVal pEncoding As String) As Boolean

        Dim boolResult As Boolean = False
        Dim objElement As XmlElement = Nothing

        Try
            pXmlDoc = New XmlDocument()
            pXmlDoc.AppendChild(pXmlDoc.CreateXmlDeclaration(pVersion, pEncoding, ""))
            objElement = pXmlDoc.CreateElement("request")
            pXmlDoc.AppendChild(objElement)
            boolResult = True
        Catch ex As Exception
            Throw
        End Try
        Return boolResult

    End Function

    ''' <summary>
    ''' XMLDocument Identity Tag AppendChild 
    ''' </summary>
    ''' <param name="pXmlDoc">XMl Document </param>
    ''' <param name="CompumterName">Compumter Name</param>
    ''' <param name="CurUserNo">User ID</param>
    ''' <param name="SendTime">Send Date Time</param>
    ''' <param name="LanguageMode">Language Mode</param>
    ''' <returns>True or False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function CombineXMLIdentity(ByRef pXmlDoc As XmlDocument, _
                    ByVal CompumterName As String, _
                    ByVal CurUserNo As String, _
                    ByVal SendTime As String, _
                    ByVal LanguageMode As String) As Boolean

        Dim boolResult As Boolean = False
        Dim objRequestElement As XmlElement = Nothing
        Dim objIdentityElement As XmlElement = Nothing
        Dim objDataElement As XmlElement = Nothing

        Try
            objRequestElement = CType(pXmlDoc.SelectSingleNode("/request"), XmlElement)
            objIdentityElement = pXmlDoc.CreateElement("identity")
            objRequestElement.AppendChild(objIdentityElement)
            '계산기명
            objDataElement = pXmlDoc.CreateElement("computername")
            objDataElement.InnerText = CompumterName
            objIdentityElement.AppendChild(objDataElement)
            '사용자Id
            objDataElement = pXmlDoc.CreateElement("curuserno")
            objDataElement.InnerText = CurUserNo
            objIdentityElement.AppendChild(objDataElement)
            '전문발송시간
            objDataElement = pXmlDoc.CreateElement("sendtime")
            '=============================================================================
            '전문발송시간에대한포맷을 yyyy/MM/dd HH:mm:ss 로 사용을 권장합니다
            'Date Format은 통일이 필요하므로
            'XML Format에 대한결과는 인력 관리 기간계에서 전문발송시간을참조하여 
            'XML Format에 대한결과를 Transaction Table에 Update하는것을고려하여야합니다.
            '=============================================================================
            'The send date time for a yyyy/MM/dd HH:mm:ss format is recommended.
            'But Date format is standarded in project.
            'Result in XML Format is parsed transfer time in people management server and
            'It can be updated in transaction table.
            'So you must care for this.
            '=============================================================================
            objDataElement.InnerText = Convert.ToDateTime(SendTime).ToString("yyyy/MM/dd HH:mm:ss")
            objIdentityElement.AppendChild(objDataElement)

            '전문체계 수정
            objDataElement = pXmlDoc.CreateElement("languagemode")
            objDataElement.InnerText = LanguageMode
            objIdentityElement.AppendChild(objDataElement)

            boolResult = True
        Catch ex As Exception
            Throw
        End Try
        Return boolResult

    End Function

    ''' <summary>
    ''' XMLDocument Identity Tag AppendChild 
    ''' </summary>
    ''' <param name="pXmlDoc">XMl Document </param>
    ''' <param name="TransactionID">Transaction ID</param>
    ''' <param name="ModuleID">Moudule ID</param>
    ''' <param name="FunctionID">Function ID</param>
    ''' <param name="CompumterName">Compumter Name</param>
    ''' <param name="CurUserNo">User ID</param>
    ''' <param name="SendTime">Send Date Time</param>
    ''' <param name="LanguageMode">Language Mode</param>
    ''' <returns>True or False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function CombineXMLIdentity(ByRef pXmlDoc As XmlDocument, _
                    ByVal TransactionID As String, _
                    ByVal ModuleID As String, _
                    ByVal FunctionID As String, _
                    ByVal CompumterName As String, _
                    ByVal CurUserNo As String, _
                    ByVal SendTime As String, _
                    ByVal LanguageMode As String) As Boolean

        Dim boolResult As Boolean = False
        Dim objRequestElement As XmlElement = Nothing
        Dim objIdentityElement As XmlElement = Nothing
        Dim objDataElement As XmlElement = Nothing

        Try

            objRequestElement = CType(pXmlDoc.SelectSingleNode("/request"), XmlElement)
            objIdentityElement = pXmlDoc.CreateElement("identity")
            objRequestElement.AppendChild(objIdentityElement)

            '작업명
            objDataElement = pXmlDoc.CreateElement("transactionid")
            objDataElement.InnerText = TransactionID
            objIdentityElement.AppendChild(objDataElement)

            '모듈구분
            objDataElement = pXmlDoc.CreateElement("moduleid")
            objDataElement.InnerText = ModuleID
            objIdentityElement.AppendChild(objDataElement)

            '기능구분
            objDataElement = pXmlDoc.CreateElement("functionid")
            objDataElement.InnerText = FunctionID
            objIdentityElement.AppendChild(objDataElement)

            '계산기명
            objDataElement = pXmlDoc.CreateElement("computername")
            objDataElement.InnerText = CompumterName
            objIdentityElement.AppendChild(objDataElement)

            '사용자Id
            objDataElement = pXmlDoc.CreateElement("curuserno")
            objDataElement.InnerText = CurUserNo
            objIdentityElement.AppendChild(objDataElement)

            '전문발송시간
            objDataElement = pXmlDoc.CreateElement("sendtime")
            '=============================================================================
            '전문발송시간에대한포맷을 yyyy/MM/dd HH:mm:ss 로 사용을 권장합니다
            'Date Format은 통일이 필요하므로
            'XML Format에 대한결과는 인력 관리 기간계에서 전문발송시간을참조하여 
            'XML Format에 대한결과를 Transaction Table에 Update하는것을고려하여야합니다.
            '=============================================================================
            'The send date time for a yyyy/MM/dd HH:mm:ss format is recommended.
            'But Date format is standarded in project.
            'Result in XML Format is parsed transfer time in people management server and
            'It can be updated in transaction table.
            'So you must care for this.
            '=============================================================================
            objDataElement.InnerText = Convert.ToDateTime(SendTime).ToString("yyyy/MM/dd HH:mm:ss")
            objIdentityElement.AppendChild(objDataElement)

            '전문체계 수정
            objDataElement = pXmlDoc.CreateElement("languagemode")
            objDataElement.InnerText = LanguageMode
            objIdentityElement.AppendChild(objDataElement)

            boolResult = True
        Catch ex As Exception
            Throw
        End Try

        Return boolResult

    End Function

    ''' <summary>
    ''' XMLDocument Parameter Tag With Single Parameter XML AppendChild 
    ''' </summary>
    ''' <param name="pXmlDoc">XMl Document </param>
    ''' <param name="oParameter">Single Parameter Collention</param>
    ''' <returns><c>true</c> if XMl Document is AppendChild Parameter String(XML Format); otherwise, <c>false</c>.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2013.07.09 Min Content Format 추가
    ''' </history>
    Public Shared Function CombineXMLParameter(ByRef pXmlDoc As XmlDocument, ByRef oParameter As Dictionary(Of String, _SingleParameter), Optional pMinContent As Boolean = False) As Boolean
        Dim rtnSuccess As Boolean = False

        Dim objRequestElement As XmlElement = Nothing
        Dim objParameterElement As XmlElement = Nothing

        Dim elementArray() As String = {"name", "type", "value", "desc"}


        Try

            ' 2013.07.09 Min Content Format 추가 Start
            If pMinContent Then
                ReDim elementArray(1)
                elementArray = {"value"}
            End If

            objRequestElement = CType(pXmlDoc.SelectSingleNode("/request"), XmlElement)
            objParameterElement = pXmlDoc.CreateElement("parameter")
            objRequestElement.AppendChild(objParameterElement)

            Dim objSingleParameterElement As XmlElement
            Dim objSingleParameterItemElement As XmlElement

            For Each item As KeyValuePair(Of String, _SingleParameter) In oParameter
                objSingleParameterElement = pXmlDoc.CreateElement(item.Key.ToLower)
                objParameterElement.AppendChild(objSingleParameterElement)

                For i As Integer = 0 To elementArray.Length - 1
                    objSingleParameterItemElement = pXmlDoc.CreateElement(elementArray(i))

                    Select Case elementArray(i)
                        Case "name"
                            objSingleParameterItemElement.InnerText = item.Key
                        Case "type"
                            objSingleParameterItemElement.InnerText = item.Value.DataType
                        Case "value"
                            If item.Value.DataType = "String" Then
                                ' CInput escapes already, so its text is set as XML, not escaped again.
                                objSingleParameterItemElement.InnerXml = _
                                    CInput(item.Value.ParaValue.Trim())
                            Else
                                objSingleParameterItemElement.InnerText = _
                                     item.Value.ParaValue.Trim()
                            End If
                        Case "desc"
                            objSingleParameterItemElement.InnerText = item.Value.ParaDesc
                    End Select

                    objSingleParameterElement.AppendChild(objSingleParameterItemElement)
                Next
            Next

            rtnSuccess = True

        Catch ex As Exception
            Throw
        End Try

        Return rtnSuccess

    End Function

    ''' <summary>
    ''' Combine Multi-Value Parameter XML
    ''' </summary>
    ''' <param name="pXmlDoc">The p XML document.</param>
    ''' <param name="value_name">XML Value Tag Name</param>
    ''' <param name="type">Value Data Type</param>
    ''' <param name="desc">Value Description</param>
    ''' <param name="dtSource">The DT source.</param>
    ''' <param name="ColumnList">The column list.</param>
    ''' <param name="RowFilter">The row filter.</param>
    ''' <param name="Sort">The sort.</param>
    ''' <param name="pMinContent">if set to <c>true</c> [p min content].</param>
    ''' <returns>Single Parameter String(XML Format)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 2022/04/06 MinContents Format 추가
    ''' </history>
    Public Shared Function CombineXMLParameterMultiValue(ByRef pXmlDoc As XmlDocument, _
        ByVal value_name As String, _
        ByVal type As String, _
        ByVal desc As String, _
        ByRef dtSource As DataTable, _
        ByVal ColumnList As String, _
        Optional ByVal RowFilter As String = "", _
        Optional ByVal Sort As String = "", _
        Optional ByVal pMinContent As Boolean = False) As Boolean

        Dim rtnSuccess As Boolean = False

        Dim objRequestElement As XmlElement = Nothing
        Dim objParameterElement As XmlElement = Nothing
        Dim ElementArray() As String = {"name", "type", "value", "desc"}

        Dim objValueSectionElement As XmlElement = Nothing
        Dim objDataItemElement As XmlElement = Nothing
        Dim objDataColumnElement As XmlElement = Nothing

        Try
            If ColumnList.Equals(String.Empty) OrElse ColumnList.Equals("*") Then
                ColumnList = ""

                For Each column As DataColumn In dtSource.Columns
                    ColumnList += column.ColumnName + ","
                Next

                If ColumnList.EndsWith(",") Then
                    ColumnList = ColumnList.TrimEnd(New Char() {","c})
                End If
            End If

            ' 2022/04/06 MinContents Format 추가
            If pMinContent Then
                ReDim ElementArray(1)
                ElementArray = {"value"}
            End If

            objRequestElement = CType(pXmlDoc.SelectSingleNode("/request/parameter"), XmlElement)
            objParameterElement = pXmlDoc.CreateElement(value_name.ToLower)
            objRequestElement.AppendChild(objParameterElement)

            For i As Integer = 0 To ElementArray.Length - 1
                objValueSectionElement = pXmlDoc.CreateElement(ElementArray(i))

                Select Case ElementArray(i)
                    Case "name"
                        objValueSectionElement.InnerText = value_name
                        objParameterElement.AppendChild(objValueSectionElement)

                    Case "type"
                        objValueSectionElement.InnerText = type
                        objParameterElement.AppendChild(objValueSectionElement)

                    Case "value"

                        For Each row As DataRow In dtSource.Select(RowFilter, Sort)
                            objValueSectionElement = pXmlDoc.CreateElement(ElementArray(i))
                            objParameterElement.AppendChild(objValueSectionElement)

                            For Each columnName As String In ColumnList.Split(New Char() {","c})
                                columnName = columnName.Trim()
                                objDataColumnElement = pXmlDoc.CreateElement(columnName.ToLower)

                                Select Case dtSource.Columns(columnName).DataType.ToString
                                    Case "System.String"
                                        objDataColumnElement.InnerXml = CInput(row(columnName).ToString)
                                    Case "System.DateTime"
                                        ' A null date is sent empty, as the other types send it.
                                        objDataColumnElement.InnerText = If(IsDBNull(row(columnName)), "", _
                                            Convert.ToDateTime(row(columnName).ToString).ToString("yyyy/MM/dd HH:mm:ss"))
                                    Case Else
                                        objDataColumnElement.InnerText = row(columnName).ToString
                                End Select

                                objValueSectionElement.AppendChild(objDataColumnElement)
                            Next
                        Next

                    Case "desc"
                        objValueSectionElement.InnerText = desc
                        objParameterElement.AppendChild(objValueSectionElement)
                End Select
            Next
            rtnSuccess = True

        Catch ex As Exception
            Throw
        End Try

        Return rtnSuccess

    End Function

    ''' <summary>
    ''' 추가 설명
    ''' </summary>
    ''' <param name="pXmlDoc">The p XML document.</param>
    ''' <param name="strAdditional">The string additional.</param>
    ''' <returns><c>true</c> if XMLDocument Parameter Tag Additional AppendChild; otherwise, <c>false</c>.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function CombineXMLAdditional(ByRef pXmlDoc As XmlDocument, ByVal strAdditional As String) As Boolean
        Dim rtnSuccess As Boolean = False

        Dim objRequestElement As XmlElement = Nothing
        Dim objXmlAdditionalElement As XmlElement = Nothing

        Try
            objRequestElement = CType(pXmlDoc.SelectSingleNode("/request/parameter"), XmlElement)
            objXmlAdditionalElement = pXmlDoc.CreateElement("additional")
            objXmlAdditionalElement.InnerText = strAdditional
            objRequestElement.AppendChild(objXmlAdditionalElement)
            rtnSuccess = True


        Catch ex As Exception
            Throw
        End Try

        Return rtnSuccess

    End Function


    ''' <summary>
    ''' XMLDocument Parameter Tag With Additional Parameter XML(Add) AppendChild
    ''' </summary>
    ''' <param name="pXmlDoc">XMl Document </param>
    ''' <param name="name">Field Name </param>
    ''' <param name="type">Field Data Type</param>
    ''' <param name="value">Value </param>
    ''' <returns>True or False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function CombineAddXML_Add(ByRef pXmlDoc As XmlDocument, _
                    ByVal name As String, _
                    ByVal type As String, _
                    ByVal value As String) As Boolean
        Dim rtnSuccess As Boolean = False

        Dim objRequestElement As XmlElement = Nothing
        Dim objFieldElement As XmlElement = Nothing
        Dim objCommonElement As XmlElement = Nothing
        Try

            objRequestElement = CType(pXmlDoc.SelectSingleNode("/request/parameter"), XmlElement)
            objFieldElement = pXmlDoc.CreateElement("field")
            objRequestElement.AppendChild(objFieldElement)

            '속성이름
            objCommonElement = pXmlDoc.CreateElement("name")
            objCommonElement.InnerText = name
            objFieldElement.AppendChild(objCommonElement)

            '속성Data Type
            objCommonElement = pXmlDoc.CreateElement("type")
            objCommonElement.InnerText = type
            objFieldElement.AppendChild(objCommonElement)

            '속성값
            objCommonElement = pXmlDoc.CreateElement("value")
            If type = "String" Then
                objCommonElement.InnerXml = CInput(value)
            Else
                objCommonElement.InnerText = value
            End If
            objFieldElement.AppendChild(objCommonElement)

            rtnSuccess = True

        Catch ex As Exception
            Throw
        End Try

        Return rtnSuccess

    End Function

    ''' <summary>
    ''' XMLDocument Parameter Tag With Additional Parameter XML(Edit) AppendChild
    ''' </summary>
    ''' <param name="pXmlDoc">XMl Document </param>
    ''' <param name="name">Field Name </param>
    ''' <param name="type">Field Data Type</param>
    ''' <param name="value">Value </param>
    ''' <returns>True or False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function CombineAddXML_Edit(ByRef pXmlDoc As XmlDocument, _
                    ByVal name As String, _
                    ByVal type As String, _
                    ByVal value As String) As Boolean

        Dim rtnSuccess As Boolean = False


        Try

            rtnSuccess = CombineAddXML_Add(pXmlDoc, name, type, value)

        Catch ex As Exception
            Throw
        End Try

        Return rtnSuccess


    End Function

    ''' <summary>
    ''' XMLDocument Indent Format String
    ''' </summary>
    ''' <param name="pXmlDoc">XMl Document </param>
    ''' <param name="encoding">Encoding</param>
    ''' <param name="OmitXmlDeclaration">Omit XML Declaration</param>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function GetPrettyXml(ByRef pXmlDoc As XmlDocument, _
                    ByVal encoding As System.Text.Encoding, _
                    Optional ByVal OmitXmlDeclaration As Boolean = True) As String

        Dim rtnString As String = ""

        Try
            Dim objSettings As New XmlWriterSettings()
            objSettings.Indent = True
            objSettings.IndentChars = "   "
            objSettings.NewLineChars = vbCrLf
            objSettings.NewLineHandling = NewLineHandling.Replace
            objSettings.Encoding = encoding

            Using objStream As New MemoryStream()
                Dim objWriter As XmlWriter = XmlWriter.Create(objStream, objSettings)
                pXmlDoc.Save(objWriter)
                rtnString = encoding.GetString(objStream.ToArray())
                If OmitXmlDeclaration Then
                    rtnString = rtnString.Substring(rtnString.IndexOf(vbCrLf) + 2)
                End If
            End Using

        Catch ex As Exception
            Throw
        End Try

        Return rtnString

    End Function

    ''' <summary>
    ''' XML String Indent Format String
    ''' </summary>
    ''' <param name="pInXml">XML String</param>
    ''' <param name="encoding">Encoding</param>
    ''' <param name="OmitXmlDeclaration">Omit XML Declaration</param>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function GetPrettyXml(ByVal pInXml As String, _
                    ByVal encoding As System.Text.Encoding, _
                    Optional ByVal OmitXmlDeclaration As Boolean = True) As String

        Dim rtnString As String = ""

        Try
            Dim objSettings As New XmlWriterSettings()
            objSettings.Indent = True
            objSettings.IndentChars = "   "
            objSettings.NewLineChars = vbCrLf
            objSettings.NewLineHandling = NewLineHandling.Replace
            objSettings.Encoding = encoding

            Using objStream As New MemoryStream()
                Dim objXmlDoc As New XmlDocument()
                Dim objWriter As XmlWriter = XmlWriter.Create(objStream, objSettings)
                objXmlDoc.LoadXml(pInXml)
                objXmlDoc.Save(objWriter)
                rtnString = encoding.GetString(objStream.ToArray())
                If OmitXmlDeclaration Then
                    rtnString = rtnString.Substring(rtnString.IndexOf(vbCrLf) + 2)
                End If
            End Using

        Catch ex As Exception
            Throw
        End Try

        Return rtnString

    End Function

    ''' <summary>
    ''' Check Execution Result
    ''' </summary>
    ''' <param name="Xmldoc">XMl Document </param>
    ''' <returns>True or False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function ChkExecutionSuccess(ByRef Xmldoc As XmlDocument) As Boolean

        If Xmldoc.DocumentElement("result").InnerXml = "success" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Get Exception System Message
    ''' </summary>
    ''' <param name="Xmldoc">XMl Document </param>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function GetExceptionSysMsg(ByRef Xmldoc As XmlDocument) As String

        Return CUnInput(Xmldoc.DocumentElement.GetElementsByTagName("sysmsg").Item(0).InnerXml)

    End Function

    ''' <summary>
    ''' Get Exception MES Message
    ''' </summary>
    ''' <param name="Xmldoc">XMl Document </param>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function GetExceptionMesMsg(ByRef Xmldoc As XmlDocument) As String

        Return CUnInput(Xmldoc.DocumentElement.GetElementsByTagName("mesmsg").Item(0).InnerXml)

    End Function

    ''' <summary>
    ''' Restore Input String - Control ( " & > < )
    ''' </summary>
    ''' <param name="strInput">String </param>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function CUnInput(ByRef strInput As String) As String

        Dim rtnString As String
        rtnString = Replace(strInput, """", "'")
        rtnString = Replace(rtnString, "&gt;", ">")
        rtnString = Replace(rtnString, "&lt;", "<")
        rtnString = Replace(rtnString, "&amp;", "&")
        Return rtnString

    End Function

    ''' <summary>
    ''' Get Exception Code
    ''' </summary>
    ''' <param name="Xmldoc">XMl Document </param>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function GetExceptionCode(ByRef Xmldoc As XmlDocument) As String

        Return CUnInput(Xmldoc.DocumentElement.GetElementsByTagName("code").Item(0).InnerXml)

    End Function

    ''' <summary>
    ''' Get Exception Stack
    ''' </summary>
    ''' <param name="Xmldoc">XMl Document </param>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function GetExceptionStack(ByRef Xmldoc As XmlDocument) As String

        If Xmldoc.DocumentElement.GetElementsByTagName("stack").Count > 0 Then
            Return CUnInput(Xmldoc.DocumentElement.GetElementsByTagName("stack").Item(0).InnerXml)
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' DataTable Select Row Find Index
    ''' </summary>
    ''' <param name="dvData">DataView</param>
    ''' <param name="strColumnName">Column Name </param>
    ''' <param name="strFindValue">Find Value</param>
    ''' <returns>Int</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function FindRecordPosition(ByRef dvData As DataView, _
                                              ByRef strColumnName As String, _
                                              ByRef strFindValue As String) As Integer

        Dim intFind As Integer = -1

        Try


            If strFindValue <> "" Then

                Dim intCount As Integer
                Dim boolFind As Boolean = False
                Dim strDataType As String = dvData.Table.Columns(strColumnName).DataType.ToString()

                If strDataType = "System.DateTime" Then

                    For intCount = 0 To dvData.Count - 1

                        If dvData(intCount).Item(strColumnName) >= "#" & Format(CDate(strFindValue), "yyyy/MM/dd") & "#" Then
                            boolFind = True
                            Exit For
                        End If
                    Next
                Else
                    For intCount = 0 To dvData.Count - 1

                        If UCase(dvData(intCount).Item(strColumnName).ToString) = UCase(strFindValue) Then
                            boolFind = True
                            Exit For
                        End If
                    Next
                End If

                If boolFind = True Then
                    intFind = intCount
                Else
                    intFind = -1
                End If
            End If


        Catch ex As Exception
            intFind = -1
        End Try

        Return intFind

    End Function

    ''' <summary>
    ''' UltraGrid Select Row Finde Index
    ''' </summary>
    ''' <param name="grd">iMESUltraGrid</param>
    ''' <param name="strColumnName">Column Name </param>
    ''' <param name="strFindValue">Find Value</param>
    ''' <returns>Int</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function FindRecordPosition(ByRef grd As iMESUltraGrid.iMESUltraGridControl, _
                                              ByRef strColumnName As String, _
                                              ByRef strFindValue As String) As Infragistics.Win.UltraWinGrid.UltraGridRow

        Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow
        Dim chkRow As Infragistics.Win.UltraWinGrid.UltraGridRow
        chkRow = grd.iMESUltraGrid.GetRow(Infragistics.Win.UltraWinGrid.ChildRow.First)
        While (Not (chkRow Is Nothing))
            If chkRow.IsGroupByRow Then
            Else

                If chkRow.Cells.Exists(strColumnName) Then
                    If chkRow.Cells(strColumnName).Value.ToString = strFindValue Then
                        row = chkRow
                        Exit While
                    End If
                End If

            End If

            If chkRow.HasChild Then
                Dim CheckChildRow As Infragistics.Win.UltraWinGrid.UltraGridRow
                CheckChildRow = funFindPosition(chkRow.GetChild(Infragistics.Win.UltraWinGrid.ChildRow.First), strColumnName, strFindValue)

                If CheckChildRow Is Nothing Then
                    If chkRow.HasNextSibling() Then
                        chkRow = chkRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Next)
                    Else
                        chkRow = Nothing
                    End If
                Else
                    row = CheckChildRow
                    Exit While
                End If
            Else
                If chkRow.HasNextSibling() Then
                    chkRow = chkRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Next)
                Else
                    chkRow = Nothing
                End If
            End If
        End While

        Return row

    End Function

#End Region

End Class
