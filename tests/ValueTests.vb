Imports System.IO
Imports System.Resources

''' <summary>Converting and checking values.</summary>
Public Class ValueTests

    ' CheckDataType's messages come from msg_name.en.resources (code texts) and
    ' mesresource.en.resources ([%KEY%] texts) in gAppPath; some keys are left out on purpose.
    Private Shared ReadOnly ResourceFolder As String = MakeResources()

    ''' <summary>
    ''' Runs once, through the Shared field initializer, and writes both resource files into a
    ''' GUID-named temp folder that every CheckDataType row shares.
    ''' </summary>
    Private Shared Function MakeResources() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "comkit-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' Disposing the writer at End Using generates the file, so it is complete before any test
        ' reads it.
        Using w As New ResourceWriter(Path.Combine(folder, "msg_name.en.resources"))
            w.AddResource("0000-203091", "Not a number")
            w.AddResource("0000-410023", "Bad date form")
            w.AddResource("0000-200013", "Not a boolean")
        End Using
        Using w As New ResourceWriter(Path.Combine(folder, "mesresource.en.resources"))
            w.AddResource("MUST BE NUMERIC", "Enter a number")
            w.AddResource("MUST BE BOOLEAN", "Enter Y or N")
        End Using
        Return folder
    End Function

    <Fact>
    Public Sub ConvertValues()
        ' 71 = 1*36 + 35 gives "1Z", where Z is digit 35; 34 in base 34 is "10"; 255 = 15*16 + 15
        ' gives "FF".
        Assert.Equal("1Z", clsKit.Tran10_36(71))
        Assert.Equal("10", clsKit.Tran10_34(34))
        Assert.Equal("FF", clsKit.Tran10_16(255))
        Dim meaning As String = Nothing
        Assert.True(clsKit.IsBoolean("Yes", meaning))
        Assert.Equal("True", meaning)
        Assert.True(clsKit.CheckDataType(3, "2024/03/05 14:07:09"))
        ' The same in a culture whose date separator is not "/".
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE's date separator is ".", so a check that parsed with the current culture's
        ' separator would reject the slashed text.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim shown As String = Nothing
            Assert.True(WithDialog(Function() clsKit.CheckDataType(3, "2024/03/05 14:07:09"), shown))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' The fixed format uses a 24-hour clock, so 2:07:09 PM becomes 14:07:09.
        Assert.Equal("2024/03/05 14:07:09", clsKit.GetFormatTime(#3/5/2024 2:07:09 PM#))
        Dim now As Date = Date.ParseExact(clsKit.GetNow(), "yyyy/MM/dd HH:mm:ss", Nothing)
        Assert.InRange((Date.Now - now).TotalSeconds, 0, 2)
    End Sub

    <Fact>
    Public Sub Tran10_34SkipsIAndO()
        Dim seen As New HashSet(Of String)
        For n As Long = 0 To 34 * 34 - 1
            Dim s As String = clsKit.Tran10_34(n)
            Assert.DoesNotContain("I", s)
            Assert.DoesNotContain("O", s)
            seen.Add(s)
        Next
        Assert.Equal(34 * 34, seen.Count)
        Assert.Equal({"0", "H", "J", "N", "P", "Z", "ZZ"}, {0L, 17L, 18L, 22L, 23L, 33L, 1155L}.Select(Function(n) clsKit.Tran10_34(n)).ToArray())
    End Sub

    <Theory>
    <InlineData("是", True, "True")>
    <InlineData(" No ", True, "False")>
    <InlineData("maybe", False, "Null")>
    <InlineData("", False, "Null")>
    Public Sub IsBooleanWords(ByVal word As String, ByVal isWord As Boolean, ByVal meaning As String)
        ' The value starts as "Null", so the rows that return False show it left unchanged.
        Dim value As String = "Null"
        Assert.Equal(isWord, clsKit.IsBoolean(word, value))
        Assert.Equal(meaning, value)
    End Sub

    ''' <summary>
    ''' A code with no entry in msg_name appears bare, without " : text", as 0000-200014 does, and
    ''' its text comes from the code itself.
    ''' </summary>
    <Theory>
    <InlineData(0, "12", Nothing)>
    <InlineData(0, "1x", "0000-203091 : Not a number" & vbCrLf & "Enter a number")>
    <InlineData(2, "12.5%", Nothing)>
    <InlineData(2, "x%", "0000-200014" & vbCrLf & "Must be Percent Value")>
    <InlineData(3, "2024/3/5", "0000-410023 : Bad date form" & vbCrLf & "INPUT DATA TYPE IS NOT IN CONSONANCE WITH YYYY/MM/DD HH:MM:SS,PLEASE CHECK INUPT CONTENT")>
    <InlineData(4, "maybe", "0000-200013 : Not a boolean" & vbCrLf & "Enter Y or N")>
    Public Sub CheckDataTypeMessages(ByVal dataType As Integer, ByVal value As String, ByVal message As String)
        clsGlobalVariables.gAppPath = ResourceFolder
        clsGlobalVariables.gLanguageMode = "en"
        clsGlobalVariables.gLoadResurceFileFlag = False
        Dim shown As String = Nothing
        ' A Nothing message means the value passes and no dialog is expected, so WithDialog's
        ' result must be True.
        Assert.Equal(message Is Nothing, WithDialog(Function() clsKit.CheckDataType(dataType, value), shown))
        Assert.Equal(message, shown)
    End Sub

End Class
