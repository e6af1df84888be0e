// Local replacement of the Cloud Nest REST service on 127.0.0.1: keeps each submitted job file and hands it back as the job's result.
using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading;
using Newtonsoft.Json;

namespace CloudNest
{
    public class CloudNestServer : IDisposable
    {
        // Job states as the state call reports them.
        public const int Processing = 1, Finished = 2, Cancelled = 3;

        private class Job
        {
            public string UserId;
            public byte[] Data;
            public DateTime ReadyAt;
            public bool Cancelled;
        }

        private readonly HttpListener listener = new HttpListener();
        private readonly string token;
        private readonly TimeSpan nestTime;
        private readonly ConcurrentDictionary<string, Job> jobs = new ConcurrentDictionary<string, Job>();

        /// <summary>Serves on 127.0.0.1:port, accepting calls that carry token; a job finishes nestTime after its submission.</summary>
        public CloudNestServer(int port, string token, TimeSpan nestTime)
        {
            this.token = token;
            this.nestTime = nestTime;
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            listener.Close();
        }

        private void Serve()
        {
            while (true)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                try
                {
                    Handle(context);
                }
                catch (Exception e)
                {
                    Reply(context.Response, HttpStatusCode.InternalServerError, e.Message, null);
                }
            }
        }

        private void Handle(HttpListenerContext context)
        {
            var request = context.Request;
            var response = context.Response;
            var path = request.Url.AbsolutePath.Trim('/').Split('/');
            if (request.Url.AbsolutePath == "/health/health-check.aspx")
            {
                Reply(response, HttpStatusCode.OK, "Healthy", null);
                return;
            }
            if (request.Headers["ads-fab-token"] != token)
            {
                Send(response, HttpStatusCode.Unauthorized, null, null);
                return;
            }
            if (path.Length < 5 || path[0] != "api" || path[1] != "v1" || path[2] != "user")
            {
                Reply(response, HttpStatusCode.NotFound, "Unknown resource", null);
                return;
            }
            var userId = path[3];
            if (path.Length == 5 && path[4] == "jobs" && request.HttpMethod == "POST")
            {
                Submit(request, response, userId);
                return;
            }
            Job job;
            if (path.Length != 7 || path[4] != "job" || !jobs.TryGetValue(path[5], out job) || job.UserId != userId)
            {
                Reply(response, HttpStatusCode.NotFound, "Job not found", null);
                return;
            }
            var state = job.Cancelled ? Cancelled : DateTime.UtcNow >= job.ReadyAt ? Finished : Processing;
            switch (request.HttpMethod + " " + path[6])
            {
                case "GET state":
                    Reply(response, HttpStatusCode.OK, "Job state", state.ToString());
                    break;
                case "GET download":
                    if (state == Finished)
                        Send(response, HttpStatusCode.OK, "application/octet-stream", job.Data);
                    else
                        Reply(response, HttpStatusCode.Conflict, "The job has no result", null);
                    break;
                case "PUT cancel":
                    if (state == Processing)
                    {
                        job.Cancelled = true;
                        Reply(response, HttpStatusCode.OK, "Job cancelled", null);
                    }
                    else
                        Send(response, HttpStatusCode.NotModified, null, null);
                    break;
                case "PUT delete":
                    jobs.TryRemove(path[5], out job);
                    Reply(response, HttpStatusCode.OK, "Job marked for delete", null);
                    break;
                default:
                    Reply(response, HttpStatusCode.NotFound, "Unknown resource", null);
                    break;
            }
        }

        // Takes the multipart part named "file" as the job's file.
        private void Submit(HttpListenerRequest request, HttpListenerResponse response, string userId)
        {
            var content = new StreamContent(request.InputStream);
            content.Headers.ContentType = MediaTypeHeaderValue.Parse(request.ContentType ?? "application/octet-stream");
            HttpContent file = null;
            try
            {
                file = content.ReadAsMultipartAsync().Result.Contents.FirstOrDefault(p => p.Headers.ContentDisposition?.Name?.Trim('"') == "file");
            }
            catch (Exception)
            {
            }
            if (file == null)
            {
                Reply(response, HttpStatusCode.BadRequest, "No job file", null);
                return;
            }
            var jobId = Guid.NewGuid().ToString("N");
            jobs[jobId] = new Job { UserId = userId, Data = file.ReadAsByteArrayAsync().Result, ReadyAt = DateTime.UtcNow + nestTime };
            Reply(response, HttpStatusCode.OK, "Job submitted", jobId);
        }

        private static void Reply(HttpListenerResponse response, HttpStatusCode status, string message, string additionalData)
        {
            var json = JsonConvert.SerializeObject(new { ResponseMessage = message, AdditionalData = additionalData });
            Send(response, status, "application/json", Encoding.UTF8.GetBytes(json));
        }

        private static void Send(HttpListenerResponse response, HttpStatusCode status, string contentType, byte[] body)
        {
            response.StatusCode = (int)status;
            if (body != null)
            {
                response.ContentType = contentType;
                response.ContentLength64 = body.Length;
                response.OutputStream.Write(body, 0, body.Length);
            }
            response.Close();
        }

        public static void Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("usage: CloudNest.exe <port> <token> [seconds a job takes]");
                Environment.Exit(2);
            }
            var seconds = args.Length > 2 ? int.Parse(args[2]) : 0;
            using (new CloudNestServer(int.Parse(args[0]), args[1], TimeSpan.FromSeconds(seconds)))
            {
                Console.WriteLine("Cloud Nest replacement on http://127.0.0.1:{0}/", args[0]);
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
