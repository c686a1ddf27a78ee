''' <summary>
''' Two choices, distinguishedName with value 0 and ObjectGUID with value 1.
''' </summary>
Public Enum returnType
    distinguishedName
    ObjectGUID
End Enum
