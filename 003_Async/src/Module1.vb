' Starts a query without blocking, prints dots while polling until it finishes, then collects the
' reader and prints each row's first column.
Imports System.Threading.Thread
Imports System.Data.SqlClient
Module Module1
    Sub Main()
        ' No async=true: Mono's SqlClient refuses the keyword, and BeginExecuteReader works without it.
        Dim con As New SqlConnection("server=.;integrated security=sspi;database=AdventureWorks")
        ' The trailing two-second delay keeps the command running long enough for the polling loop
        ' to show progress.
        Dim cmd As New SqlCommand("select * from person.ContactType;waitfor delay '00:00:02'", con)
        Try
            con.Open()
            Dim asyncResult = cmd.BeginExecuteReader
            Console.WriteLine("After BeginExecute")
            While Not asyncResult.IsCompleted
                Console.Write(".")
                ' Polling every 250 ms gives about eight dots across the delay.
                Sleep(250)
            End While
            ' Query errors surface here and go to the Catch block.
            Dim rdr = cmd.EndExecuteReader(asyncResult)
            While rdr.Read
                Console.WriteLine(rdr(0))
            End While
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Console.WriteLine(ex.StackTrace)
        Finally
            con.Dispose()
            cmd.Dispose()
        End Try
        Console.ReadLine()
    End Sub

End Module
