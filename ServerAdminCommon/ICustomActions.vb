' Declares what an implementing class must supply to the shared admin application: settings and
' data-access objects, the settings, main and log forms, help access and its names. Two delegate
' types wrap parameterless functions that return a Boolean or a Date.
Imports DACommon, System.Windows.Forms
Public Interface ICustomActions

    Function GetMainInfo() As String
    Function GetSettingsObject(ByVal ServiceName As String) As DACommonSettings
    Function GetDataAcessObject(ByVal settings As DACommonSettings) As CommonDataAccess
    ReadOnly Property ServiceName() As String
    Function GetSettingsFormObject() As SettingsForm
    Sub SetServiceSpecificData()
    Sub ClearServiceSpecificData()
    Function GetMainFormObject() As MainForm

    ReadOnly Property HelpPath() As String
    Sub OpenHelp(ByVal page As String)
    Function OpenDBLogForm() As LogForm

#Region "Shared Method"
    Function GetServiceName(ByVal name As String) As String
#End Region


    ReadOnly Property ApplicationName() As String
End Interface

Public Delegate Function BooleanPropertyValue() As Boolean
Public Delegate Function DateTimePropertyValue() As Date
