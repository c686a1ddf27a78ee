''' <summary>
''' Contract for an editable control that validates, loads and saves its data, shows errors, and
''' flags whether a restart is needed.
''' </summary>
Public Interface IValidatedUserControl

    Function ValidateControl() As Boolean
    Sub SaveData()
    Sub LoadData()
    Sub ShowErrorMessage()

    Property RequiresRestart() As Boolean

End Interface
