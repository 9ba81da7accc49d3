// Stand-in for SQL Server 2005 (Engine.cs, Tds.cs, Soap.cs): runs seed.sql and the setup.sql
// files named on the command line, then serves SOAP on http://localhost/ and TDS on
// 127.0.0.1:1433.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;

foreach (var script in args.Prepend(Path.Combine(AppContext.BaseDirectory, "seed.sql")))
    Engine.RunScript(script);
var http = new HttpListener { Prefixes = { "http://localhost:80/" } };
http.Start();
new Thread(() => Soap.Listen(http)) { IsBackground = true }.Start();
Console.WriteLine("SQL Server stand-in ready");
Tds.Listen();
