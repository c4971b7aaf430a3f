// Each job through the C# classes, and the rules and error paths they rest on, against the
// gateway stand-in.
using System;
using System.IO;
using SmsGateway;
using VBClassesSample;
using Xunit;

/// <summary>
/// Runs each public job of the Cls_SMS classes over HTTP against an in-process Gateway, then checks
/// the helper methods those jobs rest on. xUnit builds a new instance for every test, so the
/// constructor writes a fresh accounts file and starts a gateway, and Dispose stops it. Credit and
/// batches therefore never carry over from one test to the next. Status polling needs a batch ID,
/// so those tests send a batch first.
/// </summary>
public class Cls_SMSTests : IDisposable
{
    /// <summary>
    /// Must match the port the constructor passes to Gateway, or every request fails to connect.
    /// </summary>
    const string Url = "http://127.0.0.1:2063/CPSMSService/Access";
    readonly Gateway gateway;

    public Cls_SMSTests()
    {
        string accounts = Path.GetTempFileName();
        // One account per line: user, password, company, credit. The second account has zero
        // credit so the refusal paths can be reached.
        File.WriteAllText(accounts, "test4 YOUR_PASSWORD LORRANEX 1000\nempty secret LORRANEX 0");
        gateway = new Gateway(2063, accounts);
        gateway.Start();
    }

    public void Dispose()
    {
        gateway.Stop();
    }

    static string[] SendBatch(string user, string password)
    {
        return new Cls_SMS.SMSSend().SendSMS_Batch("Hello", new[] { "09121234567", "09351112233" }, "10004", user, password, Url, "LORRANEX", false);
    }

    [Fact]
    public void GetRemainCredit_GivesTheCredit()
    {
        Assert.Equal("1000", new Cls_SMS.GetRemain().GetRemainCredit("test4", "YOUR_PASSWORD", "LORRANEX", Url));
    }

    [Fact]
    public void SendSMS_Single_GivesTrueAndABatchId()
    {
        Array result = new Cls_SMS.SMSSend().SendSMS_Single("سلام", "09121234567", "10004", "test4", "YOUR_PASSWORD", Url, "LORRANEX", false);
        Assert.Equal("True", result.GetValue(0));
        Assert.Matches("^[0-9]{15,17}$", (string)result.GetValue(1));
    }

    [Fact]
    public void SendSMS_Batch_GivesOk()
    {
        Assert.Equal("OK", SendBatch("test4", "YOUR_PASSWORD")[0]);
    }

    [Fact]
    public void StatusSMS_GivesEachRecipientOfTheBatch()
    {
        string batchID = SendBatch("test4", "YOUR_PASSWORD")[1];
        // The batch is named by the company, a plus sign and the ID returned by the send, the same
        // form the example program uses.
        Cls_SMS.SMSStatus.STC_SMSStatus[] status = new Cls_SMS.SMSStatus().StatusSMS("test4", "YOUR_PASSWORD", Url, "LORRANEX", "LORRANEX+" + batchID);
        Assert.Equal(new[] { "+989121234567", "+989351112233" }, Array.ConvertAll(status, s => s.ReceiveNumber));
        Assert.Equal(new[] { "DELIVERED", "DELIVERED" }, Array.ConvertAll(status, s => s.DeliveryStatus));
    }

    [Fact]
    public void Sends_EachMessageAsTyped()
    {
        StringWriter printed = new StringWriter();
        // The gateway runs in this process and prints each recipient and message, so redirecting
        // Console captures what arrived. Plain text past U+00FF would arrive as ?, so the Persian
        // line can only come through intact if it is sent as binary.
        Console.SetOut(printed);
        Cls_SMS.SMSSend send = new Cls_SMS.SMSSend();
        send.SendSMS_Single("if a[b[0]]>1", "09121234567", "10004", "test4", "YOUR_PASSWORD", Url, "LORRANEX", false);
        foreach (string message in new[] { "if a[b[0]]>1", "Hi سلام" })
            send.SendSMS_Batch(message, new[] { "09121234567" }, "10004", "test4", "YOUR_PASSWORD", Url, "LORRANEX", false);
        // Three lines are expected: one from the single send and one from each batch send.
        Assert.Equal(new[] { "+989121234567: if a[b[0]]>1", "+989121234567: if a[b[0]]>1", "+989121234567: Hi سلام" },
            printed.ToString().Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries));
    }

    [Fact]
    public void Refusals_GiveTheReasonTheErrorOrFalse()
    {
        // Zero credit against two recipients gives the gateway's own error text: 0 left, 2 needed.
        Assert.Equal("Not enough credit: 0 left, 2 needed", SendBatch("empty", "secret")[0]);
        // A wrong password makes the gateway answer 401; the batch result carries that in its
        // first entry and 0 as its ID.
        string[] wrongPassword = SendBatch("empty", "wrong");
        Assert.Contains("401", wrongPassword[0]);
        Assert.Equal("0", wrongPassword[1]);
        // The single send reports a refusal as the string False, not as an error text.
        Assert.Equal("False", new Cls_SMS.SMSSend().SendSMS_Single("Hello", "09121234567", "10004", "empty", "secret", Url, "LORRANEX", false).GetValue(0));
        // A refused credit query gives a fixed message rather than a number.
        Assert.Equal("Error Happened,Pleas Try Again!", new Cls_SMS.GetRemain().GetRemainCredit("empty", "wrong", "LORRANEX", Url));
    }

    [Fact]
    public void CorrectNumber_StripsEachPrefixAndAddsPlus98()
    {
        // Leading 0098, 098, +98, 98 or 0, and surrounding spaces, all end as +989121234567.
        foreach (string number in new[] { "00989121234567", "0989121234567", "+989121234567", "989121234567", "09121234567", " 9121234567 " })
            Assert.Equal("+989121234567", new Cls_SMS.SMSSend().correctNumber(number));
    }

    [Fact]
    public void ReadXML_GivesStatusOrigAddrAndTime()
    {
        string report = "<report><status>DELIVERED</status><origAddr><![CDATA[+9810004]]></origAddr>"
            + "<destAddr><![CDATA[+989121234567]]></destAddr><time>2026-12-14 10:00</time></report>";
        Assert.Equal(new[] { "DELIVERED", "+9810004", "2026-12-14 10:00" }, new Cls_SMS.SMSStatus().ReadXML(report, "09121234567"));
        // A FAILED entry for another number is put first, so the result shows that ReadXML picks
        // the entry by its destAddr, not by its position.
        string twoEntries = report.Replace("<report>", "<report><status>FAILED</status><origAddr><![CDATA[+9810005]]></origAddr>"
            + "<destAddr><![CDATA[+989351112233]]></destAddr><time>2026-12-14 09:00</time>");
        Assert.Equal(new[] { "DELIVERED", "+9810004", "2026-12-14 10:00" }, new Cls_SMS.SMSStatus().ReadXML(twoEntries, "09121234567"));
    }

    [Fact]
    public void C2Unicode_WritesFourHexDigitsACharacterAndDecodeUCS2ReadsThemBack()
    {
        string hex = new Cls_SMS.SMSSend().C2Unicode("Aس€");
        // A, س and € are U+0041, U+0633 and U+20AC, written as four hex digits each.
        Assert.Equal("0041063320AC", hex);
        Assert.Equal("Aس€", new Cls_SMS.SMSStatus().DecodeUCS2(hex));
    }
}
