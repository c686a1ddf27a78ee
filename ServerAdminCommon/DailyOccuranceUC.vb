''' <summary>
''' A user control holding a numeric up-down for how many times something occurs each day, limited
''' to 1 through 100 once it loads. Edits to the control set blnChanged and raise ValueChanged, but
''' only while blnLoadingData is false. This means values pushed in through the DailyOccurance
''' property or during Load are not reported as user changes.
''' </summary>
Public Class DailyOccuranceUC
    Public blnChanged As Boolean
    Private blnLoadingData As Boolean
    Public Event ValueChanged As EventHandler

#Region "Public Properties"
    Public Property DailyOccurance() As Integer
        Get
            ' The Decimal control value is turned into text and parsed back, so a whole value such
            ' as 5 comes out as the Integer 5.
            Return Integer.Parse(CStr(numericUpDown.Value))
        End Get
        Set(ByVal value As Integer)
            ' This flag makes OriginalDataChanged ignore the ValueChanged event raised by this
            ' assignment, so loading saved data does not mark the control as edited.
            blnLoadingData = True
            numericUpDown.Value = value
            blnLoadingData = False
        End Set
    End Property
#End Region

#Region "Form and save data events"
    Private Sub DailyOccuranceUC_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Loading data or initializing is in progress (better than enabling and disabling events)
        blnLoadingData = True
        Try
            CommonData.SetDefaultFonts(Me)

            LoadInitialValues()
        Catch ex As Exception
            Call AdvMessageBoxExt.Show(ex)
        End Try
        blnLoadingData = False
    End Sub
    Private Sub OriginalDataChanged()
        If Not blnLoadingData Then
            blnChanged = True
            RaiseEvent ValueChanged(Me, System.EventArgs.Empty)
        End If
    End Sub
    Private Sub numericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numericUpDown.ValueChanged
        Call OriginalDataChanged()
    End Sub
#End Region

#Region "Public functions"
    Public Sub LoadInitialValues()
        ' When a bound moves past the current value, the control clamps the value and raises
        ' ValueChanged; for example, a value of 0 becomes 1. Load holds the loading flag so this
        ' is not reported.
        numericUpDown.Minimum = 1
        numericUpDown.Maximum = 100
    End Sub
#End Region

End Class
