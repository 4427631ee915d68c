Option Strict On
Option Explicit On

''' <summary>
''' Where the selector's help pages are. The address comes from the application setting
''' HelpAddress: a web address, or a folder (relative ones start at the program's folder).
''' </summary>
Public Class SELHelp

    Private Const cSELECTOR_PAGE As String = "selector.htm"
    Private Const cGENERAL_SELECTOR_PAGE As String = "general-selector.htm"
    Private Const cSETTINGS_PAGE As String = "settings.htm"

    ''' <summary>The help of the selector dialog.</summary>
    Public Shared Function GetHelpForSelectorForm() As String
        Return GetHelpAddress(cSELECTOR_PAGE)
    End Function

    ''' <summary>The help of the drop-down selector.</summary>
    Public Shared Function GetHelpForGeneralSelector() As String
        Return GetHelpAddress(cGENERAL_SELECTOR_PAGE)
    End Function

    ''' <summary>The help of the settings dialog.</summary>
    Public Shared Function GetHelpForSettingsForm() As String
        Return GetHelpAddress(cSETTINGS_PAGE)
    End Function

    ''' <summary>
    ''' The page iPage under the help address. Example: "https://host/help" gives
    ''' "https://host/help/settings.htm"; "help" gives the file help\settings.htm in the
    ''' program's folder.
    ''' </summary>
    Private Shared Function GetHelpAddress(ByVal iPage As String) As String
        Dim lAddress As String = SelHelpSettings.Default.HelpAddress
        If Uri.IsWellFormedUriString(lAddress, UriKind.Absolute) Then
            Return lAddress.TrimEnd("/"c) & "/" & iPage
        End If
        Return System.IO.Path.Combine(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, lAddress), iPage)
    End Function

End Class

''' <summary>
''' The application settings of the selector API.
''' </summary>
Friend NotInheritable Class SelHelpSettings
    Inherits System.Configuration.ApplicationSettingsBase

    Private Shared ReadOnly psDefault As SelHelpSettings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New SelHelpSettings()), SelHelpSettings)

    Public Shared ReadOnly Property [Default]() As SelHelpSettings
        Get
            Return psDefault
        End Get
    End Property

    ''' <summary>Web address or folder of the help pages.</summary>
    <System.Configuration.ApplicationScopedSetting(), System.Configuration.DefaultSettingValue("help")>
    Public ReadOnly Property HelpAddress() As String
        Get
            Return CStr(Me("HelpAddress"))
        End Get
    End Property

End Class
