// Stand-in for SQL Server's native SOAP endpoints on http://localhost/ (any path): `sqlbatch`
// runs a batch with its SqlParameter values bound by name; any other web method runs the stored
// procedure of that name with the request's child elements as its arguments. The reply holds,
// as the proxies declare them, a SqlRowSet (a DataSet) for each result set, a SqlRowCount for
// each statement that counts rows, a SqlMessage for an error, a SqlResultCode and the OUTPUT
// values (for sqlbatch, the Parameters).
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;
using System.Xml.Serialization;

static class Soap
{
    const string Envelope = "http://schemas.xmlsoap.org/soap/envelope/", Types = "http://schemas.microsoft.com/sqlserver/2004/SOAP/types/";
    static readonly Dictionary<string, Type> ClrTypes = new Dictionary<string, Type>
    {
        ["int"] = typeof(int), ["bigint"] = typeof(long), ["bit"] = typeof(bool), ["float"] = typeof(double),
        ["uniqueidentifier"] = typeof(Guid), ["varbinary"] = typeof(byte[]), ["nvarchar"] = typeof(string),
    };

    public static void Listen(HttpListener listener)
    {
        while (true)
        {
            var context = listener.GetContext();
            ThreadPool.QueueUserWorkItem(_ => Serve(context));
        }
    }

    static void Serve(HttpListenerContext context)
    {
        var request = new XmlDocument();
        request.Load(context.Request.InputStream);
        var call = (XmlElement)request.GetElementsByTagName("Body", Envelope)[0].SelectSingleNode("*");
        var results = new List<Result>();
        var args = new Vars();
        var outputs = new List<string>();
        var parameters = Child(call, "Parameters");
        Exception error = null;
        Console.WriteLine("SOAP " + call.LocalName);
        try
        {
            if (call.LocalName == "sqlbatch")
            {
                // Each value is bound as text or markup, whatever sqlDbType the SqlParameter
                // declares.
                foreach (XmlElement p in parameters?.ChildNodes.OfType<XmlElement>() ?? Enumerable.Empty<XmlElement>())
                    args["@" + p.GetAttribute("name").TrimStart('@')] = Value(Child(p, "Value"));
                Engine.Execute(Child(call, "BatchCommands").InnerText, args, results);
            }
            else
            {
                foreach (var arg in call.ChildNodes.OfType<XmlElement>())
                    args["@" + arg.LocalName] = Value(arg);
                outputs = Engine.Call(call.LocalName, args, results);
            }
        }
        catch (Exception e)
        {
            error = e;
        }
        var reply = new StringBuilder();
        using (var w = XmlWriter.Create(reply))
        {
            w.WriteStartElement("soap", "Envelope", Envelope);
            w.WriteAttributeString("xmlns", "xsi", null, "http://www.w3.org/2001/XMLSchema-instance");
            w.WriteAttributeString("xmlns", "xsd", null, "http://www.w3.org/2001/XMLSchema");
            w.WriteStartElement("soap", "Body", Envelope);
            w.WriteStartElement(call.LocalName + "Response", call.NamespaceURI);
            w.WriteStartElement(call.LocalName + "Result", call.NamespaceURI);
            foreach (var r in results.Where(r => r.Columns != null || r.Count >= 0))
            {
                w.WriteStartElement(r.Columns != null ? "SqlRowSet" : "SqlRowCount", Types + "SqlResultStream");
                if (r.Columns != null) ((IXmlSerializable)DataSet(r)).WriteXml(w);
                else w.WriteElementString("Count", Types + "SqlRowCount", r.Count.ToString());
                w.WriteEndElement();
            }
            if (error != null)
            {
                // Every error is sent as class 16, number 50000 with the exception's message,
                // where SQL Server sends the actual error's class and number; results before the
                // failure stay in the reply.
                w.WriteStartElement("SqlMessage", Types + "SqlResultStream");
                w.WriteElementString("Class", Types + "SqlMessage", "16");
                w.WriteElementString("Message", Types + "SqlMessage", error.Message);
                w.WriteElementString("Number", Types + "SqlMessage", "50000");
                w.WriteEndElement();
            }
            if (call.LocalName != "sqlbatch" && error == null)
                w.WriteElementString("SqlResultCode", Types + "SqlResultStream", "0");
            w.WriteEndElement();
            foreach (var name in outputs)
                w.WriteElementString(name.TrimStart('@'), call.NamespaceURI, Convert.ToString(args[name], System.Globalization.CultureInfo.InvariantCulture));
            if (parameters != null) parameters.WriteTo(w);
        }
        var bytes = Encoding.UTF8.GetBytes(reply.ToString().Replace("encoding=\"utf-16\"", "encoding=\"utf-8\""));
        context.Response.ContentType = "text/xml; charset=utf-8";
        context.Response.OutputStream.Write(bytes);
        context.Response.Close();
    }

    static XmlElement Child(XmlElement e, string name) => e.ChildNodes.OfType<XmlElement>().FirstOrDefault(c => c.LocalName == name);

    // An argument: Null for xsi:nil, the markup for an XML argument, else its text.
    static object Value(XmlElement e) =>
        e == null || e.GetAttribute("nil", "http://www.w3.org/2001/XMLSchema-instance") == "true" ? null :
        e.ChildNodes.OfType<XmlElement>().Any() ? e.InnerXml : e.InnerText;

    static DataSet DataSet(Result r)
    {
        var table = new DataTable("Table");
        for (int i = 0; i < r.Columns.Length; i++)
            table.Columns.Add(r.Columns[i].Length > 0 ? r.Columns[i] : "Column" + (i + 1), ClrTypes[r.Kinds[i]]);
        foreach (var row in r.Rows)
            table.Rows.Add(row.Select((v, i) => v == null ? DBNull.Value : Convert.ChangeType(v, table.Columns[i].DataType)).ToArray());
        var set = new DataSet("SqlRowSet");
        set.Tables.Add(table);
        return set;
    }
}
