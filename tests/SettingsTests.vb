Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Reflection

''' <summary>Settings, service addresses, IP addresses, versions, add-ons, zip packages.</summary>
Public Class SettingsTests
    Implements IDisposable

    ' MESSeries.exe.config lies beside the runner (Application.StartupPath) and in the current folder;
    ' the AppDomain's own config is COMKit.Tests.dll.config (tests/App.config), run as the runner's.
    Private ReadOnly mSaved As Object() = {clsGlobalVariables.gMESWebServiceHost, clsGlobalVariables.gCUSWebServiceHost, clsGlobalVariables.gSFCWebServiceHost,
        clsGlobalVariables.gERPWebServiceHost, clsGlobalVariables.gEnableSSL, clsGlobalVariables.gConfigFile, clsGlobalVariables.gSettingMode, clsGlobalVariables.gAppPath}

    ''' <summary>
    ''' Puts back the eight globals captured in mSaved when this instance was built, in the same
    ''' order as that array. xUnit creates a fresh instance for each test and disposes it
    ''' afterwards, so every test may overwrite these shared globals without affecting the next one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        clsGlobalVariables.gMESWebServiceHost = mSaved(0)
        clsGlobalVariables.gCUSWebServiceHost = mSaved(1)
        clsGlobalVariables.gSFCWebServiceHost = mSaved(2)
        clsGlobalVariables.gERPWebServiceHost = mSaved(3)
        clsGlobalVariables.gEnableSSL = mSaved(4)
        clsGlobalVariables.gConfigFile = mSaved(5)
        clsGlobalVariables.gSettingMode = mSaved(6)
        clsGlobalVariables.gAppPath = mSaved(7)
    End Sub

    <Fact>
    Public Sub LocalizeWebServices()
        ' With no MES host set, the call takes it from the settings and stores it in the global,
        ' as the assertion after the first call checks.
        clsGlobalVariables.gMESWebServiceHost = Nothing
        clsGlobalVariables.gCUSWebServiceHost = "cus.test:81"
        clsGlobalVariables.gSFCWebServiceHost = "sfc.test"
        clsGlobalVariables.gERPWebServiceHost = Nothing
        clsGlobalVariables.gEnableSSL = False
        Assert.Equal("http://127.0.0.1:18080/MES/wsInvoke.asmx", clsKit.LocalizeWebService("http://old/MES/wsInvoke.asmx"))
        Assert.Equal("127.0.0.1:18080/MES", clsGlobalVariables.gMESWebServiceHost)
        Assert.Equal("http://cus.test:81/sub/wsCUS.asmx", clsKit.LocalizeWebService("http://old/MES/sub/wsCUS.asmx", True))
        Assert.Equal("http://cus.test:81/wsCUS.asmx", clsKit.LocalizeWebService("http://old/MES/wsCUS.asmx", True))
        ' The business unit's hosts come from the element of its name.
        Assert.Equal("http://p1mes.test/sub/wsInvoke.asmx", clsKit.LocalizeWebService("http://old/MES/sub/wsInvoke.asmx", "Plant1"))
        Assert.Equal("http://p1cus.test/sub/wsCUS.asmx", clsKit.LocalizeWebService("http://old/MES/sub/wsCUS.asmx", "Plant1", True))
        ' Plant2 has no hosts of its own, so its address comes back exactly as given, with the
        ' scheme unchanged.
        Assert.Equal("http://old/MES/sub/wsInvoke.asmx", clsKit.LocalizeWebService("http://old/MES/sub/wsInvoke.asmx", "Plant2"))
        ' SFC keeps only the file name, dropping the /SFC segment. The ERP host is Nothing here,
        ' yet erp.test is expected below, so that host is found the same way as the MES host.
        Assert.Equal("http://sfc.test/wsSFC.asmx", clsKit.LocalizeWebService_SFC("http://old/SFC/wsSFC.asmx"))
        ' The EAI address goes to the ERP host, and its file name is replaced too: wsOther.asmx
        ' becomes wsEAI.asmx.
        Assert.Equal("http://erp.test/wsEAI.asmx", clsKit.LocalizeWebService_EAI("http://old/EAI/wsOther.asmx"))
        Assert.Equal("http://erp.test/wsERP.asmx", clsKit.LocalizeWebService_ERP("http://old/ERP/wsERP.asmx"))
        ' gEnableSSL switches only the scheme to https, for every kind of host, while the host and
        ' path stay the same.
        clsGlobalVariables.gEnableSSL = True
        Assert.Equal("https://127.0.0.1:18080/MES/wsInvoke.asmx", clsKit.LocalizeWebService("http://old/MES/wsInvoke.asmx"))
        Assert.Equal("https://cus.test:81/wsCUS.asmx", clsKit.LocalizeWebService("http://old/MES/wsCUS.asmx", True))
        Assert.Equal("https://p1mes.test/sub/wsInvoke.asmx", clsKit.LocalizeWebService("http://old/MES/sub/wsInvoke.asmx", "Plant1"))
        Assert.Equal("https://sfc.test/wsSFC.asmx", clsKit.LocalizeWebService_SFC("http://old/SFC/wsSFC.asmx"))
        ' Without a customer host the address stays as it is, even with SSL.
        clsGlobalVariables.gCUSWebServiceHost = ""
        Assert.Equal("http://old/MES/wsCUS.asmx", clsKit.LocalizeWebService("http://old/MES/wsCUS.asmx", True))
    End Sub

    ''' <summary>
    ''' A key missing under a mode gives "", while MesWebServiceHost under Production gives Nothing,
    ''' so the two outcomes must be told apart.
    ''' </summary>
    <Theory>
    <InlineData("", "", "SystemName", "MES tests")>
    <InlineData("", "Customize", "Printer", "LP1")>
    <InlineData("Test", "", "SystemName", "MES test mode")>
    <InlineData("Test", "", "Plant", "P1")>
    <InlineData("Test", "", "Nosuch", "")>
    <InlineData("Production", "", "MesWebServiceHost", Nothing)>
    Public Sub AppSettings(ByVal mode As String, ByVal section As String, ByVal key As String, ByVal value As String)
        ' Under Mono a SOAP call swaps in System.Web's config system, which reads the program's
        ' config otherwise: the program's own settings are read in a new domain, as at start.
        Dim domain As AppDomain = AppDomain.CreateDomain("settings", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' Finally unloads the domain even when the assertion fails, so no domain is left running
        ' between theory rows.
        Try
            ' The probe is built inside the new domain and only a proxy comes back, so the globals
            ' it sets belong to that domain's copy of clsGlobalVariables and not to this one.
            Dim probe As AppSettingsProbe = CType(domain.CreateInstanceAndUnwrap(GetType(AppSettingsProbe).Assembly.FullName, GetType(AppSettingsProbe).FullName), AppSettingsProbe)
            Assert.Equal(value, probe.GetAppSettings(mode, key, section))
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' Inheriting MarshalByRefObject makes calls from the test domain run by proxy inside the
    ''' domain that created the instance.
    ''' </summary>
    Public Class AppSettingsProbe
        Inherits MarshalByRefObject

        ''' <summary>
        ''' An empty document rather than the loaded MESSeries.exe.config, so the expected values
        ''' are the ones the new domain read when it started.
        ''' </summary>
        Public Function GetAppSettings(ByVal mode As String, ByVal key As String, ByVal section As String) As String
            clsGlobalVariables.gConfigFile = New Xml.XmlDocument
            clsGlobalVariables.gSettingMode = mode
            Return clsKit.GetAppSettings(key, section)
        End Function
    End Class

    ''' <summary>
    ''' The same key gives the host under Production but "" with an empty mode, so the mode decides
    ''' where the key is looked up.
    ''' </summary>
    <Theory>
    <InlineData("Production", "MesWebServiceHost", "127.0.0.1:18080/MES")>
    <InlineData("Production", "SystemName", "MES example")>
    <InlineData("", "MesWebServiceHost", "")>
    <InlineData("Plant1", "SystemName", "MES example")>
    Public Sub AppSettingsOfConfigFile(ByVal mode As String, ByVal key As String, ByVal value As String)
        clsGlobalVariables.gConfigFile = New Xml.XmlDocument
        ' GetFullPath resolves against the current folder, where a copy of MESSeries.exe.config
        ' lies.
        clsGlobalVariables.gConfigFile.Load(Path.GetFullPath("MESSeries.exe.config"))
        clsGlobalVariables.gSettingMode = mode
        Assert.Equal(value, clsKit.GetAppSettings(key))
    End Sub

    <Fact>
    Public Sub MainMenuFileName()
        clsGlobalVariables.gAppPath = "/menus"
        ' The name is joined with a literal backslash and not with Path.Combine, so "/menus" gives
        ' "/menus\MainMenu.xml".
        Assert.Equal("/menus\MainMenu.xml", clsKit.GetMainMenuFileName())
        clsGlobalVariables.gAppPath = Nothing
        ' When gAppPath is Nothing, the folder falls back to Application.StartupPath.
        Assert.Equal(Application.StartupPath & "\MainMenu.xml", clsKit.GetMainMenuFileName())
    End Sub

    <Fact>
    Public Sub IPAddresses()
        ' The expected set is every non-loopback IPv4 unicast address on any interface; the first
        ' address reported must be one of them.
        Dim own As String() = NetworkInterface.GetAllNetworkInterfaces().SelectMany(Function(n) n.GetIPProperties().UnicastAddresses).
            Where(Function(a) a.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork AndAlso Not Net.IPAddress.IsLoopback(a.Address)).
            Select(Function(a) a.Address.ToString()).ToArray()
        Dim first As String = clsKit.funGetFirstIPAddress()
        Assert.Contains(first, own)
        ' An address of this machine comes back unchanged, while loopback gives "".
        Assert.Equal(first, New clsKit().funGetIPAddress(first))
        Assert.Equal("", New clsKit().funGetIPAddress("127.0.0.1"))
    End Sub

    <Fact>
    Public Sub Versions()
        Assert.Equal("COM_KIT", clsKit.GetModuleName())
        Dim caller As Assembly = GetType(SettingsTests).Assembly
        ' The client version is the file version attribute of the assembly that is passed in.
        Assert.Equal(caller.GetCustomAttribute(Of AssemblyFileVersionAttribute)().Version, clsKit.GetClientVersion(caller))
        ' A local run asks no server: no server version, no warning.
        Assert.Equal("", clsKit.GetServerVersion())
        Dim shown As String = Nothing
        ' ChkVersion is a Sub, so the lambda returns True to fit WithDialog; shown staying Nothing
        ' means no dialog appeared.
        WithDialog(Function()
                       clsKit.ChkVersion()
                       Return True
                   End Function, shown)
        Assert.Null(shown)
    End Sub

    <Fact>
    Public Sub LoadAssembly()
        Assert.Equal("iMES", clsKit.LoadAssembly("iMES.dll").GetName().Name)
        Dim shown As String = Nothing
        ' A missing add-on gives Nothing rather than an exception, and shows a message instead.
        Assert.True(WithDialog(Function() clsKit.LoadAssembly("NoAddOn.dll") Is Nothing, shown))
        ' The message holds the code and the attempted path, which is BaseDirectory joined to the
        ' name with "/".
        Assert.Equal("0000-202115 : Load Assembly Fail!" & vbCrLf & AppDomain.CurrentDomain.BaseDirectory & "/NoAddOn.dll", shown)
    End Sub

    <Fact>
    Public Sub ZipPackages()
        ' A GUID-named root keeps parallel or repeated runs from sharing files.
        Dim root As String = Path.Combine(Path.GetTempPath(), "comkit-zip-" & Guid.NewGuid().ToString("N"))
        Dim src As String = Path.Combine(root, "src"), out As String = Path.Combine(root, "out"), pkg As String = Path.Combine(root, "p.zip")
        Directory.CreateDirectory(Path.Combine(src, "sub"))
        File.WriteAllText(Path.Combine(src, "a.txt"), "A")
        File.WriteAllText(Path.Combine(src, "sub", "b.txt"), "B")
        Assert.True(clsKit.ZipPachage.PackageFolder(src, pkg, False))
        ' Packaging onto an existing p.zip with the same False flag fails and returns False.
        Assert.False(clsKit.ZipPachage.PackageFolder(src, pkg, False))
        ' Unpacking recreates the sub folder, so the package keeps relative paths.
        Assert.True(clsKit.ZipPachage.UnCompressFile(out, pkg, False))
        Assert.Equal("A", File.ReadAllText(Path.Combine(out, "a.txt")))
        Assert.Equal("B", File.ReadAllText(Path.Combine(out, "sub", "b.txt")))

        ' PackageFile adds c.txt to the package and replaces a.txt in it.
        Directory.CreateDirectory(Path.Combine(root, "new"))
        File.WriteAllText(Path.Combine(root, "new", "a.txt"), "A2")
        File.WriteAllText(Path.Combine(root, "c.txt"), "C")
        ' PackageFile adds to the existing package and stores each file under its bare name, so
        ' new/a.txt lands as a.txt.
        Assert.True(clsKit.ZipPachage.PackageFile(Path.Combine(root, "c.txt"), pkg, True))
        Assert.True(clsKit.ZipPachage.PackageFile(Path.Combine(root, "new", "a.txt"), pkg, True))
        ' Without override the files already there stay; with it they are replaced.
        Assert.True(clsKit.ZipPachage.UnCompressFile(out, pkg, False))
        ' The forward slash in sub/b.txt still resolves under Path.Combine on Windows.
        Assert.Equal({"A", "B", "C"}, {"a.txt", "sub/b.txt", "c.txt"}.Select(Function(f) File.ReadAllText(Path.Combine(out, f))).ToArray())
        Assert.True(clsKit.ZipPachage.UnCompressFile(out, pkg, True))
        Assert.Equal("A2", File.ReadAllText(Path.Combine(out, "a.txt")))
        Directory.Delete(root, True)
    End Sub

End Class
