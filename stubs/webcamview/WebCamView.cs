// Stand-in for the MobileCamStreamer webcamview server, which is not part of this repository. It
// answers the calls that mobilecamstreamer makes, in the headers it reads, on a loopback port:
// it keeps its cameras while it runs and saves each JPEG frame that is pushed to it in a folder.
// Usage: webcamview.exe <port> <frames folder> [skip interval ms, 1000] [ping interval s, 30]
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

namespace WebCamView
{
    /// <summary>
    /// Serves the calls through an HttpListener whose callback re-arms itself before handling each
    /// request, so the next request can be accepted while one is being answered. Answering runs
    /// under a lock on the camera table, so calls that touch cameras take turns. Each call's result
    /// text goes into the Elneto-webcam-response header; an unknown call gets 404 and a thrown
    /// exception gets 500. A pushed stream is saved only for a registered camera that has pinged
    /// since it was registered or last stopped, because a new camera starts out stopped.
    /// </summary>
    public class Server
    {
        class Camera
        {
            public string Password, AppId, Token = Guid.NewGuid().ToString("N");
            public bool Stopped = true;
        }

        readonly Dictionary<string, Camera> cameras = new Dictionary<string, Camera>();
        readonly HttpListener listener = new HttpListener();
        readonly string folder;
        readonly int port, skipMs, pingSeconds;
        int frames;

        public Server(int port, string folder, int skipMs = 1000, int pingSeconds = 30)
        {
            this.port = port;
            this.folder = folder;
            this.skipMs = skipMs;
            this.pingSeconds = pingSeconds;
            Directory.CreateDirectory(folder);
            listener.Prefixes.Add("http://localhost:" + port + "/webcamview/");
        }

        public void Start()
        {
            listener.Start();
            listener.BeginGetContext(OnRequest, null);
        }

        public void Stop()
        {
            listener.Close();
        }

        void OnRequest(IAsyncResult ar)
        {
            HttpListenerContext context;
            try
            {
                context = listener.EndGetContext(ar);
                listener.BeginGetContext(OnRequest, null);
            }
            catch (Exception)
            {
                return;
            }
            try
            {
                lock (cameras)
                    Answer(context);
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e);
                context.Response.StatusCode = 500;
            }
            context.Response.Close();
        }

        void Answer(HttpListenerContext context)
        {
            var query = context.Request.QueryString;
            string call = Path.GetFileName(context.Request.Url.AbsolutePath);
            string id = query["web_cam_id"] ?? "";
            Camera camera;
            cameras.TryGetValue(id, out camera);
            string answer = "Ok";
            switch (call)
            {
                case "getServerIp.do":
                    answer = "localhost:" + port;
                    break;
                case "register.do":
                    if (camera != null)
                        answer = "The camera ID " + id + " is already registered.";
                    else
                        cameras[id] = new Camera { Password = query["pwd"], AppId = query["app_id"] };
                    break;
                case "update.do":
                    string oldId = query["old_web_cam_id"] ?? "";
                    if (!cameras.TryGetValue(oldId, out camera))
                        answer = "The camera ID " + oldId + " is not registered.";
                    else if (oldId != id && cameras.ContainsKey(id))
                        answer = "The camera ID " + id + " is already registered.";
                    else
                    {
                        cameras.Remove(oldId);
                        camera.Password = query["pwd"];
                        cameras[id] = camera;
                    }
                    break;
                case "delete.do":
                    if (!cameras.Remove(id))
                        answer = "The camera ID " + id + " is not registered.";
                    break;
                case "ping.do":
                    if (camera == null)
                        answer = "The camera ID " + id + " is not registered.";
                    else
                        camera.Stopped = false;
                    context.Response.AddHeader("Elneto-webcam-token", camera == null ? "" : camera.Token);
                    context.Response.AddHeader("Elneto-webcam-pinginterwal", pingSeconds.ToString());
                    context.Response.AddHeader("Elneto-webcam-skipinterval", skipMs.ToString());
                    break;
                case "stop.do":
                    if (camera != null)
                        camera.Stopped = true;
                    break;
                case "pushStream.do":
                    byte[] body;
                    using (var read = new MemoryStream())
                    {
                        context.Request.InputStream.CopyTo(read);
                        body = read.ToArray();
                    }
                    answer = camera == null || camera.Stopped ? "No" : "Yes";
                    if (answer == "Yes")
                        SaveFrames(id, body);
                    break;
                default:
                    context.Response.StatusCode = 404;
                    answer = "Unknown call " + call;
                    break;
            }
            Console.WriteLine("{0} {1}: {2}", call, id, answer);
            context.Response.AddHeader("Elneto-webcam-response", answer);
        }

        // The body is MJPEG: parts that each start with "--myboundary", then headers with the
        // part's Content-Length, a blank line and that many bytes of JPEG.
        void SaveFrames(string id, byte[] body)
        {
            string text = Encoding.ASCII.GetString(body);
            int at = 0;
            while ((at = text.IndexOf("--myboundary\r\n", at, StringComparison.Ordinal)) >= 0)
            {
                int headersEnd = text.IndexOf("\r\n\r\n", at, StringComparison.Ordinal);
                if (headersEnd < 0)
                    break;
                int length = 0;
                foreach (string header in text.Substring(at, headersEnd - at).Split(new[] { "\r\n" }, StringSplitOptions.None))
                    if (header.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase))
                        length = int.Parse(header.Substring(15).Trim());
                int start = headersEnd + 4;
                if (length <= 0 || start + length > body.Length)
                    break;
                frames++;
                using (var file = File.Create(Path.Combine(folder, string.Format("{0}-{1:D6}.jpg", id, frames))))
                    file.Write(body, start, length);
                at = start + length;
            }
        }

        static void Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: webcamview.exe <port> <frames folder> [skip interval ms] [ping interval s]");
                Environment.Exit(1);
            }
            var server = new Server(int.Parse(args[0]), args[1], args.Length > 2 ? int.Parse(args[2]) : 1000, args.Length > 3 ? int.Parse(args[3]) : 30);
            server.Start();
            Console.WriteLine("webcamview on http://localhost:{0}/webcamview/, frames in {1}", args[0], Path.GetFullPath(args[1]));
            System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
        }
    }
}
