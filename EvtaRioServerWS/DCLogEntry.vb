Imports System.Runtime.Serialization

''' <summary>A log header or log line of a manual AD sync, as the callback hands it on.</summary>
<DataContractAttribute()>
Public Class DCLogEntry
    <DataMemberAttribute()> Public LogSys As Integer
    <DataMemberAttribute()> Public DetailsSys As Integer
    <DataMemberAttribute()> Public Runtime As Date
    <DataMemberAttribute()> Public Items As List(Of String)
End Class
