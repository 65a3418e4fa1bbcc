// Stand-in for two services that can't be had here: the sign-up service that GarvoTo calls
// (state, pitch, signup) and the Mellanix lender service (application). It answers on
// 127.0.0.1 from what it keeps in memory and from pitch.json beside the program.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Mail;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace StandIn
{
    public class StandInServer
    {
        private const decimal QualifyLimit = 25000m;
        private readonly HttpListener listener = new HttpListener();
        private readonly Dictionary<string, string> accounts = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly HashSet<string> vehicles = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        private readonly JObject pitches = JObject.Parse(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pitch.json")));

        public StandInServer(int port)
        {
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        }

        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 5080;
            new StandInServer(port).Start();
            Console.WriteLine("Listening on http://127.0.0.1:" + port + "/");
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
                Answer(context);
            }
        }

        private void Answer(HttpListenerContext context)
        {
            string body;
            using (StreamReader reader = new StreamReader(context.Request.InputStream))
                body = reader.ReadToEnd();
            JObject request = string.IsNullOrEmpty(body) ? new JObject() : JObject.Parse(body);
            string method = context.Request.Url.AbsolutePath.Trim('/');
            int status;
            object answer;
            lock (accounts)
                answer = Route(method, request, out status);
            byte[] json = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(answer));
            context.Response.StatusCode = status;
            context.Response.ContentType = "application/json";
            context.Response.OutputStream.Write(json, 0, json.Length);
            context.Response.Close();
        }

        private object Route(string method, JObject request, out int status)
        {
            status = 200;
            if (method == "application")
                return Qualify(request);
            status = 404;
            if (method != "state" && method != "pitch" && method != "signup")
                return new { error = "No such method: " + method };
            status = 400;
            string providerId = (string)request["providerId"];
            if (string.IsNullOrEmpty(providerId) || string.IsNullOrEmpty((string)request["locationId"]))
                return new { error = "providerId and locationId are required." };
            status = 200;
            string email = (string)request["email"] ?? "";
            string vin = (string)request["vin"] ?? "";
            if (method == "state")
                return new { accountExists = accounts.ContainsKey(email), vehicleExists = vehicles.Contains(vin) };
            if (method == "signup")
                return Signup(email, vin);
            if (pitches[providerId] != null)
                return new { message = pitches[providerId] };
            status = 404;
            return new { error = "Unknown provider: " + providerId };
        }

        private JObject Signup(string email, string vin)
        {
            JObject answer = new JObject();
            string accountId;
            if (accounts.TryGetValue(email, out accountId))
                answer["accountExists"] = true;
            else if (!IsEmailAddress(email))
                answer["accountError"] = "Not an email address: " + email;
            else
            {
                accountId = (accounts.Count + 1).ToString("D6");
                accounts.Add(email, accountId);
                answer["accountCreated"] = true;
            }
            answer["accountId"] = accountId;
            if (vin == "")
                answer["vehicleError"] = "A VIN is required.";
            else if (!vehicles.Add(vin))
                answer["vehicleError"] = "Vehicle already signed up: " + vin;
            else
                answer["vehicleCreated"] = true;
            return answer;
        }

        private static bool IsEmailAddress(string email)
        {
            try
            {
                return new MailAddress(email).Address == email;
            }
            catch (Exception ex) when (ex is FormatException || ex is ArgumentException)
            {
                return false;
            }
        }

        private static object Qualify(JObject application)
        {
            decimal amount;
            if (string.IsNullOrEmpty((string)application.SelectToken("vehicle.vin")))
                return Decline("the application names no vehicle VIN");
            if (!decimal.TryParse((string)application.SelectToken("applicant.amountRequested"), NumberStyles.Number, CultureInfo.InvariantCulture, out amount) || amount <= 0)
                return Decline("the amount requested is no number above zero");
            decimal qualified = Math.Min(amount, QualifyLimit);
            return new
            {
                qualified = true,
                amountQualified = qualified.ToString("N2", CultureInfo.InvariantCulture),
                message = "Qualified for " + qualified.ToString("N2", CultureInfo.InvariantCulture) + " of " + amount.ToString("N2", CultureInfo.InvariantCulture) + " requested."
            };
        }

        private static object Decline(string reason)
        {
            return new { qualified = false, amountQualified = "0.00", message = "Declined: " + reason + "." };
        }
    }
}
