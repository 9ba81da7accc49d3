' Implements a SOAP client proxy for an HTTP endpoint with two operations: a batch of SQL command
' text plus parameters, and a byroyalty call that takes a nullable SqlInt32. pubs_endpoint
' inherits SoapHttpClientProtocol. Its synchronous methods call Invoke and unpack the returned
' object array. Its asynchronous methods call InvokeAsync with a cached callback, and that
' callback raises a completed event whose args class holds the same results. The other classes and
' enums are XML-serializable shapes for request parameters and for the items of the result stream.
' A private flag makes defaulted credentials get switched off when the URL moves from a local test
' port to any other address.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace localhost
    
    ''' <summary>
    ''' The XmlInclude attributes register the xml class and SqlParameter arrays with the
    ''' serializer, so these types can be recognised when they appear in the loosely typed object
    ''' arrays exchanged by the calls below.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="pubs_endpointSoap", [Namespace]:="http://tempuri.org"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WSClient_pubs.localhost.xml)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(SqlParameter()))>  _
    Public Class pubs_endpoint
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for sqlbatchAsync; it is created on the first asynchronous call and
        ''' reused for every later one.
        ''' </summary>
        Private sqlbatchOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for s1MsgbyroyaltySoapInAsync; it is created on the first
        ''' asynchronous call and reused afterwards.
        ''' </summary>
        Private s1MsgbyroyaltySoapInOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while UseDefaultCredentials holds the value the constructor chose for a local
        ''' URL; the Url setter reads it to decide whether to turn those defaulted credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The initial endpoint comes from application settings, so changing the target does
            ' not require rebuilding this class.
            Me.Url = Global.WSClient_pubs.Settings.Default.WSClient_pubs_localhost_pubs_endpoint
            ' For a localhost URL on a port from 1024 to 5000, default credentials are switched on
            ' without counting as the caller's choice.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' The shadowing UseDefaultCredentials setter on the line above has just set the
                ' flag to True. Resetting it here marks the credentials as defaulted rather than
                ' chosen, so a later move to a non-local URL can turn them off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other starting URL the current credentials setting is treated as final,
                ' and the Url setter will never change it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that assigning a new address can undo credentials that were only
        ''' defaulted for a local server.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' MyBase.Url is the old address at this point, because the assignment happens
                ' after this check. Example: the instance is built with localhost on port 4000, so
                ' credentials are on and the flag is False. Url is then set to a host on port 80:
                ' all three tests hold, so credentials are turned off. If the caller had set
                ' UseDefaultCredentials themselves, the flag is True and their choice is kept.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so that the shadowing setter does not mark
                    ' the value as explicitly chosen.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment through this property, even of the current value, counts as an
                ' explicit choice and stops the Url setter from changing it later.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event sqlbatchCompleted As sqlbatchCompletedEventHandler
        
        '''<remarks/>
        Public Event s1MsgbyroyaltySoapInCompleted As s1MsgbyroyaltySoapInCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/2004/SOAPsqlbatch", RequestNamespace:="http://schemas.microsoft.com/sqlserver/2004/SOAP", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/2004/SOAP", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function sqlbatch(ByVal BatchCommands As String, <System.Xml.Serialization.XmlArrayAttribute(IsNullable:=true), System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlParameter", IsNullable:=false)> ByRef Parameters() As SqlParameter) As <System.Xml.Serialization.XmlArrayItemAttribute("SqlXml", GetType(System.Xml.XmlNode), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute("SqlResultCode", GetType(Integer), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute("SqlRowSet", GetType(System.Data.DataSet), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlTransaction), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlRowCount), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlMessage), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false)>  _
                    Object()
            ' Invoke serializes the two arguments as the method's attributes describe. results(0)
            ' is the return value. results(1) is the ByRef Parameters array as it came back in the
            ' response. The return items can be XmlNode, Integer result codes, DataSet row sets,
            ' SqlTransaction, SqlRowCount or SqlMessage, according to the XmlArrayItem attributes.
            Dim results() As Object = Me.Invoke("sqlbatch", New Object() {BatchCommands, Parameters})
            ' Replaces the caller's array with the one deserialized from the response, which is
            ' how values of InputOutput parameters reach the caller.
            Parameters = CType(results(1),SqlParameter())
            Return CType(results(0),Object())
        End Function
        
        '''<remarks/>
        Public Overloads Sub sqlbatchAsync(ByVal BatchCommands As String, ByVal Parameters() As SqlParameter)
            ' Convenience overload that passes no user state, so this call cannot be singled out
            ' by CancelAsync with a non-null state.
            Me.sqlbatchAsync(BatchCommands, Parameters, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub sqlbatchAsync(ByVal BatchCommands As String, ByVal Parameters() As SqlParameter, ByVal userState As Object)
            If (Me.sqlbatchOperationCompleted Is Nothing) Then
                Me.sqlbatchOperationCompleted = AddressOf Me.OnsqlbatchOperationCompleted
            End If
            ' Returns at once; the outcome arrives later through OnsqlbatchOperationCompleted,
            ' which receives the InvokeCompletedEventArgs from the base class.
            Me.InvokeAsync("sqlbatch", New Object() {BatchCommands, Parameters}, Me.sqlbatchOperationCompleted, userState)
        End Sub
        
        Private Sub OnsqlbatchOperationCompleted(ByVal arg As Object)
            ' sqlbatchCompletedEvent is the hidden backing field that the language creates for the
            ' event; if no handler is attached, the results are dropped.
            If (Not (Me.sqlbatchCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Failures and cancellation are not thrown here. They travel inside the event args
                ' and are raised only when a handler reads Result or Parameters.
                RaiseEvent sqlbatchCompleted(Me, New sqlbatchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:www-develop-com:invoicesbyroyalty", RequestElementName:="byroyalty", RequestNamespace:="urn:www-develop-com:invoices", ResponseElementName:="byroyaltyResponse", ResponseNamespace:="urn:www-develop-com:invoices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped), System.Web.Services.WebMethodAttribute(MessageName:="s1MsgbyroyaltySoapIn")>  _
        Public Function byroyalty(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal percentage As System.Data.SqlTypes.SqlInt32) As <System.Xml.Serialization.XmlArrayItemAttribute("SqlXml", GetType(System.Xml.XmlNode), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute("SqlResultCode", GetType(Integer), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute("SqlRowSet", GetType(System.Data.DataSet), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlTransaction), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlRowCount), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlMessage), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=false), System.Xml.Serialization.XmlArrayAttribute("byroyaltyResult")>  _
                    Object()
            ' The operation is looked up by the message name given in the WebMethod attribute,
            ' while the element sent on the wire is byroyalty, per the SoapDocumentMethod
            ' attribute. There is no ByRef argument, so only results(0), the returned stream
            ' array, is used.
            Dim results() As Object = Me.Invoke("s1MsgbyroyaltySoapIn", New Object() {percentage})
            Return CType(results(0),Object())
        End Function
        
        '''<remarks/>
        Public Overloads Sub s1MsgbyroyaltySoapInAsync(ByVal percentage As System.Data.SqlTypes.SqlInt32)
            ' Overload that passes no user state to the two-argument form.
            Me.s1MsgbyroyaltySoapInAsync(percentage, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub s1MsgbyroyaltySoapInAsync(ByVal percentage As System.Data.SqlTypes.SqlInt32, ByVal userState As Object)
            ' Creates the delegate once, so repeated calls reuse the same callback instance.
            If (Me.s1MsgbyroyaltySoapInOperationCompleted Is Nothing) Then
                Me.s1MsgbyroyaltySoapInOperationCompleted = AddressOf Me.Ons1MsgbyroyaltySoapInOperationCompleted
            End If
            ' Uses the same message name as the synchronous call; completion is routed to
            ' Ons1MsgbyroyaltySoapInOperationCompleted.
            Me.InvokeAsync("s1MsgbyroyaltySoapIn", New Object() {percentage}, Me.s1MsgbyroyaltySoapInOperationCompleted, userState)
        End Sub
        
        Private Sub Ons1MsgbyroyaltySoapInOperationCompleted(ByVal arg As Object)
            ' Checks the event's backing field; with no subscriber, the completed results are
            ' discarded.
            If (Not (Me.s1MsgbyroyaltySoapInCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Copies results, error, cancel flag and user state into the event args, where
                ' reading Result rethrows any failure.
                RaiseEvent s1MsgbyroyaltySoapInCompleted(Me, New s1MsgbyroyaltySoapInCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' The base class cancels the pending asynchronous call started with this same
            ' userState object; its completed event then reports Cancelled.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only when the host is localhost, compared without regard to case, and the
        ''' port is between 1024 and 5000 inclusive. Example: localhost:5000 gives True,
        ''' localhost:5001 gives False, and localhost:80 gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Nothing or an empty URL counts as non-local and is handled without parsing.
                Return false
            End If
            ' The Uri constructor throws for a relative or malformed string, so such a value makes
            ' the Url setter fail before the base URL is changed.
            Dim wsUri As System.Uri = New System.Uri(url)
            If (((wsUri.Port >= 1024)  _
                        AndAlso (wsUri.Port <= 5000))  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", true) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlParameter")>  _
    Public Class SqlParameter
        
        ''' <summary>
        ''' Holds the parameter's value as a plain object; the serializer writes it according to its
        ''' runtime type.
        ''' </summary>
        Private valueField As Object
        
        Private nameField As String
        
        ''' <summary>
        ''' Each field initializer below matches the DefaultValue attribute on its property. The
        ''' serializer then omits any attribute still equal to its default, so a parameter left as
        ''' NVarChar, Input, length 1 is sent with just its name and value.
        ''' </summary>
        Private sqlDbTypeField As sqlDbTypeEnum = sqlDbTypeEnum.NVarChar
        
        Private directionField As ParameterDirection = ParameterDirection.Input
        
        ''' <summary>
        ''' Default maximum length of 1, paired with the DefaultValue string "1" on maxLength.
        ''' </summary>
        Private maxLengthField As Long = CType(1,Long)
        
        ''' <summary>
        ''' Default precision of 18 and, below, scale of 0, each matching its property's
        ''' DefaultValue.
        ''' </summary>
        Private precisionField As Byte = CType(18,Byte)
        
        Private scaleField As Byte = CType(0,Byte)
        
        ''' <summary>
        ''' The empty string is the default here, so a type name that was never set is left out of
        ''' the XML.
        ''' </summary>
        Private clrTypeNameField As String = ""
        
        ''' <summary>
        ''' None is the flag value 2, not zero, so a new instance holds 2 and combining it with
        ''' other flags with Or keeps that bit.
        ''' </summary>
        Private sqlCompareOptionsField As sqlCompareOptionsList = sqlCompareOptionsList.None
        
        ''' <summary>
        ''' The default is -1 rather than 0, and it matches the DefaultValue(-1) on localeId.
        ''' </summary>
        Private localeIdField As Integer = -1
        
        ''' <summary>
        ''' The two fields that follow default to zero and are omitted from the XML while they stay
        ''' zero.
        ''' </summary>
        Private sqlCollationVersionField As Integer = 0
        
        Private sqlSortIdField As Integer = 0
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Value() As Object
            Get
                ' The element is nullable, so a Value of Nothing is written as an explicit nil
                ' element instead of being left out.
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property name() As String
            Get
                ' Serialized as an attribute rather than as a child element.
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValue(sqlDbTypeEnum.NVarChar)>  _
        Public Property sqlDbType() As sqlDbTypeEnum
            Get
                ' Defaults to NVarChar when the attribute is absent from incoming XML.
                Return Me.sqlDbTypeField
            End Get
            Set
                Me.sqlDbTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValue(ParameterDirection.Input)>  _
        Public Property direction() As ParameterDirection
            Get
                ' Only Input and InputOutput exist. InputOutput lets the response return a changed
                ' value through the ByRef Parameters of sqlbatch.
                Return Me.directionField
            End Get
            Set
                Me.directionField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValue(GetType(Long), "1")>  _
        Public Property maxLength() As Long
            Get
                ' Stored as Long, so lengths beyond the Integer range can be represented.
                Return Me.maxLengthField
            End Get
            Set
                Me.maxLengthField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValue(GetType(Byte), "18")>  _
        Public Property precision() As Byte
            Get
                ' Byte type limits precision to 0 through 255.
                Return Me.precisionField
            End Get
            Set
                Me.precisionField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValue(GetType(Byte), "0")>  _
        Public Property scale() As Byte
            Get
                ' Byte type limits scale to 0 through 255.
                Return Me.scaleField
            End Get
            Set
                Me.scaleField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValue("")>  _
        Public Property clrTypeName() As String
            Get
                ' Serialized as an attribute only when it differs from the empty string.
                Return Me.clrTypeNameField
            End Get
            Set
                Me.clrTypeNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValue(sqlCompareOptionsList.None)>  _
        Public Property sqlCompareOptions() As sqlCompareOptionsList
            Get
                ' Flags enum, so several options can be combined with Or and are written as a
                ' space-separated list.
                Return Me.sqlCompareOptionsField
            End Get
            Set
                Me.sqlCompareOptionsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValue(- 1)>  _
        Public Property localeId() As Integer
            Get
                ' Omitted from the XML while it equals -1.
                Return Me.localeIdField
            End Get
            Set
                Me.localeIdField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValue(0)>  _
        Public Property sqlCollationVersion() As Integer
            Get
                ' Omitted while zero.
                Return Me.sqlCollationVersionField
            End Get
            Set
                Me.sqlCollationVersionField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValue(0)>  _
        Public Property sqlSortId() As Integer
            Get
                ' Omitted while zero.
                Return Me.sqlSortIdField
            End Get
            Set
                Me.sqlSortIdField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/sqltypes")>  _
    Public Class xml
        
        ''' <summary>
        ''' Holds the raw content of an xml-typed value as nodes, left unparsed into any typed
        ''' structure.
        ''' </summary>
        Private anyField() As System.Xml.XmlNode
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute(), System.Xml.Serialization.XmlTextAttribute()>  _
        Public Property Any() As System.Xml.XmlNode()
            Get
                ' Together, XmlAnyElement and XmlText collect both the child elements and the text
                ' of the element into this one array.
                Return Me.anyField
            End Get
            Set
                Me.anyField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlTransaction")>  _
    Public Class SqlTransaction
        
        ''' <summary>
        ''' Transaction descriptor bytes; they are carried as base64 text in the XML and kept opaque
        ''' here.
        ''' </summary>
        Private descriptorField() As Byte
        
        ''' <summary>
        ''' Which transaction event the descriptor belongs to, taken from SqlTransactionType.
        ''' </summary>
        Private typeField As SqlTransactionType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property Descriptor() As Byte()
            Get
                Return Me.descriptorField
            End Get
            Set
                Me.descriptorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Type() As SqlTransactionType
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlRowCount")>  _
    Public Class SqlRowCount
        
        ''' <summary>
        ''' Affected-row count item from a result stream; Long allows counts above the Integer
        ''' range.
        ''' </summary>
        Private countField As Long
        
        '''<remarks/>
        Public Property Count() As Long
            Get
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
        ''' The fields of a message item returned in a result stream, filled by the serializer from
        ''' matching element names.
        ''' </summary>
        Private classField As Integer
        
        Private lineNumberField As Integer
        
        ''' <summary>
        ''' The message text; the other fields describe its severity class, origin and position.
        ''' </summary>
        Private messageField As String
        
        Private numberField As Integer
        
        Private procedureField As String
        
        Private serverField As String
        
        Private sourceField As String
        
        Private stateField As Integer
        
        '''<remarks/>
        Public Property [Class]() As Integer
            Get
                Return Me.classField
            End Get
            Set
                Me.classField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LineNumber() As Integer
            Get
                Return Me.lineNumberField
            End Get
            Set
                Me.lineNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Number() As Integer
            Get
                Return Me.numberField
            End Get
            Set
                Me.numberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Procedure() As String
            Get
                Return Me.procedureField
            End Get
            Set
                Me.procedureField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Server() As String
            Get
                Return Me.serverField
            End Get
            Set
                Me.serverField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Source() As String
            Get
                Return Me.sourceField
            End Get
            Set
                Me.sourceField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property State() As Integer
            Get
                Return Me.stateField
            End Get
            Set
                Me.stateField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    Public Delegate Sub sqlbatchCompletedEventHandler(ByVal sender As Object, ByVal e As sqlbatchCompletedEventArgs)
    
    '''<remarks/>
    Public Class sqlbatchCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw result array from the completed call; it is read only through the checked properties
        ''' below.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Exception, cancel flag and user state go to AsyncCompletedEventArgs, which uses them
            ' in RaiseExceptionIfNecessary.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object()
            Get
                ' Throws if the call failed or was cancelled, so a handler must check Error or
                ' Cancelled before reading this, or catch the exception.
                Me.RaiseExceptionIfNecessary
                ' Index 0 holds the returned stream array, as in the synchronous sqlbatch.
                Return CType(Me.results(0),Object())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property Parameters() As SqlParameter()
            Get
                Me.RaiseExceptionIfNecessary
                ' Index 1 holds the parameter array sent back by the response, carrying any
                ' InputOutput values.
                Return CType(Me.results(1),SqlParameter())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    Public Class s1MsgbyroyaltySoapInCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw result array from the completed byroyalty call.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Kept as given; the cast happens only when Result is read.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object()
            Get
                ' Rethrows a stored failure or signals cancellation before any result is read.
                Me.RaiseExceptionIfNecessary
                ' Only index 0 exists in use here, because byroyalty has no ByRef arguments.
                Return CType(Me.results(0),Object())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    Public Delegate Sub s1MsgbyroyaltySoapInCompletedEventHandler(ByVal sender As Object, ByVal e As s1MsgbyroyaltySoapInCompletedEventArgs)
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlParameter")>  _
    Public Enum ParameterDirection
        
        '''<remarks/>
        Input
        
        '''<remarks/>
        InputOutput
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlTransaction")>  _
    Public Enum SqlTransactionType
        
        '''<remarks/>
        Begin
        
        '''<remarks/>
        Commit
        
        '''<remarks/>
        Rollback
        
        '''<remarks/>
        EnlistDTC
        
        '''<remarks/>
        Defect
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/sqltypes"),  _
     System.FlagsAttribute()>  _
    Public Enum sqlCompareOptionsList
        
        '''<remarks/>
        [Default] = 1
        
        '''<remarks/>
        None = 2
        
        '''<remarks/>
        IgnoreCase = 4
        
        '''<remarks/>
        IgnoreNonSpace = 8
        
        '''<remarks/>
        IgnoreKanaType = 16
        
        '''<remarks/>
        IgnoreWidth = 32
        
        '''<remarks/>
        BinarySort = 64
        
        '''<remarks/>
        BinarySort2 = 128
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/sqltypes")>  _
    Public Enum sqlDbTypeEnum
        
        '''<remarks/>
        BigInt
        
        '''<remarks/>
        Binary
        
        '''<remarks/>
        Bit
        
        '''<remarks/>
        [Char]
        
        '''<remarks/>
        DateTime
        
        '''<remarks/>
        [Decimal]
        
        '''<remarks/>
        Float
        
        '''<remarks/>
        Image
        
        '''<remarks/>
        Int
        
        '''<remarks/>
        Money
        
        '''<remarks/>
        NChar
        
        '''<remarks/>
        NText
        
        '''<remarks/>
        NVarChar
        
        '''<remarks/>
        Real
        
        '''<remarks/>
        SmallDateTime
        
        '''<remarks/>
        SmallInt
        
        '''<remarks/>
        SmallMoney
        
        '''<remarks/>
        Sql_Variant
        
        '''<remarks/>
        Text
        
        '''<remarks/>
        Timestamp
        
        '''<remarks/>
        TinyInt
        
        '''<remarks/>
        Udt
        
        '''<remarks/>
        UniqueIdentifier
        
        '''<remarks/>
        UtcDateTime
        
        '''<remarks/>
        VarBinary
        
        '''<remarks/>
        VarChar
        
        '''<remarks/>
        Xml
    End Enum
    
End Namespace
