' Marks chat content as text or binary, with None as the zero default.
Imports System
Imports System.ServiceModel
Imports System.Runtime.Serialization

<DataContract(Namespace:="http://www.sytaria.com")> _
Public Enum ContectType

    <EnumMember()> _
    None

    <EnumMember()> _
    Text

    <EnumMember()> _
    Binary

End Enum
