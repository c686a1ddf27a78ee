Imports System.Globalization
Imports System.IO
Imports DACommon
Imports GlobalLibrary
Imports RenriVio

''' <summary>What the admin forms need to know of the EvtaRio Server Service: its settings, data access, forms and help.</summary>
Public Class EvtaRioCustomActions
    Implements ICustomActions

    Public ReadOnly Property ServiceName As String Implements ICustomActions.ServiceName
        Get
            Return "EvtaRio Server Service"
        End Get
    End Property

    Public ReadOnly Property ApplicationName As String Implements ICustomActions.ApplicationName
        Get
            Return "EvtaRio Server"
        End Get
    End Property

    Public ReadOnly Property HelpPath As String Implements ICustomActions.HelpPath
        Get
            Return Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), [Global].EBHelpFilename)
        End Get
    End Property

    ''' <summary>The settings of the service instance with this name, under the key the service itself reads.</summary>
    Public Function GetSettingsObject(ByVal ServiceName As String) As DACommonSettings Implements ICustomActions.GetSettingsObject
        Return New JalvoBexSettings(String.Format([Global].EvtaRioServerRootKey, ServiceName))
    End Function

    Public Function GetDataAcessObject(ByVal settings As DACommonSettings) As CommonDataAccess Implements ICustomActions.GetDataAcessObject
        Return New EvtaRioServerDataAccess(CType(settings, JalvoBexSettings))
    End Function

    ''' <summary>The name the tray shows for a service: "EvtaRio Server Service-Two" gives "EvtaRio Server -Two".</summary>
    Public Function GetServiceName(ByVal name As String) As String Implements ICustomActions.GetServiceName
        Dim shown As String = name.ToLower().Replace("service", "").Trim()
        Return New CultureInfo("en-US").TextInfo.ToTitleCase(shown).Replace("Evtario", "EvtaRio")
    End Function

    Public Function GetMainInfo() As String Implements ICustomActions.GetMainInfo
        Return String.Format("{0} admin, service '{1}'", ApplicationName, If(CommonData.Controller Is Nothing, String.Empty, CommonData.Controller.DisplayName))
    End Function

    Public Function GetMainFormObject() As MainForm Implements ICustomActions.GetMainFormObject
        Return New EvtaRioMainForm()
    End Function

    Public Function GetSettingsFormObject() As SettingsForm Implements ICustomActions.GetSettingsFormObject
        Return New EvtaRioSettingsForm()
    End Function

    Public Function OpenDBLogForm() As LogForm Implements ICustomActions.OpenDBLogForm
        Dim log As New LogForm()
        ' Shown first: OnLoadForm loads through BeginInvoke, which needs the window's handle.
        log.Show()
        log.OnLoadForm()
        Return log
    End Function

    Public Sub OpenHelp(ByVal page As String) Implements ICustomActions.OpenHelp
        CommonData.OpenHelp(page, HelpPath)
    End Sub

    Public Sub SetServiceSpecificData() Implements ICustomActions.SetServiceSpecificData
    End Sub

    Public Sub ClearServiceSpecificData() Implements ICustomActions.ClearServiceSpecificData
    End Sub
End Class
