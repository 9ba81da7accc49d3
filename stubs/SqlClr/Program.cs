// Stand-in for SQL Server's part in running CLR routines, and no more: loads a routine's
// assembly, calls the routine with the arguments given, as the engine does (a table-valued
// function: its init method, then FillRow for each element), and prints what the pipe sent,
// the return value, or the rows.
using System;
using System.Collections;
using System.Data.SqlTypes;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.SqlServer.Server;

public static class Program
{
    public static int Main(string[] args) => Run(args, Console.Out);

    public static int Run(string[] args, TextWriter output)
    {
        if (args.Length < 2)
        {
            output.WriteLine("usage: SqlClr <assembly.dll> <routine> [args...]");
            return 2;
        }
        try
        {
            var assembly = Assembly.LoadFrom(Path.GetFullPath(args[0]));
            // The routine is the first public static method named like the argument, by
            // SqlFunction Name or method name, optionally after its class name; SQL Server binds
            // each routine by EXTERNAL NAME in CREATE PROCEDURE or CREATE FUNCTION instead.
            var method = assembly.GetTypes()
                .SelectMany(t => t.GetMethods(BindingFlags.Public | BindingFlags.Static))
                .FirstOrDefault(m => RoutineName(m) == args[1] || m.DeclaringType.Name + "." + RoutineName(m) == args[1]);
            if (method == null)
            {
                output.WriteLine("Could not find routine '{0}' in {1}.", args[1], args[0]);
                return 1;
            }
            var parameters = method.GetParameters();
            if (parameters.Length != args.Length - 2)
            {
                output.WriteLine("{0} takes {1} arguments.", args[1], parameters.Length);
                return 1;
            }
            var values = parameters.Select((p, i) => Convert(args[i + 2], p.ParameterType)).ToArray();
            SqlContext.Pipe = new SqlPipe(output);
            var result = method.Invoke(null, values);
            var function = method.GetCustomAttribute<SqlFunctionAttribute>();
            if (function?.FillRowMethodName != null)
                WriteRows((IEnumerable)result, method.DeclaringType.GetMethod(function.FillRowMethodName), function.TableDefinition, output);
            else if (method.ReturnType != typeof(void))
                output.WriteLine(result);
            return 0;
        }
        catch (Exception e)
        {
            // Only the inner exception is printed; SQL Server reports a failing CLR routine as
            // error 6522 wrapping it.
            if (e is TargetInvocationException) e = e.InnerException;
            output.WriteLine("{0}: {1}", e.GetType().Name, e.Message);
            return 1;
        }
    }

    static string RoutineName(MethodInfo method) =>
        method.GetCustomAttribute<SqlFunctionAttribute>()?.Name ?? method.Name;

    static object Convert(string text, Type type)
    {
        if (!typeof(INullable).IsAssignableFrom(type))
            return System.Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
        if (string.Equals(text, "NULL", StringComparison.OrdinalIgnoreCase))
            return type.GetField("Null").GetValue(null);
        return type.GetMethod("Parse", new[] { typeof(string) }).Invoke(null, new object[] { text });
    }

    static void WriteRows(IEnumerable rows, MethodInfo fillRow, string tableDefinition, TextWriter output)
    {
        output.WriteLine(string.Join("\t", tableDefinition.Split(',').Select(c => c.Trim().Split(' ')[0])));
        foreach (var row in rows)
        {
            var columns = new object[fillRow.GetParameters().Length];
            columns[0] = row;
            fillRow.Invoke(null, columns);
            output.WriteLine(string.Join("\t", columns.Skip(1)));
        }
    }
}
