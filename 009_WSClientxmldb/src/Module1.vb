' Sends a fixed sample invoice to an XML database web service twice and prints what comes back.
' The first call uses insert_invoice and the second uses insert_invoice_resultset. Each call
' parses the shared invoice string into a fresh XmlDocument and wraps it in the generated
' invoicedoc parameter. Each call also creates a new endpoint that carries the current user's
' default credentials. Both calls pass the returned object array to ProcessWSResults, which prints
' each item according to its runtime type.
Imports WSClient_xmldb.localhost
Imports System.Data.SqlTypes
Imports System.IO
Imports System.Xml

Module Module1
    ''' <summary>
    ''' Module-level invoice with one line item, read by both insert methods; ProcessWSResults
    ''' declares a local s that hides it.
    ''' </summary>
    Dim s As String = _
        "<inv:Invoice xmlns:inv='urn:www-example-com:invoices' >" & _
        "<inv:InvoiceID>1000</inv:InvoiceID>" & _
        "<inv:CustomerName>Jane Smith</inv:CustomerName>" & _
        "<inv:LineItems>" & _
            "<inv:LineItem>" & _
                "<inv:Sku>134</inv:Sku>" & _
                "<inv:Description>Striped Socks</inv:Description>" & _
                "<inv:Price>9.95</inv:Price>" & _
            "</inv:LineItem>" & _
        "</inv:LineItems>" & _
    "</inv:Invoice>"

    Sub Main()
        DoInsertInvoice()
        DoInsertInvoiceResultset()
    End Sub

    Public Sub DoInsertInvoice()

        Dim sr As New StringReader(s)
        Dim xd As New XmlDocument()
        xd.Load(sr)

        ' Define anyParamArray
        Dim anyParamArray(1) As XmlNode
        ' An upper bound of 1 gives slots 0 and 1; only slot 0 is filled, with the document node
        ' itself.
        anyParamArray(0) = xd

        Dim identParam As SqlInt32 = 0

        ' Create the parameter
        Dim xml As New insert_invoiceTypeinvoicedoc()
        xml.Any = anyParamArray

        ' Create the Web Service endpoint
        Dim localhost As New wsxmldb_endpoint()
        ' DefaultCredentials passes the identity of the account running the process, for endpoints
        ' that use Windows authentication.
        localhost.Credentials = System.Net.CredentialCache.DefaultCredentials

        ' Make a call to the XMLDB Web Service
        Dim resultsArray() As Object = localhost.insert_invoice(xml, identParam)
        If Not (resultsArray Is Nothing) Then
            ProcessWSResults(resultsArray)
        End If

        ' Prints the invoice node as it sits in the parameter object after the call returns.
        If (xml.Any.Length > 0) Then
            Console.WriteLine(xml.Any(0).OuterXml)
        End If

        Console.WriteLine(identParam)

    End Sub

    Public Sub DoInsertInvoiceResultset()
        Dim sr As New StringReader(s)
        Dim xd As New XmlDocument()
        xd.Load(sr)

        ' Define anyParamArray
        Dim anyParamArray(1) As XmlNode
        anyParamArray(0) = xd

        ' Create the parameter
        Dim xml As New insert_invoiceTypeinvoicedoc()
        xml.Any = anyParamArray

        ' Create the Web Service endpoint
        Dim localhost As New wsxmldb_endpoint()
        localhost.Credentials = System.Net.CredentialCache.DefaultCredentials

        ' Only this call is guarded, so an exception here is printed with its type and Main ends
        ' normally; an exception in DoInsertInvoice propagates out of Main.
        Try
            ' Make a call to the XMLDB Web Service
            Dim resultsArray() As Object = localhost.insert_invoice_resultset(xml)
            If Not (resultsArray Is Nothing) Then
                ProcessWSResults(resultsArray)
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message())
            Console.WriteLine(ex.GetType().ToString())
        End Try

    End Sub

    Public Sub ProcessWSResults(ByVal o() As Object)
        Try
            Dim i As Integer
            Dim t As Type
            Dim s As String

            ' An empty array prints nothing; a Nothing element makes GetType throw, and the catch
            ' below then ends the loop, skipping every later item.
            For i = 0 To o.Length - 1 Step 1
                t = o(i).GetType()
                s = t.ToString()

                ' Matching uses the exact full type name, so a derived type falls to Case Else;
                ' for example, an XmlDocument prints as unknown.
                Select Case s
                    Case "WSClient_xmldb.localhost.SqlMessage"
                        Console.WriteLine(CType(o(i), WSClient_xmldb.localhost.SqlMessage).Message)
                    Case "WSClient_xmldb.localhost.SqlRowCount"
                        Console.WriteLine("{0} rows affected", CType(o(i), WSClient_xmldb.localhost.SqlRowCount).Count)
                    Case "System.Data.DataSet"

                        Dim ds As DataSet = CType(o(i), DataSet)
                        Console.WriteLine("DataSet contains {0} tables", ds.Tables.Count)
                        ' A DataSet with zero tables prints only the count line above.
                        If (ds.Tables.Count > 0) Then
                            ' Loop over all the tables returned in the DataSet and display the number of rows
                            Dim int As Integer
                            For int = 0 To ds.Tables.Count - 1 Step 1
                                Console.WriteLine("Table {0} contains {1} rows", int, ds.Tables(int).Rows.Count)
                            Next
                        End If

                    Case "System.Int32"
                        Console.WriteLine("Integer value {0}", CInt(o(i)))
                    Case "System.Xml.XmlElement"
                        Dim element As XmlElement = CType(o(i), XmlElement)
                        Console.WriteLine("XmlElement value {0}", element.OuterXml)
                    Case Else
                        Console.WriteLine("unknown or unexpected type")
                        Console.WriteLine("type = {0}", t.ToString())
                End Select
            Next
        Catch ex As Exception
            Console.WriteLine(ex.Message())
        End Try
    End Sub


End Module
