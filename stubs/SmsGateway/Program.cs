// Stand-in for the SMS gateway that ProgramSettings.SMSApiConnectionString names: a loopback HTTP server that takes
// GET /send?to=<number>&text=<message>, appends "<number>\t<message>" to its record file and answers as a gateway does.
// Usage: mono SmsGateway.exe <port> <record file>
using System;
using System.IO;
using System.Net;
using System.Text;

static class Program {
    static void Main(string[] args) {
        int port = args.Length > 0 ? int.Parse(args[0]) : 8085;
        string record = args.Length > 1 ? args[1] : "sms-messages.txt";
        var listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        listener.Start();
        Console.WriteLine("SMS gateway on http://127.0.0.1:" + port + "/send?to={phone}&text={message}, recording to " + Path.GetFullPath(record));
        while (true) {
            var context = listener.GetContext();
            var query = context.Request.QueryString;
            string to = query["to"], text = query["text"], answer;
            if (context.Request.Url.AbsolutePath != "/send") { context.Response.StatusCode = 404; answer = "Unknown service"; }
            else if (string.IsNullOrWhiteSpace(to) || string.IsNullOrEmpty(text)) answer = "{\"status\":\"Failed\",\"error\":\"number and text are required\"}";
            else {
                File.AppendAllText(record, to + "\t" + text.Replace("\n", "\\n") + Environment.NewLine);
                answer = "{\"status\":\"Success\",\"to\":\"" + to + "\"}";
            }
            var body = Encoding.UTF8.GetBytes(answer);
            context.Response.ContentType = "application/json";
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }
    }
}
