' Stand-in for the third-party syntax highlighting text box (not served by any registry), with the
' members the SQL task editor uses: a RichTextBox that colours, after each change, the words its
' HighlightDescriptors name (Word), the text from a token to its close token (ToCloseToken) and
' from a token to the end of its line (Line).
Imports System.Drawing
Imports System.Windows.Forms

Public Enum DescriptorType
    Word
    ToCloseToken
    Line
End Enum

Public Enum DescriptorRecognition
    WholeWord
    StartsWith
End Enum

Public Class HighlightDescriptor
    Public ReadOnly Token As String
    Public ReadOnly CloseToken As String
    Public ReadOnly Color As Color
    Public ReadOnly Font As Font
    Public ReadOnly DescriptorType As DescriptorType
    Public ReadOnly DescriptorRecognition As DescriptorRecognition
    Public ReadOnly UseForAutoComplete As Boolean

    Public Sub New(ByVal token As String, ByVal color As Color, ByVal font As Font, ByVal descriptorType As DescriptorType,
                   ByVal descriptorRecognition As DescriptorRecognition, ByVal useForAutoComplete As Boolean)
        Me.New(token, Nothing, descriptorType, descriptorRecognition, color, font, useForAutoComplete)
    End Sub

    Public Sub New(ByVal token As String, ByVal closeToken As String, ByVal descriptorType As DescriptorType,
                   ByVal descriptorRecognition As DescriptorRecognition, ByVal color As Color, ByVal font As Font, ByVal useForAutoComplete As Boolean)
        Me.Token = token
        Me.CloseToken = closeToken
        Me.Color = color
        Me.Font = font
        Me.DescriptorType = descriptorType
        Me.DescriptorRecognition = descriptorRecognition
        Me.UseForAutoComplete = useForAutoComplete
    End Sub
End Class

Public Class SyntaxHighlightingTextBox
    Inherits RichTextBox

    Private colouring As Boolean

    Public ReadOnly Property Seperators As New List(Of Char)
    Public ReadOnly Property HighlightDescriptors As New List(Of HighlightDescriptor)
    Public Property FilterAutoComplete As Boolean
    Public Property MaxUndoRedoSteps As Integer

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        If Not colouring Then Colour()
        MyBase.OnTextChanged(e)
    End Sub

    Private Function IsSeparator(ByVal at As Integer) As Boolean
        Return at < 0 OrElse at >= Text.Length OrElse Seperators.Contains(Text(at)) OrElse Not (Char.IsLetterOrDigit(Text(at)) OrElse Text(at) = "_"c)
    End Function

    ''' <summary>Colours every match of every descriptor; a later match inside an earlier one is left as it is.</summary>
    Private Sub Colour()
        colouring = True
        Dim selection As Integer = SelectionStart, length As Integer = SelectionLength
        Try
            Dim text As String = Me.Text
            SelectAll()
            SelectionColor = ForeColor
            Dim covered(text.Length) As Boolean
            For Each descriptor As HighlightDescriptor In HighlightDescriptors
                If String.IsNullOrEmpty(descriptor.Token) Then Continue For
                Dim at As Integer = text.IndexOf(descriptor.Token, StringComparison.OrdinalIgnoreCase)
                While at >= 0
                    Dim finish As Integer = at + descriptor.Token.Length
                    Select Case descriptor.DescriptorType
                        Case DescriptorType.ToCloseToken
                            Dim close As Integer = If(String.IsNullOrEmpty(descriptor.CloseToken), -1, text.IndexOf(descriptor.CloseToken, finish, StringComparison.OrdinalIgnoreCase))
                            finish = If(close < 0, text.Length, close + descriptor.CloseToken.Length)
                        Case DescriptorType.Line
                            Dim lineEnd As Integer = text.IndexOfAny({ControlChars.Cr, ControlChars.Lf}, finish)
                            finish = If(lineEnd < 0, text.Length, lineEnd)
                    End Select
                    Dim whole As Boolean = descriptor.DescriptorRecognition = DescriptorRecognition.StartsWith OrElse (IsSeparator(at - 1) AndAlso IsSeparator(finish))
                    If whole AndAlso Not covered(at) Then
                        [Select](at, finish - at)
                        SelectionColor = descriptor.Color
                        If descriptor.Font IsNot Nothing Then SelectionFont = descriptor.Font
                        For i As Integer = at To finish - 1
                            covered(i) = True
                        Next
                    End If
                    at = text.IndexOf(descriptor.Token, Math.Max(finish, at + 1), StringComparison.OrdinalIgnoreCase)
                End While
            Next
        Finally
            [Select](selection, length)
            colouring = False
        End Try
    End Sub
End Class
