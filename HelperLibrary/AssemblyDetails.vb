Imports System.Reflection

''' <summary>Texts from an assembly's attributes.</summary>
Public Class AssemblyDetails

    ''' <summary>The AssemblyProduct text, or the assembly's name when it has none.</summary>
    Public Shared Function GetProductName(ByVal asm As Assembly) As String
        Dim product As AssemblyProductAttribute = asm.GetCustomAttribute(Of AssemblyProductAttribute)()
        If product Is Nothing OrElse String.IsNullOrEmpty(product.Product) Then Return asm.GetName().Name
        Return product.Product
    End Function

    ''' <summary>The AssemblyCopyright text, or an empty string.</summary>
    Public Shared Function GetCopyRightsDetail(ByVal asm As Assembly) As String
        Dim copyright As AssemblyCopyrightAttribute = asm.GetCustomAttribute(Of AssemblyCopyrightAttribute)()
        Return If(copyright Is Nothing, String.Empty, copyright.Copyright)
    End Function
End Class
