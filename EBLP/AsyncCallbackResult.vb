Imports System.Data.SqlClient
Imports HelperLibrary

Namespace LibraryInterface

    ''' <summary>What an asynchronous command carries to its completion callback.</summary>
    Public Class AsyncCallbackResult
        Public ReadOnly Property Callback As EventHandler(Of EventArgs(Of Object, Exception))
        Public ReadOnly Property Command As SqlCommand
        Public ReadOnly Property StateObject As Object

        ''' <summary>
        ''' Stores the three values as given for the completion handler to read back. The properties
        ''' are ReadOnly, so they cannot change afterward, and nothing here rejects Nothing.
        ''' </summary>
        Public Sub New(ByVal callback As EventHandler(Of EventArgs(Of Object, Exception)), ByVal command As SqlCommand, ByVal stateObject As Object)
            Me.Callback = callback
            Me.Command = command
            Me.StateObject = stateObject
        End Sub
    End Class

End Namespace
