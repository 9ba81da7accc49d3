/*
 * Starts the SQL Server query-notification listener for the local adventureworks database.
 */
using System.Data.SqlClient;
using System.Data.SqlTypes;

namespace SqlDependencyNew
{
    class Program
    {
        static void Main(string[] args)
        {
            // Authenticates with the current Windows account (sspi).
            System.Data.SqlClient.SqlDependency.Start(@"server=.;integrated security=sspi;database=adventureworks");
        }
    }
}
