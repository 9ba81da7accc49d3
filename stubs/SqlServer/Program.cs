// Stand-in for SQL Server 2005 (Engine.cs, Tds.cs, Soap.cs): runs seed.sql and the setup.sql
// files named on the command line, then serves TDS on 127.0.0.1:1433 and SOAP on
// http://localhost/.
using System;
using System.IO;
using System.Linq;
using System.Threading;

foreach (var script in args.Prepend(Path.Combine(AppContext.BaseDirectory, "seed.sql")))
    Engine.RunScript(script);
new Thread(Soap.Listen) { IsBackground = true }.Start();
Console.WriteLine("SQL Server stand-in ready");
Tds.Listen();
