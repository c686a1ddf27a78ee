''' <summary>
''' Dialog that shows a header and a long message. Both properties read and write the label and text
''' box directly. On load it applies the default fonts and icon, then clears the text box selection;
''' any exception goes to AdvMessageBoxExt.Show.
''' </summary>
Public Class LargeMessageForm

#Region "Properties"

    Public Property MessageHeader() As String
        Get
            Return LabelHeader.Text
        End Get
        Set(ByVal value As String)
            LabelHeader.Text = value
        End Set
    End Property

    Public Property Message() As String
        Get
            Return TextBoxMessage.Text
        End Get
        Set(ByVal value As String)
            TextBoxMessage.Text = value
        End Set
    End Property

#End Region

#Region "Form Events"

    Private Sub LargeMessageForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            'set form font
            SetDefaultFonts(Me)

            Me.Icon = My.Resources.Doc

            TextBoxMessage.Select(0, 0)

        Catch ex As Exception

            AdvMessageBoxExt.Show(ex)

        End Try

    End Sub

#End Region

End Class
