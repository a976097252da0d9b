Imports Xunit

Public Class LicenseManagerTests

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets a fresh object with no stored
    ''' serial, proxy or timeout.
    ''' </summary>
    ReadOnly oManager As PWLicenseManager_Lib.PWLicenseManager3.IPWLicenseManager3 = CreateObject("PWLicenseManager_Lib.PWLicenseManager")

    Shared Sub New()
        ' Run never returns, so Wait only gives the listener up to a second to start.
        Task.Run(Sub() LicenseServer.Run("http://*:8071/")).Wait(1000)
    End Sub

    <Fact>
    Sub InitIsRefused()
        ' The stub echoes product and serial, so this ending shows that S1 reached it.
        oManager.Init(False, "P", "127.0.0.1:8071", 7, , , "S1")
        Assert.EndsWith("P S1", oManager.ReasonForFail)
        Assert.False(oManager.LicenseIsValid)
    End Sub

    <Fact>
    Sub SilentCallsSendTheSerialSet()
        oManager.SetSerial = "S2"
        oManager.LicenseActivateSilent("127.0.0.1:8071", "P", 7, "", False, 5000, "1")
        Assert.EndsWith("P S2", oManager.ErrorText)
        Assert.False(oManager.LicenseReturnSilent("127.0.0.1:8071", "P", "", False, 5000) Or oManager.CheckLocalLicenseExistsAndValid("P"))
    End Sub

    <Fact>
    Sub ProxyIsUsed()
        ' The .invalid host cannot resolve, so the echoed S3 can only come back through the stub
        ' acting as proxy.
        oManager.InitWithAuthProxy(False, "P", "licence.invalid", 7, "u", "p", , , "127.0.0.1", "8071", "S3")
        Assert.EndsWith("P S3", oManager.ReasonForFail)
        oManager.Init(False, "P", "127.0.0.1:1", 7)
        Assert.StartsWith("Lizenzserver", oManager.ReasonForFail)
    End Sub

End Class
