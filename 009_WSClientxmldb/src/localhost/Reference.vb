Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace localhost
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsxmldb_endpointSoap", [Namespace]:="http://tempuri.org")>  _
    Public Class wsxmldb_endpoint
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        Public Sub New()
            ' MyBase.New sets up the SOAP client before the endpoint address is assigned. The
            ' address comes from the WSClient_xmldb application settings, so pointing the client
            ' at another server means changing that setting rather than this class.
            MyBase.New
            Me.Url = Global.WSClient_xmldb.Settings.Default.WSClient_xmldb_localhost_wsxmldb_endpoint
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:www-example-com:xmldbinsert_invoice", RequestNamespace:="urn:www-example-com:xmldb", ResponseNamespace:="urn:www-example-com:xmldb", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function insert_invoice(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal invoicedoc As insert_invoiceTypeinvoicedoc, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef ident As System.Data.SqlTypes.SqlInt32) As <System.Xml.Serialization.XmlArrayItemAttribute("SqlXml", GetType(System.Xml.XmlNode), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute("SqlResultCode", GetType(Integer), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute("SqlRowSet", GetType(System.Data.DataSet), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlRowCount), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlMessage), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false)>  _
                    Object()
            ' Results hold the return value first, then the ByRef ident, which carries the new
            ' identity back.
            Dim results() As Object = Me.Invoke("insert_invoice", New Object() {invoicedoc, ident})
            ' Without this assignment the caller's ident would keep whatever value it passed in.
            ' Copying results(1) back through the ByRef parameter is the only way the new identity
            ' reaches the caller.
            ident = CType(results(1),System.Data.SqlTypes.SqlInt32)
            ' The returned array can mix element types. The XmlArrayItem attributes above map each
            ' element to an XmlNode (SqlXml), an Integer (SqlResultCode), a DataSet (SqlRowSet), a
            ' SqlRowCount or a SqlMessage. Callers must therefore test each item's type, as
            ' ProcessWSResults in Module1 does.
            Return CType(results(0),Object())
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:www-example-com:xmldbinsert_invoice_resultset", RequestNamespace:="urn:www-example-com:xmldb", ResponseNamespace:="urn:www-example-com:xmldb", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function insert_invoice_resultset(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal invoicedoc As insert_invoiceTypeinvoicedoc) As <System.Xml.Serialization.XmlArrayItemAttribute("SqlXml", GetType(System.Xml.XmlNode), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute("SqlResultCode", GetType(Integer), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute("SqlRowSet", GetType(System.Data.DataSet), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlRowCount), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlMessage), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false)>  _
                    Object()
            ' Only the invoice document is sent, and there is no ByRef parameter. The response
            ' therefore has a single part, and index 0 is the whole result array.
            Dim results() As Object = Me.Invoke("insert_invoice_resultset", New Object() {invoicedoc})
            ' The result array allows the same five element types as insert_invoice. Code that
            ' already handles insert_invoice's results can consume this one too.
            Return CType(results(0),Object())
        End Function
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="urn:www-example-com:xmldb")>  _
    Public Class insert_invoiceTypeinvoicedoc
        
        ''' <summary>
        ''' Holds the invoice's child elements as raw XML nodes. Because Any carries XmlAnyElement,
        ''' the serializer writes each node unchanged inside invoicedoc instead of mapping it to
        ''' typed fields. Callers must build the invoice XML themselves, in the namespaces the
        ''' server expects.
        ''' </summary>
        Private anyField() As System.Xml.XmlNode
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute()>  _
        Public Property Any() As System.Xml.XmlNode()
            Get
                ' Hands back the stored array itself, not a copy, so changes made through it
                ' change this document.
                Return Me.anyField
            End Get
            Set
                ' Stores the caller's array as given. Nodes added to that array later are still
                ' sent with the request.
                Me.anyField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlRowCount")>  _
    Public Class SqlRowCount
        
        ''' <summary>
        ''' Holds the number of rows one statement affected, as read from a SqlRowCount element in
        ''' the result stream. Module1 prints it as "{0} rows affected", which is the first line the
        ''' invoice test expects.
        ''' </summary>
        Private countField As Long
        
        '''<remarks/>
        Public Property Count() As Long
            Get
                ' Returns the count exactly as it was deserialized.
                Return Me.countField
            End Get
            Set
                Me.countField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlMessage")>  _
    Public Class SqlMessage
        
        ''' <summary>
        ''' Holds text sent back by the server. When a statement fails, the failure comes back in
        ''' this message rather than as an exception; the sqlbatch test expects a query on a missing
        ''' table to return a message that names the table.
        ''' </summary>
        Private messageField As String
        
        '''<remarks/>
        Public Property Message() As String
            Get
                ' Returns the message text unchanged, so callers can print it or search it.
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
            End Set
        End Property
    End Class
End Namespace
