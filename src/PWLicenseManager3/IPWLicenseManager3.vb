' Extends IPWLicenseManager2 with form-based and silent activation, a silent return that reports
' success as a Boolean, and a local validity check by product name. Through inheritance, every
' base member stays callable, so clients of this interface can still use Init and read its result
' properties.
Imports System.Runtime.InteropServices

Namespace PWLicenseManager3

    ''' <summary>
    ''' This GUID differs from the base interface's GUID, so COM clients can query for either
    ''' contract; altering it breaks clients bound to this one.
    ''' </summary>
    <ComVisible(True)>
    <Guid("3A77A522-304A-4a59-B724-796CF85375DD")>
    Public Interface IPWLicenseManager3
        Inherits PWLicenseManager2.IPWLicenseManager2

#Region "Properties"

        ReadOnly Property ProxyDetailsStored As Boolean
        WriteOnly Property AccessPass2 As String
        ReadOnly Property ErrorText As String
        WriteOnly Property SetSerial As String

#End Region

#Region "Methods"

        ''' <summary>
        ''' IN_lHWND is a 64-bit VB Long that defaults to 0; parameter order, types and optional
        ''' defaults are all part of the COM signature that clients bind to.
        ''' </summary>
        Sub LicenseActivateForm(ByVal IN_sServerIP As String, ByVal IN_sProduct As String, ByVal IN_iNumOfDaysForUpdateCheck As Integer, ByVal IN_sInfo As String, ByVal IN_bEnglishErrors As Boolean, ByVal IN_iTimeout As Integer, ByVal IN_sVersion As String, ByVal IN_sHelpPDFpath As String, ByVal IN_bActivateOnInit As Boolean, Optional ByVal IN_lHWND As Long = 0, Optional ByVal IN_sSerialNumber As String = "")
        Sub LicenseActivateSilent(ByVal IN_sServerIP As String, ByVal IN_sProduct As String, ByVal IN_iNumOfDaysForUpdateCheck As Integer, ByVal IN_sInfo As String, ByVal IN_bEnglishErrors As Boolean, ByVal IN_iTimeout As Integer, ByVal IN_sVersion As String, Optional ByVal IN_sSerialNumber As String = "")
        Function LicenseReturnSilent(ByVal IN_sServerIP As String, ByVal IN_sProduct As String, ByVal IN_sInfo As String, ByVal IN_bEnglishErrors As Boolean, ByVal IN_iReqTimeoutinMS As Integer, Optional ByVal IN_sSerialNumber As String = "") As Boolean
        Function CheckLocalLicenseExistsAndValid(ByVal sProduct As String) As Boolean

#End Region

    End Interface

End Namespace
