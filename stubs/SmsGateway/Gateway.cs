// A stand-in for the SMS gateway, which can't be had here. It listens on 127.0.0.1 only and
// answers the XML bodies that the clients post: getUserBalance, smsBatch and smsStatusPoll.
// Accounts come from accounts.txt; credit and batches are kept in memory. There is no phone
// network: a recipient of the form +98 and ten digits is DELIVERED, any other FAILED.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml;

namespace SmsGateway
{
    public class Gateway
    {
        class Account
        {
            public string Password, Company;
            public int Credit;
        }

        readonly HttpListener listener = new HttpListener();
        readonly Dictionary<string, Account> accounts = new Dictionary<string, Account>();
        readonly Dictionary<string, List<string>> batches = new Dictionary<string, List<string>>();

        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 2055;
            Console.OutputEncoding = new UTF8Encoding(false);
            new Gateway(port, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "accounts.txt")).Start();
            Console.WriteLine("SMS gateway stand-in on http://127.0.0.1:" + port + "/CPSMSService/Access");
            Thread.Sleep(Timeout.Infinite);
        }

        public Gateway(int port, string accountsFile)
        {
            foreach (string line in File.ReadAllLines(accountsFile))
            {
                string[] fields = line.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                if (fields.Length == 4 && !line.StartsWith("#"))
                    accounts[fields[0]] = new Account { Password = fields[1], Company = fields[2], Credit = int.Parse(fields[3]) };
            }
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/CPSMSService/Access/");
        }

        public void Start()
        {
            listener.Start();
            new Thread(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext context;
                    try { context = listener.GetContext(); }
                    catch (Exception) { return; }
                    try { Answer(context); }
                    catch (Exception) { context.Response.StatusCode = 400; }
                    context.Response.Close();
                }
            }) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            listener.Close();
        }

        void Answer(HttpListenerContext context)
        {
            XmlDocument request = new XmlDocument();
            request.Load(XmlReader.Create(context.Request.InputStream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore }));
            XmlElement root = request.DocumentElement;
            Account account = Authorize(context.Request.Headers["authorization"], root.GetAttribute("company"));
            if (account == null)
            {
                context.Response.StatusCode = 401;
                return;
            }
            string reply;
            if (root.Name == "getUserBalance")
                reply = "<?xml version=\"1.0\"?><userBalance><credit>" + account.Credit + "</credit></userBalance>";
            else if (root.Name == "smsBatch")
                reply = Send(account, root);
            else
                reply = Status(((XmlElement)root.GetElementsByTagName("batch")[0]).GetAttribute("batchID"));
            byte[] body = Encoding.UTF8.GetBytes(reply);
            context.Response.ContentType = "text/xml";
            context.Response.OutputStream.Write(body, 0, body.Length);
        }

        // The header is "Basic " and the Base64 of user:password; the company must be the account's.
        Account Authorize(string header, string company)
        {
            if (header == null || !header.StartsWith("Basic "))
                return null;
            string[] credentials = Encoding.Default.GetString(Convert.FromBase64String(header.Substring(6))).Split(new[] { ':' }, 2);
            Account account;
            if (credentials.Length == 2 && accounts.TryGetValue(credentials[0], out account)
                && account.Password == credentials[1] && account.Company == company)
                return account;
            return null;
        }

        // Each destAddr costs one credit. A binary message is four hex digits a character; a plain
        // one (dcs 0) goes out in the phones' 7-bit alphabet, where a character past U+00FF is "?".
        string Send(Account account, XmlElement batch)
        {
            XmlNodeList destinations = batch.GetElementsByTagName("destAddr");
            if (account.Credit < destinations.Count)
                return "<?xml version=\"1.0\"?><smsBatchAck><error><![CDATA[Not enough credit: " + account.Credit + " left, "
                    + destinations.Count + " needed]]></error></smsBatchAck>";
            account.Credit -= destinations.Count;
            XmlElement sms = (XmlElement)batch.GetElementsByTagName("sms")[0];
            string message = sms["message"].InnerText;
            if (sms.GetAttribute("binary") == "true")
                message = Regex.Replace(message, "[0-9A-Fa-f]{4}", hex => ((char)Convert.ToInt32(hex.Value, 16)).ToString());
            else
                message = Regex.Replace(message, "[^\\u0000-\\u00FF]", "?");
            List<string> numbers = new List<string>();
            foreach (XmlNode destination in destinations)
            {
                numbers.Add(destination.InnerText);
                Console.WriteLine(destination.InnerText + ": " + message);
            }
            batches[batch.GetAttribute("batchID")] = numbers;
            return "<?xml version=\"1.0\"?><smsBatchAck><status>CHECK_OK</status></smsBatchAck>";
        }

        // The clients cut characters 43 to 152 out of this reply, so a 43-character declaration
        // comes first and the DOCTYPE line is padded to 110 characters.
        string Status(string batchID)
        {
            StringBuilder reply = new StringBuilder("<?xml version=\"1.0\" encoding=\"ISO-8859-1\"?>");
            reply.Append("\r\n<!DOCTYPE statusReport SYSTEM \"Cpas.dtd\">".PadRight(110)).Append("<statusReport>");
            List<string> numbers;
            if (batches.TryGetValue(batchID, out numbers))
            {
                reply.Append("<batch>");
                foreach (string number in numbers)
                    reply.Append("<sms><destAddr><![CDATA[" + number + "]]></destAddr><status>"
                        + (Regex.IsMatch(number, "^\\+98[0-9]{10}$") ? "DELIVERED" : "FAILED") + "</status></sms>");
                reply.Append("</batch>");
            }
            return reply.Append("</statusReport>").ToString();
        }
    }
}
