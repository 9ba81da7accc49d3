Imports System.IO
Imports System.Threading
Imports WSClient_pubs.localhost
Imports Xunit

' Jobs 001, 003 and 009 against the running SQL Server stand-in (stubs/start.sh).
Public Class ClientTests

    ''' <summary>
    ''' Sends console output to a StringWriter while action runs, then returns what was written.
    ''' Carriage returns are removed so the tests can split on line feeds alone. For example, "a"
    ''' &amp; vbCr &amp; vbLf &amp; "b" becomes "a" &amp; vbLf &amp; "b".
    ''' </summary>
    Private Shared Function Capture(ByVal action As Action) As String
        Dim saved As TextWriter = Console.Out
        Dim output As New StringWriter()
        Console.SetOut(output)
        Try
            action()
        Finally
            ' Runs in Finally so the original writer comes back even when action throws. Otherwise
            ' later tests would keep writing into a discarded StringWriter.
            Console.SetOut(saved)
        End Try
        Return output.ToString().Replace(vbCr, "")
    End Function

    <Fact>
    Public Sub AsyncPrintsDotsWhileTheBatchWaitsThenEachContactTypeID()
        ' Runs Async.exe as its own process from the test's base directory, with standard input
        ' and output redirected.
        Dim start As New ProcessStartInfo("mono", "Async.exe") With {.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using program As Process = Process.Start(start)
            ' Closing standard input right away means any read for a key press gets end of input
            ' instead of blocking the test.
            program.StandardInput.Close()
            ' Expects "After BeginExecute", then at least one dot on the same line, then the IDs 1
            ' to 5 on their own lines.
            Assert.Matches("^After BeginExecute\n\.+1\n2\n3\n4\n5\n", program.StandardOutput.ReadToEnd().Replace(vbCr, ""))
        End Using
    End Sub

    <Fact>
    Public Sub ByroyaltyReturnsTheAuthorsWithThatRoyaltyShare()
        Dim results() As Object = New pubs_endpoint().byroyalty(40)
        Dim ds As DataSet = Assert.IsType(Of DataSet)(results(0))
        Assert.Equal({"213-46-8915", "672-71-3249"}, ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
        ' The second result item is the Integer result code, and it must equal 0.
        Assert.Equal(0, results(1))
    End Sub

    <Fact>
    Public Sub SqlbatchAsyncRaisesCompletedWithTheRowsOfItsSelect()
        Dim endpoint As New pubs_endpoint()
        ' The Completed handler runs on another thread. This event blocks the test until that
        ' handler has stored the result.
        Dim completed As New ManualResetEvent(False)
        Dim results() As Object = Nothing
        AddHandler endpoint.sqlbatchCompleted, Sub(sender, e)
                                                   results = e.Result
                                                   completed.Set()
                                               End Sub
        Dim param As New SqlParameter() With {.name = "state", .Value = "KS"}
        endpoint.sqlbatchAsync("select au_lname from authors where state = @state", {param})
        ' WaitOne returns False after 10000 ms, so a lost callback fails the test instead of
        ' hanging it.
        Assert.True(completed.WaitOne(10000))
        Assert.Equal("Smith", Assert.IsType(Of DataSet)(results(0)).Tables(0).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub SqlbatchWithAnErrorReturnsASqlMessage()
        ' A batch without parameters. The server error must come back as a SqlMessage item, not as
        ' a thrown exception.
        Dim params() As SqlParameter = Nothing
        Dim results() As Object = New pubs_endpoint().sqlbatch("select * from nosuchtable", params)
        Assert.Contains("nosuchtable", Assert.IsType(Of SqlMessage)(results(0)).Message)
    End Sub

    <Fact>
    Public Sub InsertInvoicePrintsTheInvoiceAndEachNewIdentity()
        Dim first() As String = Capture(AddressOf WSClient_xmldb.Module1.DoInsertInvoice).Split(vbLf(0))
        Dim second() As String = Capture(AddressOf WSClient_xmldb.Module1.DoInsertInvoice).Split(vbLf(0))
        Assert.Equal("1 rows affected", first(0))
        Assert.StartsWith("<inv:Invoice", first(2))
        Assert.Equal(CInt(first(3)) + 1, CInt(second(3)))
        Assert.Contains("DataSet contains 1 tables" & vbLf & "Table 0 contains 1 rows", Capture(AddressOf WSClient_xmldb.Module1.DoInsertInvoiceResultset))
    End Sub

    <Fact>
    Public Sub ProcessWSResultsReportsAnItemOfAnotherType()
        ' An item of an unhandled type prints a notice, then the type's full name.
        Assert.Equal("unknown or unexpected type" & vbLf & "type = System.String" & vbLf,
                     Capture(Sub() WSClient_xmldb.Module1.ProcessWSResults(New Object() {"text"})))
    End Sub

End Class
