/*
 * SQL Server CLR stored procedure whose return value is the sum of three integers.
 */
using System.Data.SqlClient;
using System.Data.SqlTypes;
using Microsoft.SqlServer.Server;

public class StoredProcedures
{
    [SqlProcedure]
    public static SqlInt32 DefaultParms(SqlInt32 p1, SqlInt32 p2, SqlInt32 p3)
    {
        // A Null argument makes the sum Null; overflow throws OverflowException.
        return p1 + p2 + p3;
    }
}
