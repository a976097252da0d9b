Imports System.Net
Imports System.Runtime.InteropServices
Imports PWLicenseManager_Lib.PWLicenseManager3

<ComVisible(True)>
<ClassInterface(ClassInterfaceType.None)>
Public Class PWLicenseManager
    Implements IPWLicenseManager3

    ''' <summary>
    ''' Set only by InitWithAuthProxy; once ProxyDetailsStored is true, Init attaches it to every
    ''' later request made by this instance.
    ''' </summary>
    Dim _oProxy As IWebProxy
    ''' <summary>
    ''' Sent as the version query value; only LicenseActivateSilent assigns it, so plain Init calls
    ''' send an empty string until then.
    ''' </summary>
    Dim _sVersion As String = ""

    Sub Init(bReturnLicense As Boolean, sProduct As String, sServerIP As String, iNumOfDaysForUpdateCheck As Integer, Optional sInfo As String = "", Optional bEnglishErrors As Boolean = False, Optional sSerialNumber As String = "") Implements IPWLicenseManager3.Init
        ' An empty argument keeps the serial already held, such as one set through SetSerial.
        If sSerialNumber <> "" Then SolidWorksSerial = sSerialNumber
        Dim sFields() As String
        Try
            ' The path is /return or /activate, chosen by bReturnLicense, and each query value is
            ' percent-escaped so an & or = inside it cannot break the query.
            Dim oRequest = WebRequest.Create("http://" & sServerIP & If(bReturnLicense, "/return", "/activate") & String.Format("?product={0}&serial={1}&info={2}&version={3}&pass={4}&english={5}",
                Array.ConvertAll({sProduct, SolidWorksSerial, sInfo, _sVersion, AccessPass, bEnglishErrors}, AddressOf Uri.EscapeDataString)))
            oRequest.Timeout = RequestTimeoutInMS
            If ProxyDetailsStored Then oRequest.Proxy = _oProxy
            Using oReader As New IO.StreamReader(oRequest.GetResponse().GetResponseStream())
                sFields = oReader.ReadToEnd().Split(";"c)
            End Using
        Catch ex As Exception
            ' Any failure, including a timeout or an HTTP error status, takes the same ERR shape a
            ' refusing server sends, so the parsing below treats both alike.
            sFields = {"ERR", If(bEnglishErrors, "License server not reachable: ", "Lizenzserver nicht erreichbar: ") & ex.Message}
        End Try
        ' The server answers "OK;<expires>;<in use>;<overall>" or "ERR;<reason>".
        Dim bOK = sFields(0) = "OK"
        ' For an ERR reply this is the reason; for an OK reply it is the overall-count field, so
        ' ReasonForFail means something only after a failure.
        _ReasonForFail = sFields.Last()
        ' Each call sets only the flag for its own direction, and the other flag keeps its earlier
        ' value.
        If bReturnLicense Then _LicenseReturnSuccessful = bOK Else _LicenseIsValid = bOK
        ' An OK activation reply needs all four fields; with fewer, the indexing below throws
        ' outside the Try.
        If bOK And Not bReturnLicense Then
            _LicenseExpiresDate = sFields(1)
            _LicensesInUse = sFields(2)
            _LicensesOverall = sFields(3)
        End If
        ' Stored per product in the Visual Basic registry settings. With 7 days, a successful
        ' activation stores today plus seven as yyyy-MM-dd, and a successful return stores an
        ' empty string, so the local check then fails. A failed call leaves the earlier date in
        ' place.
        If bOK Then SaveSetting("PWLicenseManager", sProduct, "NextCheck", If(bReturnLicense, "", Today.AddDays(iNumOfDaysForUpdateCheck).ToString("yyyy-MM-dd")))
    End Sub

    Sub InitWithAuthProxy(bReturnLicense As Boolean, sProduct As String, sServerIP As String, iNumOfDaysForUpdateCheck As Integer, sAuthUsername As String, sAuthPassword As String, Optional sInfo As String = "", Optional bEnglishErrors As Boolean = False, Optional sProxyHost As String = "", Optional sProxyPort As String = "", Optional sSerialNumber As String = "") Implements IPWLicenseManager3.InitWithAuthProxy
        _oProxy = If(sProxyHost = "", WebRequest.GetSystemWebProxy(), New WebProxy(sProxyHost & ":" & sProxyPort))
        _oProxy.Credentials = New NetworkCredential(sAuthUsername, sAuthPassword)
        _ProxyDetailsStored = True
        Init(bReturnLicense, sProduct, sServerIP, iNumOfDaysForUpdateCheck, sInfo, bEnglishErrors, sSerialNumber)
    End Sub

    Sub LicenseActivateForm(IN_sServerIP As String, IN_sProduct As String, IN_iNumOfDaysForUpdateCheck As Integer, IN_sInfo As String, IN_bEnglishErrors As Boolean, IN_iTimeout As Integer, IN_sVersion As String, IN_sHelpPDFpath As String, IN_bActivateOnInit As Boolean, Optional IN_lHWND As Long = 0, Optional IN_sSerialNumber As String = "") Implements IPWLicenseManager3.LicenseActivateForm
        Throw New NotImplementedException()
    End Sub

    Sub LicenseActivateSilent(IN_sServerIP As String, IN_sProduct As String, IN_iNumOfDaysForUpdateCheck As Integer, IN_sInfo As String, IN_bEnglishErrors As Boolean, IN_iTimeout As Integer, IN_sVersion As String, Optional IN_sSerialNumber As String = "") Implements IPWLicenseManager3.LicenseActivateSilent
        ' The timeout and version stay on the instance and also apply to later Init calls.
        RequestTimeoutInMS = IN_iTimeout
        _sVersion = IN_sVersion
        Init(False, IN_sProduct, IN_sServerIP, IN_iNumOfDaysForUpdateCheck, IN_sInfo, IN_bEnglishErrors, IN_sSerialNumber)
    End Sub

    Function LicenseReturnSilent(IN_sServerIP As String, IN_sProduct As String, IN_sInfo As String, IN_bEnglishErrors As Boolean, IN_iReqTimeoutinMS As Integer, Optional IN_sSerialNumber As String = "") As Boolean Implements IPWLicenseManager3.LicenseReturnSilent
        RequestTimeoutInMS = IN_iReqTimeoutinMS
        Init(True, IN_sProduct, IN_sServerIP, 0, IN_sInfo, IN_bEnglishErrors, IN_sSerialNumber)
        Return LicenseReturnSuccessful
    End Function

    Function CheckLocalLicenseExistsAndValid(sProduct As String) As Boolean Implements IPWLicenseManager3.CheckLocalLicenseExistsAndValid
        ' GetSetting yields an empty string when nothing is stored, and that sorts before any
        ' date, so the result is false. Dates in yyyy-MM-dd form sort as strings in date order, so
        ' the check passes up to and including the stored day.
        Return GetSetting("PWLicenseManager", sProduct, "NextCheck") >= Today.ToString("yyyy-MM-dd")
    End Function

    ReadOnly Property LicenseIsValid As Boolean Implements IPWLicenseManager3.LicenseIsValid
    ReadOnly Property LicenseReturnSuccessful As Boolean Implements IPWLicenseManager3.LicenseReturnSuccessful
    ReadOnly Property ReasonForFail As String Implements IPWLicenseManager3.ReasonForFail, IPWLicenseManager3.ErrorText
    ReadOnly Property LicenseExpiresDate As String Implements IPWLicenseManager3.LicenseExpiresDate
    ''' <summary>
    ''' Also exposed as SetSerial; Init overwrites it whenever it is given a non-empty serial.
    ''' </summary>
    Property SolidWorksSerial As String = "" Implements IPWLicenseManager3.SolidWorksSerial, IPWLicenseManager3.SetSerial
    ReadOnly Property LicensesInUse As String Implements IPWLicenseManager3.LicensesInUse
    ReadOnly Property LicensesOverall As String Implements IPWLicenseManager3.LicensesOverall
    ReadOnly Property DefaultProxyHost As String Implements IPWLicenseManager3.DefaultProxyHost
    ReadOnly Property DefaultProxyPort As String Implements IPWLicenseManager3.DefaultProxyPort
    Property RequestTimeoutInMS As Integer = 10000 Implements IPWLicenseManager3.RequestTimeoutInMS
    Property AccessPass As String = "" Implements IPWLicenseManager3.AccessPass, IPWLicenseManager3.AccessPass2
    ReadOnly Property ProxyDetailsStored As Boolean Implements IPWLicenseManager3.ProxyDetailsStored

End Class
