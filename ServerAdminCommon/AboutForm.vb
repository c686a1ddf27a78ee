Imports System.Windows.Forms
Imports System.Drawing
Imports HelperLibrary
Imports System.Reflection
Imports ServerAdminCommon.My.Resources
Imports DACommon


Public Class AboutForm

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Form Events"

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

        Me.Close()

    End Sub


    Private Sub AboutForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            'set form font
            SetDefaultFonts(Me)

            'set labels fonts
            Me.lblProductName.Font = New Font("Tahoma", 16, FontStyle.Bold)

            ' These captions are styled after SetDefaultFonts runs, so their bold fonts are the
            ' last ones applied to them.
            Me.lblCreatedBy.Font = New Font("Tahoma", 8.25, FontStyle.Bold)
            Me.lblVersionText.Font = New Font("Tahoma", 8.25, FontStyle.Bold)
            Me.LabelInstance.Font = New Font("Tahoma", 8.25, FontStyle.Bold)
            Me.LabelComputerName.Font = New Font("Tahoma", 8.25, FontStyle.Bold)
            Me.LabelWindowsKey.Font = New Font("Tahoma", 8.25, FontStyle.Bold)

            Me.Icon = My.Resources.InfoAlt

            'set the information
            Me.lblManufacturer.Text = Application.CompanyName
            Me.lblCopyright.Text = AssemblyDetails.GetCopyRightsDetail(Assembly.GetEntryAssembly)
            Me.lblVersion.Text = Application.ProductVersion
            Me.Text = GenerateWindowTitle(ServerForm.About, Nothing, Nothing)
            Me.lblProductName.Text = Application.ProductName

            Me.TextBoxWindowsKey.Text = WindowsKeyDecoder.GetWindowsProductKey
            Me.TextBoxMachineName.Text = Environment.MachineName

            'set the instance name which should normally be the same as the computer name
            Dim instancename = GetInstanceName()
            ' If both names are "SRV01", the box shows "(Default)". If the instance is
            ' "SRV01\SQL", that raw name is shown.
            Me.TextBoxInstance.Text = If(instancename = Environment.MachineName, "(Default)", instancename)

            'reset selection in textbox
            Me.TextBoxInstance.Select(0, 0)

        Catch ex As Exception

            AdvMessageBoxExt.Show(ex)

        End Try

    End Sub

    Private Sub btnCopySystemInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopySystemInfo.Click

        ' Error is cleared first so an earlier error is not carried into this report. MainInfo is
        ' set before CopyToClipboard, which copies the report.
        Try

            'reset peviously set error
            ReportError.Error = Nothing

            'assign the main information
            ReportError.MainInfo = CustomActions.GetMainInfo()

            'copy the report
            ReportError.CopyToClipboard()

        Catch ex As Exception

            AdvMessageBoxExt.Show(ex)

        End Try

    End Sub

#End Region

End Class
