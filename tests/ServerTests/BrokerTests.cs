// Jobs 006 and 008 against the running SQL Server stand-in (stubs/start.sh).
using System;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using Xunit;

/// <summary>
/// Runs the NotificationRequest and SqlDependencyNew programs under mono against the SQL Server
/// that the tests connect to, and checks each program's output and exit, and the server's state
/// afterwards.
/// </summary>
public class BrokerTests
{
    /// <summary>
    /// Starts the program under mono from a path five directories above the test output folder,
    /// with standard output redirected so that a test can read the program's lines in order; the
    /// caller disposes the returned Process.
    /// </summary>
    static Process Mono(string program) => Process.Start(new ProcessStartInfo("mono",
        Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../..", program))) { RedirectStandardOutput = true });

    static object Scalar(string sql, object value = null)
    {
        using var connection = new SqlConnection("Server=localhost;User ID=sa;Password=x;Encrypt=false");
        connection.Open();
        var command = new SqlCommand(sql, connection);
        command.Parameters.AddWithValue("@value", value ?? DBNull.Value);
        return command.ExecuteScalar();
    }

    [Fact]
    public void NotificationRequestWakesOnceJob2Changes()
    {
        using var program = Mono("008_NotificationRequest/src/bin/Debug/net48/NotificationRequest.exe");
        // These first two lines show that the program has run its query and is now waiting for a
        // notification.
        Assert.Equal("2", program.StandardOutput.ReadLine());
        Assert.Equal("after execute reader", program.StandardOutput.ReadLine());
        // An update to job 3 must leave the program running: it is still alive one second later.
        Scalar("update dbo.newjobs set job_desc = @value where job_id = 3", Guid.NewGuid().ToString());
        Assert.False(program.WaitForExit(1000));
        // Only the update to job 2 lets the program finish, and it gets up to ten seconds to do
        // so.
        Scalar("update dbo.newjobs set job_desc = @value where job_id = 2", Guid.NewGuid().ToString());
        Assert.True(program.WaitForExit(10000));
        Assert.Equal("System.String", program.StandardOutput.ReadLine());
        // The message is a GUID: 36 characters of hex digits and dashes.
        Assert.Matches("^<qn:QueryNotification .*info=\"update\".*<qn:Message>[0-9a-f-]{36}</qn:Message>", program.StandardOutput.ReadLine());
    }

    [Fact]
    public void SqlDependencyStartEndsAndLeavesItsQueueOnTheServer()
    {
        const string queues = "select count(*) from sys.service_queues where name like 'SqlQueryNotificationService-%'";
        long before;
        bool ended;
        int exitCode = 0, runs = 0;
        do
        {
            // Mono 6.8, as it ends a program whose socket read is still outstanding after Main has
            // returned, at times dies of a signal (exit code 134 or 139) or waits for the read: such a
            // run is made again, up to three times.
            before = (long)Scalar(queues);
            using var program = Mono("006_SqlDependencyNew/src/bin/Debug/net48/SqlDependencyNew.exe");
            ended = program.WaitForExit(30000);
            // A run still going after 30 seconds is killed and counted as not ended, which sends
            // it round the loop again.
            if (ended) exitCode = program.ExitCode;
            else program.Kill();
        } while ((!ended || exitCode > 128) && ++runs < 3);
        Assert.True(ended);
        Assert.Equal(0, exitCode);
        // A run that ends normally must leave exactly one more notification queue on the server.
        Assert.Equal(before + 1, (long)Scalar(queues));
    }

    [Fact]
    public void AFailingStatementComesBackAsAnErrorAndTheServerGoesOn()
    {
        Assert.Throws<SqlException>(() => Scalar("select * from nosuchtable"));
        // After the error, a new connection still works and broker is still enabled for the
        // database.
        Assert.Equal(true, Scalar("select is_broker_enabled from sys.databases where database_id = db_id()"));
    }
}
