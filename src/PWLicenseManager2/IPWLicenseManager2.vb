' Declares the COM-visible contract for a license manager. Callers run one of two initialization
' methods with a product, server address and update-check interval, then read the outcome through
' read-only properties. Write-only properties take settings such as a request timeout and an
' access pass, which cannot be read back through this interface.
Imports System.Runtime.InteropServices

Namespace PWLicenseManager2

    ''' <summary>
    ''' The fixed GUID is the interface's COM identity, and clients bind to it, so changing it
    ''' breaks existing clients.
    ''' </summary>
    <Guid("CD1FE2EC-31AA-41be-B328-B21E99114E3F")>
    <ComVisible(True)>
    Public Interface IPWLicenseManager2

#Region "Methods"

        Sub Init(ByVal bReturnLicense As Boolean, ByVal sProduct As String, ByVal sServerIP As String, ByVal iNumOfDaysForUpdateCheck As Integer, Optional ByVal sInfo As String = "", Optional ByVal bEnglishErrors As Boolean = False, Optional ByVal sSerialNumber As String = "")
        ''' <summary>
        ''' Takes the same leading parameters as Init, plus credentials; proxy host and port are
        ''' optional strings, like DefaultProxyHost and DefaultProxyPort.
        ''' </summary>
        Sub InitWithAuthProxy(ByVal bReturnLicense As Boolean, ByVal sProduct As String, ByVal sServerIP As String, ByVal iNumOfDaysForUpdateCheck As Integer, ByVal sAuthUsername As String, ByVal sAuthPassword As String, Optional ByVal sInfo As String = "", Optional ByVal bEnglishErrors As Boolean = False, Optional ByVal sProxyHost As String = "", Optional ByVal sProxyPort As String = "", Optional ByVal sSerialNumber As String = "")

#End Region

#Region "Properties"

        ReadOnly Property LicenseIsValid As Boolean
        ReadOnly Property LicenseReturnSuccessful As Boolean
        ReadOnly Property ReasonForFail As String
        ReadOnly Property LicenseExpiresDate As String
        ReadOnly Property SolidWorksSerial As String
        ReadOnly Property LicensesInUse As String
        ReadOnly Property LicensesOverall As String
        ReadOnly Property DefaultProxyHost As String
        ReadOnly Property DefaultProxyPort As String
        WriteOnly Property RequestTimeoutInMS As Integer
        WriteOnly Property AccessPass As String

#End Region

    End Interface

End Namespace
