// Stand-in for the in-process API that SQL Server gives CLR code (Microsoft.SqlServer.Server):
// only the members that the parts call. The host program (Program.cs) sets the pipe.
using System;
using System.IO;

namespace Microsoft.SqlServer.Server
{
    public static class SqlContext
    {
        public static SqlPipe Pipe { get; internal set; }
    }

    public sealed class SqlPipe
    {
        readonly TextWriter output;

        internal SqlPipe(TextWriter output) { this.output = output; }

        public void Send(string message) { output.WriteLine(message); }
    }

    [AttributeUsage(AttributeTargets.Method)]
    public sealed class SqlProcedureAttribute : Attribute
    {
        public string Name { get; set; }
    }
}
