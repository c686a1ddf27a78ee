' Enumerates directory object kinds: user, group and computer, in declaration order.
Option Strict Off
Imports Microsoft.VisualBasic
Imports System.DirectoryServices
#Region "class:  Enumberation objectClass"
Public Enum objectClass
    user
    group
    computer
End Enum
#End Region
