' Stand-in for the MES application server's data layer: the database (SQLite in memory, made
' at start from MESServer.sql), the reading of the request XML that the client library builds
' (<request><identity>…</identity><parameter>…<additional>…</additional></parameter></request>)
' and the reply XML that it parses (<response><result>success</result><returnvalue>…) or a
' failure (<result>fail</result> with code, sysmsg, mesmsg and stack).
Imports System.IO.Packaging
Imports System.Text
Imports Mono.Data.Sqlite

Public Module MESData
    Private conn As SqliteConnection
    Private ReadOnly dbLock As New Object()

    Public Sub CreateDatabase(ByVal appDir As String)
        conn = New SqliteConnection("Data Source=:memory:")
        conn.Open()
        Execute(File.ReadAllText(Path.Combine(appDir, "MESServer.sql")))
        ' The query screen's online help text: a zip package holding AttachFile.Rtf.
        Execute("UPDATE SystemFormDesc SET AttachFile_EN = @zip WHERE FormName = @form AND ControlName = @form",
                "@zip", HelpZip("Example query screen: type a value, pick a field and press Query."), "@form", "FRMEXAMPLEQUERY")
    End Sub

    Private Function HelpZip(ByVal text As String) As Byte()
        Dim rtf As String = "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 " & text & "\par}"
        Using ms As New MemoryStream()
            Using pkg As Package = Package.Open(ms, FileMode.Create, FileAccess.ReadWrite)
                Dim part As PackagePart = pkg.CreatePart(New Uri("/AttachFile.Rtf", UriKind.Relative), "", CompressionOption.Maximum)
                Dim bytes As Byte() = Encoding.ASCII.GetBytes(rtf)
                part.GetStream().Write(bytes, 0, bytes.Length)
            End Using
            Return ms.ToArray()
        End Using
    End Function

    Private Function NewCommand(ByVal sql As String, ByVal nameValues() As Object) As SqliteCommand
        Dim cmd As SqliteCommand = conn.CreateCommand()
        cmd.CommandText = sql
        For i As Integer = 0 To nameValues.Length - 2 Step 2
            cmd.Parameters.AddWithValue(CStr(nameValues(i)), If(nameValues(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>Runs SQL with values given as pairs of parameter name and value.</summary>
    Public Function Execute(ByVal sql As String, ByVal ParamArray nameValues() As Object) As Integer
        SyncLock dbLock
            Using cmd As SqliteCommand = NewCommand(sql, nameValues)
                Return cmd.ExecuteNonQuery()
            End Using
        End SyncLock
    End Function

    ''' <summary>Reads the rows of a query into a table of the given name.</summary>
    Public Function Query(ByVal tableName As String, ByVal sql As String, ByVal ParamArray nameValues() As Object) As DataTable
        Dim dt As New DataTable(tableName)
        SyncLock dbLock
            Using cmd As SqliteCommand = NewCommand(sql, nameValues), rd As SqliteDataReader = cmd.ExecuteReader()
                For c As Integer = 0 To rd.FieldCount - 1
                    Dim t As Type = rd.GetFieldType(c)
                    dt.Columns.Add(rd.GetName(c), If(t Is GetType(Object), GetType(String), t))
                Next
                While rd.Read()
                    Dim values(rd.FieldCount - 1) As Object
                    rd.GetValues(values)
                    dt.Rows.Add(values)
                End While
            End Using
        End SyncLock
        Return dt
    End Function

    ''' <summary>A request XML as the client library builds it.</summary>
    Public Class MESRequest
        Private ReadOnly doc As New XmlDocument()

        Public Sub New(ByVal inXml As String)
            doc.LoadXml(inXml)
        End Sub

        Private Function Text(ByVal path As String) As String
            Dim node As XmlNode = doc.SelectSingleNode(path)
            Return If(node Is Nothing, "", node.InnerText)
        End Function

        Public Function Identity(ByVal name As String) As String
            Return Text("/request/identity/" & name.ToLowerInvariant())
        End Function

        ''' <summary>The value of a parameter: parameter/name/value.</summary>
        Public Function Param(ByVal name As String) As String
            Return Text("/request/parameter/" & name.ToLowerInvariant() & "/value")
        End Function

        ''' <summary>The values of a multi-value parameter: parameter/name/value/name.</summary>
        Public Function Values(ByVal name As String) As List(Of String)
            Dim lower As String = name.ToLowerInvariant()
            Return (From n As XmlNode In doc.SelectNodes("/request/parameter/" & lower & "/value/" & lower) Select n.InnerText).ToList()
        End Function

        Public Function Condition() As String
            Return Text("/request/parameter/additional/condition")
        End Function
    End Class

    Private Function Reply(ByVal ParamArray content() As Object) As String
        Return New XElement("response", content).ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>A success reply carrying a table: returnvalue/tag/name, schema and value.</summary>
    Public Function Success(ByVal tag As String, ByVal table As DataTable) As String
        Dim ds As New DataSet()
        ds.Tables.Add(table)
        Return Reply(New XElement("result", "success"),
                     New XElement("returnvalue", New XElement(tag,
                         New XElement("name", table.TableName),
                         New XElement("schema", XElement.Parse(ds.GetXmlSchema())),
                         New XElement("value", XElement.Parse(ds.GetXml())))))
    End Function

    ''' <summary>A success reply carrying one value: returnvalue/tag/name, type and value.</summary>
    Public Function Success(ByVal tag As String, ByVal name As String, ByVal type As String, ByVal value As String) As String
        Return Reply(New XElement("result", "success"),
                     New XElement("returnvalue", New XElement(tag,
                         New XElement("name", name), New XElement("type", type), New XElement("value", value))))
    End Function

    Public Function Failure(ByVal code As String, ByVal sysmsg As String, ByVal mesmsg As String, ByVal stack As String) As String
        Return Reply(New XElement("result", "fail"),
                     New XElement("exception",
                         New XElement("code", code), New XElement("sysmsg", sysmsg),
                         New XElement("mesmsg", mesmsg), New XElement("stack", If(stack, ""))))
    End Function

    ''' <summary>The tables of a success reply (schema and value), or an empty set.</summary>
    Public Function ReplyDataSet(ByVal replyXml As String) As DataSet
        Dim ds As New DataSet()
        Dim doc As New XmlDocument()
        doc.LoadXml(replyXml)
        Dim schema As XmlNode = doc.SelectSingleNode("/response/returnvalue/*/schema")
        Dim value As XmlNode = doc.SelectSingleNode("/response/returnvalue/*/value")
        If schema IsNot Nothing AndAlso schema.InnerXml <> "" Then ds.ReadXmlSchema(New StringReader(schema.InnerXml))
        If value IsNot Nothing AndAlso value.InnerXml <> "" Then ds.ReadXml(New StringReader(value.InnerXml))
        Return ds
    End Function

    Public Function FormatTime(ByVal d As Date) As String
        Return d.ToString("yyyy/MM/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
