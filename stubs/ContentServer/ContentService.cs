// Local replacement of the content web service: SOAP 1.1 operations over the shipped catalogue, and its file host.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;
using System.Xml.Linq;

namespace ContentServer
{
    public class ContentService
    {
        const string Ns = "http://modelservice.example/";
        readonly HttpListener listener = new HttpListener();
        readonly string filesRoot;
        readonly string logPath;
        readonly List<XElement> models;
        readonly List<string> manufacturers;

        // catalogueDir holds catalogue.xml and the served files under files/; each recordDownload is appended to logPath.
        public ContentService(string catalogueDir, string logPath)
        {
            filesRoot = Path.GetFullPath(Path.Combine(catalogueDir, "files"));
            this.logPath = logPath;
            models = XDocument.Load(Path.Combine(catalogueDir, "catalogue.xml")).Root.Elements("model").ToList();
            manufacturers = models.Select(m => (string)m.Attribute("manufacturer")).Distinct().OrderBy(n => n).ToList();
        }

        public void Start(int port)
        {
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            new Thread(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext context;
                    try { context = listener.GetContext(); } catch (Exception) { return; }
                    ThreadPool.QueueUserWorkItem(_ => Handle(context));
                }
            }) { IsBackground = true }.Start();
        }

        public void Stop() { listener.Close(); }

        void Handle(HttpListenerContext context)
        {
            try
            {
                if (context.Request.HttpMethod == "POST") Soap(context);
                else ServeFile(context);
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(ex.Message);
                context.Response.StatusCode = 500;
            }
            finally { context.Response.Close(); }
        }

        void ServeFile(HttpListenerContext context)
        {
            string path = FindFile(Uri.UnescapeDataString(context.Request.Url.AbsolutePath));
            if (path == null) { context.Response.StatusCode = 404; return; }
            byte[] data = File.ReadAllBytes(path);
            context.Response.ContentType = "application/octet-stream";
            context.Response.ContentLength64 = data.Length;
            context.Response.OutputStream.Write(data, 0, data.Length);
        }

        // Paths are matched without regard to case, as the callers use both "Documents/" and "documents/".
        string FindFile(string urlPath)
        {
            string current = filesRoot;
            foreach (string part in urlPath.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (part == "." || part == ".." || !Directory.Exists(current)) return null;
                current = Directory.GetFileSystemEntries(current)
                    .FirstOrDefault(e => string.Equals(Path.GetFileName(e), part, StringComparison.OrdinalIgnoreCase));
                if (current == null) return null;
            }
            return File.Exists(current) ? current : null;
        }

        void Soap(HttpListenerContext context)
        {
            string request = new StreamReader(context.Request.InputStream, Encoding.UTF8).ReadToEnd();
            XElement call = XDocument.Parse(request).Root
                .Elements().First(e => e.Name.LocalName == "Body").Elements().First();
            Func<string, string> arg = name => (string)call.Elements().FirstOrDefault(e => e.Name.LocalName == name) ?? "";
            string op = call.Name.LocalName;
            DataTable result;
            switch (op)
            {
                case "getSearchKeywords": result = Keywords(); break;
                case "getSearchManufacturers": result = Manufacturers(); break;
                case "getlatestResults":
                    result = Models(models.OrderByDescending(m => (string)m.Attribute("updated")).Take(10)); break;
                case "getSearchResults":
                    result = Models(Search(arg("modelType"), arg("modelDimType"), arg("modelDescription"), arg("modelManufacturer"),
                        arg("searchKeywords"), int.Parse("0" + arg("matchNumber"), CultureInfo.InvariantCulture), arg("modelFileExtension"), arg("pluralSingularKeyword"))); break;
                case "getModelNotes": result = Notes(Model(arg("modelID"))); break;
                case "getModelDocuments": result = Documents(Model(arg("modelID"))); break;
                case "recordDownload": RecordDownload(arg("userName"), arg("modelId")); result = null; break;
                default: Fault(context, "Operation not served: " + op); return;
            }
            Reply(context, op, result);
        }

        IEnumerable<XElement> Search(string type, string dimType, string description, string manufacturer,
            string keywords, int matchNumber, string extension, string pluralSingular)
        {
            string[] terms = keywords.Split(',').Select(t => t.Trim()).Where(t => t.Length > 0).ToArray();
            return models.Where(m =>
                (type == "" || Is(m, "type", type)) &&
                (dimType == "" || Is(m, "units", dimType)) &&
                (manufacturer == "" || Is(m, "manufacturer", manufacturer)) &&
                (extension == "" || ((string)m.Attribute("file")).EndsWith(extension, StringComparison.OrdinalIgnoreCase)) &&
                (terms.Length == 0 ||
                 terms.Count(t => Has(m, t)) >= Math.Max(1, matchNumber) ||
                 (description != "" && Has(m, description)) ||
                 (pluralSingular != "" && Has(m, pluralSingular))))
                .OrderBy(m => (string)m.Attribute("description"));
        }

        static bool Is(XElement m, string attribute, string value)
        {
            return string.Equals((string)m.Attribute(attribute), value, StringComparison.OrdinalIgnoreCase);
        }

        // A term hits a model when its description or one of its keywords holds the term.
        static bool Has(XElement m, string term)
        {
            return ((string)m.Attribute("description")).IndexOf(term, StringComparison.OrdinalIgnoreCase) >= 0 ||
                   ((string)m.Attribute("keywords")).Split(',').Any(k => k.IndexOf(term, StringComparison.OrdinalIgnoreCase) >= 0);
        }

        XElement Model(string id)
        {
            return models.FirstOrDefault(m => string.Equals((string)m.Attribute("id"), id, StringComparison.OrdinalIgnoreCase));
        }

        void RecordDownload(string userName, string modelId)
        {
            XElement m = Model(modelId);
            string line = string.Join("\t", DateTime.UtcNow.ToString("s"), modelId, userName, m == null ? "(unknown model)" : (string)m.Attribute("description"));
            lock (listener) File.AppendAllText(logPath, line + Environment.NewLine);
            Console.WriteLine("recordDownload\t" + line);
        }

        static DataTable Table(string name, params string[] columns)
        {
            var table = new DataTable(name);
            foreach (string c in columns)
                table.Columns.Add(c.TrimEnd('#'), c.EndsWith("#") ? typeof(int) : typeof(string));
            return table;
        }

        DataTable Keywords()
        {
            DataTable t = Table("Keywords", "keyword");
            foreach (string k in models.SelectMany(m => ((string)m.Attribute("keywords")).Split(',')).Select(k => k.Trim()).Distinct().OrderBy(k => k))
                t.Rows.Add(k);
            return t;
        }

        DataTable Manufacturers()
        {
            DataTable t = Table("Manufacturers", "ManufacturerID#", "ManufacturerName");
            for (int i = 0; i < manufacturers.Count; i++) t.Rows.Add(i + 1, manufacturers[i]);
            return t;
        }

        DataTable Models(IEnumerable<XElement> rows)
        {
            DataTable t = Table("Models", "ModelID", "ModelDescription", "ModelOriginalFileName", "ManufacturerName", "DateSubmitted",
                "ModelUpdated", "ModelTypeDescription", "ModelType", "ModelRevisionNumber", "Username", "FileSize", "ModelDimensionTypeName",
                "ModelNoItems#", "ModelImageFileName", "ModelImageOriginalFileName", "imgWidth#", "imgHeight#", "ModelFileName", "ModelDocs", "ModelDefaultPath");
            foreach (XElement m in rows)
            {
                Func<string, string> a = name => (string)m.Attribute(name) ?? "";
                string file = FindFile(a("file"));
                t.Rows.Add(a("id"), a("description"), a("originalFile"), a("manufacturer"), a("submitted"), a("updated"), a("typeDescription"),
                    a("type"), a("revision"), a("user"), file == null ? "0" : new FileInfo(file).Length.ToString(CultureInfo.InvariantCulture),
                    a("units"), int.Parse(a("items")), a("image"), a("originalImage"), int.Parse(a("imgWidth")), int.Parse(a("imgHeight")),
                    a("file"), a("docs"), a("path"));
            }
            return t;
        }

        static DataTable Notes(XElement model)
        {
            DataTable t = Table("Notes", "ModelNotes");
            if (model != null) foreach (XElement n in model.Elements("note")) t.Rows.Add(n.Value);
            return t;
        }

        static DataTable Documents(XElement model)
        {
            DataTable t = Table("Documents", "DateSubmitted", "ModelDocumentOriginalFileName", "ModelDocumentDescription");
            if (model != null)
                foreach (XElement d in model.Elements("document"))
                    t.Rows.Add((string)d.Attribute("submitted"), (string)d.Attribute("file"), (string)d.Attribute("description"));
            return t;
        }

        // The reply body is <opResponse><opResult>schema + diffgram</opResult></opResponse>, as an ASMX service sends a DataTable.
        static void Reply(HttpListenerContext context, string op, DataTable result)
        {
            Write(context, 200, w =>
            {
                w.WriteStartElement(op + "Response", Ns);
                if (result != null)
                {
                    w.WriteStartElement(op + "Result", Ns);
                    result.WriteXmlSchema(w);
                    result.WriteXml(w, XmlWriteMode.DiffGram);
                    w.WriteEndElement();
                }
                w.WriteEndElement();
            });
        }

        static void Fault(HttpListenerContext context, string message)
        {
            Write(context, 500, w =>
            {
                w.WriteStartElement("soap", "Fault", "http://schemas.xmlsoap.org/soap/envelope/");
                w.WriteElementString("faultcode", "soap:Client");
                w.WriteElementString("faultstring", message);
                w.WriteEndElement();
            });
        }

        static void Write(HttpListenerContext context, int status, Action<XmlWriter> body)
        {
            var buffer = new MemoryStream();
            using (XmlWriter w = XmlWriter.Create(buffer, new XmlWriterSettings { Encoding = new UTF8Encoding(false) }))
            {
                w.WriteStartElement("soap", "Envelope", "http://schemas.xmlsoap.org/soap/envelope/");
                w.WriteStartElement("soap", "Body", "http://schemas.xmlsoap.org/soap/envelope/");
                body(w);
                w.WriteEndElement();
                w.WriteEndElement();
            }
            context.Response.StatusCode = status;
            context.Response.ContentType = "text/xml; charset=utf-8";
            context.Response.ContentLength64 = buffer.Length;
            buffer.WriteTo(context.Response.OutputStream);
        }
    }
}
