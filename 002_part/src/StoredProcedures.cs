/*
 * Provides a SQL Server CLR stored procedure that sends a fixed text message to its caller.
 */
using System.Data.SqlClient;
using System.Data.SqlTypes;
using Microsoft.SqlServer.Server;

public class StoredProcedures
{
    [Microsoft.SqlServer.Server.SqlProcedure]
    public static void HelloWorld()
    {
        // Send with a string reaches the client as an informational message, like PRINT, not as a
        // result set.
        SqlContext.Pipe.Send("Hello World");
    }
};
