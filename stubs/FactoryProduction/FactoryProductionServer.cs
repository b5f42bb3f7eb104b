// Stand-in for the factory-production web service that part 012 sends jobs to: a small working
// replacement on 127.0.0.1 only. It keeps tenants, workstations, jobs, tasks and uploads in memory
// and answers the calls the add-in makes (member, workstations, job instructions create/delete,
// upload server, upload PUT, task instructions single and batch). Requests without a bearer
// token are refused (401).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Web.Script.Serialization;

namespace FactoryProduction
{
    public class Upload
    {
        public string EntityId, FileType;
        public byte[] Content;
    }

    public class FactoryProductionServer : IDisposable
    {
        public const string BasePath = "/factoryproduction/v1";
        /// <summary>Tenant name to its workstations (id, name).</summary>
        public readonly Dictionary<string, List<KeyValuePair<string, string>>> Tenants = new Dictionary<string, List<KeyValuePair<string, string>>>
        {
            ["Plant A"] = new List<KeyValuePair<string, string>> { new KeyValuePair<string, string>("W1", "Mill 1"), new KeyValuePair<string, string>("W2", "Lathe 1") },
            ["Plant B"] = new List<KeyValuePair<string, string>> { new KeyValuePair<string, string>("W3", "Mill 2") },
        };
        /// <summary>Jobs and tasks by id: their request's "data" object, with the tenant header.</summary>
        public readonly Dictionary<int, Dictionary<string, object>> Jobs = new Dictionary<int, Dictionary<string, object>>();
        public readonly Dictionary<int, Dictionary<string, object>> Tasks = new Dictionary<int, Dictionary<string, object>>();
        /// <summary>Upload slots handed out by the upload server, by number; Content is set by the PUT.</summary>
        public readonly Dictionary<int, Upload> Uploads = new Dictionary<int, Upload>();

        private readonly HttpListener listener = new HttpListener();
        private readonly JavaScriptSerializer json = new JavaScriptSerializer();
        private int nextId = 1;
        public readonly string Root;

        public FactoryProductionServer(int port)
        {
            Root = "http://127.0.0.1:" + port;
            listener.Prefixes.Add(Root + "/");
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        /// <summary>The address the add-in's setting FP_BASE_URL takes.</summary>
        public string BaseUrl => Root + BasePath;

        public void Dispose() => listener.Close();

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = listener.GetContext(); }
                catch (Exception) { return; }
                try
                {
                    lock (this) Answer(ctx);
                }
                catch (Exception e)
                {
                    Reply(ctx, 500, new { errors = new[] { new { detail = e.Message } } });
                }
            }
        }

        private void Answer(HttpListenerContext ctx)
        {
            HttpListenerRequest req = ctx.Request;
            string path = req.Url.AbsolutePath.TrimEnd('/');
            string method = req.HttpMethod;
            byte[] body;
            using (MemoryStream ms = new MemoryStream()) { req.InputStream.CopyTo(ms); body = ms.ToArray(); }

            if (method == "PUT" && path.StartsWith("/upload/"))
            {
                Upload upload;
                if (!Uploads.TryGetValue(int.Parse(path.Substring(8)), out upload)) { Reply(ctx, 404, null); return; }
                upload.Content = body;
                Reply(ctx, 200, null);
                return;
            }
            string auth = req.Headers["authorization"] ?? "";
            if (!auth.StartsWith("Bearer ") || auth.Trim() == "Bearer") { Reply(ctx, 401, null); return; }
            string tenant = req.Headers["X-DMG-FP-TENANT"] ?? "";
            string route = path.StartsWith(BasePath) ? path.Substring(BasePath.Length) : path;

            if (method == "GET" && route == "/member")
                Reply(ctx, 200, new { data = new { attributes = new { tenants = Tenants.Keys.Select(n => new { name = n }).ToArray() } } });
            else if (method == "GET" && route == "/workstations")
            {
                if (!Tenants.ContainsKey(tenant)) { Reply(ctx, 403, null); return; }
                Reply(ctx, 200, new { data = Tenants[tenant].Select(w => new { id = w.Key, type = "workstations", attributes = new { name = w.Value } }).ToArray() });
            }
            else if (method == "POST" && route == "/jobinstructions")
            {
                Dictionary<string, object> data = Data(body) as Dictionary<string, object>;
                if (!Tenants.ContainsKey(tenant) || data == null) { Reply(ctx, 400, null); return; }
                int id = nextId++;
                data["tenant"] = tenant;
                Jobs[id] = data;
                Reply(ctx, 201, new { data = new { id = id.ToString(), type = "jobinstructions" } });
            }
            else if (method == "DELETE" && route.StartsWith("/jobinstructions/"))
            {
                int id;
                if (!int.TryParse(route.Substring(17), out id) || !Jobs.Remove(id)) { Reply(ctx, 404, null); return; }
                foreach (int task in Tasks.Where(t => JobOf(t.Value) == id.ToString()).Select(t => t.Key).ToList())
                    Tasks.Remove(task);
                Reply(ctx, 204, null);
            }
            else if (method == "POST" && (route == "/taskinstructions" || route == "/batch/taskinstructions"))
            {
                object data = Data(body);
                List<Dictionary<string, object>> tasks = route == "/taskinstructions"
                    ? new List<Dictionary<string, object>> { data as Dictionary<string, object> }
                    : (data as object[] ?? new object[0]).Cast<Dictionary<string, object>>().ToList();
                int job;
                if (tasks.Count == 0 || tasks.Any(t => t == null || !int.TryParse(JobOf(t), out job) || !Jobs.ContainsKey(job))) { Reply(ctx, 400, null); return; }
                List<object> ids = new List<object>();
                foreach (Dictionary<string, object> task in tasks)
                {
                    int id = nextId++;
                    Tasks[id] = task;
                    ids.Add(new { id = id.ToString(), type = "taskinstructions" });
                }
                Reply(ctx, 201, new { data = route == "/taskinstructions" ? ids[0] : ids });
            }
            else if (method == "GET" && route == "/uploadserver")
            {
                string entity = req.QueryString["entityId"];
                int id;
                if (!int.TryParse(entity, out id) || !(Jobs.ContainsKey(id) || Tasks.ContainsKey(id))) { Reply(ctx, 404, null); return; }
                int slot = Uploads.Count + 1;
                Uploads[slot] = new Upload { EntityId = entity, FileType = req.QueryString["fileType"] };
                Reply(ctx, 200, new { data = new { attributes = new { uploadUrl = Root + "/upload/" + slot } } });
            }
            else
                Reply(ctx, 404, null);
        }

        private object Data(byte[] body)
        {
            Dictionary<string, object> doc = json.DeserializeObject(Encoding.UTF8.GetString(body)) as Dictionary<string, object>;
            return doc != null && doc.ContainsKey("data") ? doc["data"] : null;
        }

        private static string JobOf(Dictionary<string, object> task)
        {
            try
            {
                dynamic t = task;
                return Convert.ToString(t["relationships"]["jobInstruction"]["data"]["id"]);
            }
            catch (Exception) { return null; }
        }

        private void Reply(HttpListenerContext ctx, int status, object answer)
        {
            ctx.Response.StatusCode = status;
            if (answer != null)
            {
                byte[] bytes = Encoding.UTF8.GetBytes(json.Serialize(answer));
                ctx.Response.ContentType = "application/vnd.api+json";
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            }
            ctx.Response.Close();
        }
    }
}
