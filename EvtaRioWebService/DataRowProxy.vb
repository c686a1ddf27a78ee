' Turns DataTable rows into XML for XmlSerializer. Each row becomes a flat sequence of RowField
' elements, and each RowField holds a column name, the cell value as text and a short type name.
' BuildArray wraps every row of a table in a proxy that shares that table, and the serializer then
' calls WriteXml on each proxy. RowSchema publishes the matching "Row" schema type in the same
' namespace.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.Data

''' <summary>
''' The serializer gets this type's schema from the shared RowSchema method named here, not from
''' GetSchema.
''' </summary>
<XmlSchemaProvider("RowSchema")> _
Public Class DataRowProxy : Implements IXmlSerializable

    Private row As DataRow = Nothing
    Private table As DataTable = Nothing
    ''' <summary>
    ''' Serves as both the element namespace in WriteXml and the targetNamespace in RowSchema, so
    ''' the written XML validates against the published type.
    ''' </summary>
    Private Const NS As String = "EvtaRioWebService"

    ''' <summary>
    ''' XmlSerializer needs a parameterless constructor for IXmlSerializable types.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal row As DataRow, ByVal table As DataTable)
        Me.row = row
        Me.table = table
    End Sub

    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml

    End Sub

    ''' <summary>
    ''' Columns are written in table order. A DBNull cell writes an empty string.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml

        For Each column As DataColumn In table.Columns
            writer.WriteStartElement("RowField", NS)
            writer.WriteElementString("key", NS, column.ColumnName.ToString)
            writer.WriteElementString("value", NS, row(column.ColumnName).ToString)
            ' Removes each "System." occurrence from the full type name, so "System.Int32" is
            ' written as "Int32".
            writer.WriteElementString("type", NS, column.DataType.ToSTring.Replace("System.", ""))
            writer.WriteEndElement()
        Next
        
    End Sub

    Public Shared Function RowSchema(ByVal xss As XmlSchemaSet) As XmlQualifiedName

        ' Each {0} is filled with NS by String.Format before the schema is parsed.
        Const xs As String = vbCrLf & _
                            "<xs:schema id='DictionarySchema' targetNamespace='{0}' elementFormDefault='qualified' xmlns='{0}' xmlns:mstns='{0}' xmlns:xs='http://www.w3.org/2001/XMLSchema'>" & vbCrLf & _
                            "    <xs:complexType name='Row'>" & vbCrLf & _
                            "        <xs:sequence>   " & vbCrLf & _
                            "            <xs:element name='RowField' type='RowField' maxOccurs='unbounded' />" & vbCrLf & _
                            "        </xs:sequence>" & vbCrLf & _
                            "    </xs:complexType>" & vbCrLf & _
                            "    <xs:complexType name='RowField'>" & vbCrLf & _
                            "        <xs:sequence>" & vbCrLf & _
                            "          <xs:element name='key' type='xs:string' />" & vbCrLf & _
                            "          <xs:element name='value' type='xs:string' />" & vbCrLf & _
                            "          <xs:element name='type' type='xs:string' />" & vbCrLf & _
                            "        </xs:sequence>" & vbCrLf & _
                            "    </xs:complexType> " & vbCrLf & _
                            "    <xs:element name='Row' type='mstns:Row'></xs:element>" & vbCrLf & _
                            "</xs:schema>"

        Dim schema As XmlSchema = XmlSchema.Read(New System.IO.StringReader(String.Format(xs, NS)), Nothing)
        xss.XmlResolver = New XmlUrlResolver
        xss.Add(schema)
        Return New XmlQualifiedName("Row", NS)

    End Function

    Public Shared Function BuildArray(ByVal table As DataTable) As DataRowProxy()

        ' The upper bound is Count - 1: three rows give indices 0 to 2, and zero rows give an
        ' empty array.
        Dim rows As DataRowProxy() = New DataRowProxy(table.Rows.Count - 1) {}

        For x As Integer = 0 To table.Rows.Count - 1
            rows(x) = New DataRowProxy(table.Rows(x), table)
        Next

        Return rows

    End Function


End Class
