// Stands in for the product's internet servers: the news feed (GET /news), the latest version
// (GET /version), the statistics collector (POST /collector, each post recorded) and the licence
// server (POST /license, which always refuses). It listens on the "ServerAddress" setting's
// address (default AppInfo.DefaultServerAddress, on 127.0.0.1) and reads the news and the latest
// version from servers.txt beside it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;

public class StandInServer
{
    private readonly HttpListener listener = new HttpListener();
    private readonly string dataFile;
    private readonly string postsFile;

    public StandInServer(string address, string dataFile, string postsFile)
    {
        listener.Prefixes.Add(address);
        this.dataFile = dataFile;
        this.postsFile = postsFile;
    }

    public static void Main(string[] args)
    {
        string folder = AppDomain.CurrentDomain.BaseDirectory;
        string address = AppSettings.GetString("ServerAddress", AppInfo.DefaultServerAddress);
        StandInServer server = new StandInServer(address, Path.Combine(folder, "servers.txt"), Path.Combine(folder, "statistics-posts.txt"));
        server.Start();
        Console.WriteLine("Stand-in server listening on " + address);
        Thread.Sleep(Timeout.Infinite);
    }

    public void Start()
    {
        listener.Start();
        new Thread(Listen) { IsBackground = true }.Start();
    }

    public void Stop()
    {
        listener.Close();
    }

    private void Listen()
    {
        while (listener.IsListening)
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
                Answer(context);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }
    }

    private void Answer(HttpListenerContext context)
    {
        string body;
        using (StreamReader reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
            body = reader.ReadToEnd();
        int status = 200;
        string answer;
        switch (context.Request.Url.AbsolutePath)
        {
            case "/version":
                answer = string.Join("", Lines("version "));
                break;
            case "/news":
                answer = string.Join("\n", Lines("news "));
                break;
            case "/collector":
                lock (this)
                    File.AppendAllText(postsFile, string.Format("{0:o} {1}{2}", DateTime.Now, body, Environment.NewLine));
                answer = "recorded";
                break;
            case "/license":
                status = 403;
                answer = "The licence server refused this name and key.";
                break;
            default:
                status = 404;
                answer = "not found";
                break;
        }
        byte[] bytes = Encoding.UTF8.GetBytes(answer);
        context.Response.StatusCode = status;
        context.Response.ContentType = "text/plain; charset=utf-8";
        context.Response.ContentLength64 = bytes.Length;
        context.Response.OutputStream.Write(bytes, 0, bytes.Length);
        context.Response.Close();
    }

    private List<string> Lines(string prefix)
    {
        List<string> found = new List<string>();
        foreach (string line in File.ReadAllLines(dataFile))
            if (line.StartsWith(prefix))
                found.Add(line.Substring(prefix.Length).Trim());
        return found;
    }
}
