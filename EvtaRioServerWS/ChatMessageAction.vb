' Lists the states a chat message can report, as a WCF data contract.
Imports System
Imports System.ServiceModel
Imports System.Runtime.Serialization

<DataContract(Namespace:="http://www.sytaria.com")> _
Public Enum ChatMessageAction

    ''' <summary>
    ''' None is the zero value, so it is what an unset field of this type holds.
    ''' </summary>
    <EnumMember()> _
    None

    <EnumMember()> _
    Accepted

    <EnumMember()> _
    Refused

    <EnumMember()> _
    Delivered

    <EnumMember()> _
    Writing

    <EnumMember()> _
    NotWriting

    <EnumMember()> _
    Broadcasting

    <EnumMember()> _
    RecipientOffline

End Enum
