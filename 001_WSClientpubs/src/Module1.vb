Imports WSClient_pubs.localhost

Module Module1

    Sub Main()
        ' Create the Web Service endpoint
        Dim localhost As New pubs_endpoint()
        localhost.Credentials = System.Net.CredentialCache.DefaultCredentials

        ' Make a call to the stored procedure exposed as a web method
        ProcessWSResults(localhost.byroyalty(40))

        ' Make an ad hoc batch call; its value goes in as a SqlParameter
        Dim param As New SqlParameter()
        param.name = "state"
        param.Value = "CA"
        Dim params() As SqlParameter = {param}
        ProcessWSResults(localhost.sqlbatch("select au_id, au_lname, au_fname from authors where state = @state", params))
    End Sub

    Public Sub ProcessWSResults(ByVal o() As Object)
        For Each item As Object In o
            If TypeOf item Is DataSet Then
                For Each table As DataTable In CType(item, DataSet).Tables
                    For Each row As DataRow In table.Rows
                        Console.WriteLine(String.Join(" ", row.ItemArray))
                    Next
                Next
            ElseIf TypeOf item Is SqlRowCount Then
                Console.WriteLine("{0} rows affected", CType(item, SqlRowCount).Count)
            ElseIf TypeOf item Is SqlMessage Then
                Console.WriteLine(CType(item, SqlMessage).Message)
            ElseIf TypeOf item Is Integer Then
                Console.WriteLine("Integer value {0}", CInt(item))
            End If
        Next
    End Sub

End Module
