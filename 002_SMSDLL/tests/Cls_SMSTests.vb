' The rules and error paths that Form1's jobs rest on, against the gateway stand-in.
Public Class Cls_SMSTests
    Implements IDisposable

    ''' <summary>
    ''' The port in this URL must match the one the gateway is started on in New.
    ''' </summary>
    Private Const Url As String = "http://127.0.0.1:2062/CPSMSService/Access"
    Private ReadOnly Gateway As Gateway

    Public Sub New()
        Dim accounts As String = Path.GetTempFileName()
        ' The second account, "empty", has no credit and is the one the refusal and failure tests
        ' use.
        File.WriteAllText(accounts, "test4 YOUR_PASSWORD LORRANEX 1000" & vbLf & "empty secret LORRANEX 0")
        Gateway = New Gateway(2062, accounts)
        Gateway.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Gateway.Stop()
    End Sub

    <Fact>
    Public Sub SendSMS_Batch_GivesTheReasonForARefusal()
        Dim send As New SMSDLL.Cls_SMS.SMSSend()
        ' One recipient needs 1 credit and the account has 0, so element 0 carries the refusal
        ' text instead of a result.
        Dim noCredit As String() = send.SendSMS_Batch("Hello", {"09121234567"}, "10004", "empty", "secret", Url, "LORRANEX", False)
        Assert.Equal("Not enough credit: 0 left, 1 needed", noCredit(0))
        ' A wrong password gives the HTTP 401 text in element 0 and "0" in element 1.
        Dim wrongPassword As String() = send.SendSMS_Batch("Hello", {"09121234567"}, "10004", "empty", "wrong", Url, "LORRANEX", False)
        Assert.Contains("401", wrongPassword(0))
        Assert.Equal("0", wrongPassword(1))
    End Sub

    <Fact>
    Public Sub Sends_EachMessageAsTyped()
        Dim printed As New StringWriter()
        ' Console output is captured so the text of each accepted message can be compared line by
        ' line.
        Console.SetOut(printed)
        Dim send As New SMSDLL.Cls_SMS.SMSSend()
        send.SendSMS_Single("if a[b[0]]>1", "09121234567", "10004", "test4", "YOUR_PASSWORD", Url, "LORRANEX", False)
        ' Brackets, a '>' and mixed Latin and Arabic script check that the text is sent unchanged
        ' by both the single and the batch path.
        For Each message As String In {"if a[b[0]]>1", "Hi سلام"}
            send.SendSMS_Batch(message, {"09121234567"}, "10004", "test4", "YOUR_PASSWORD", Url, "LORRANEX", False)
        Next
        ' Three lines in call order are expected: one from the single send, then one per batch.
        ' RemoveEmptyEntries drops the empty piece after the final newline.
        Assert.Equal({"+989121234567: if a[b[0]]>1", "+989121234567: if a[b[0]]>1", "+989121234567: Hi سلام"},
                     printed.ToString().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub SendSMS_Single_IsFalseWithoutCheckOk()
        ' Without enough credit the check does not pass, so element 0 is the text "False".
        Dim result As Array = New SMSDLL.Cls_SMS.SMSSend().SendSMS_Single("Hello", "09121234567", "10004", "empty", "secret", Url, "LORRANEX", False)
        Assert.Equal("False", result(0))
    End Sub

    <Fact>
    Public Sub GetRemainCredit_GivesTheFixedTextOnAWrongPassword()
        ' A failed login gives this fixed message and throws no exception.
        Assert.Equal("Error Happened,Pleas Try Again!", New SMSDLL.Cls_SMS.GetRemain().GetRemainCredit("empty", "wrong", "LORRANEX", Url))
    End Sub

    <Fact>
    Public Sub CorrectNumber_StripsEachPrefixAndAddsPlus98()
        Dim send As New SMSDLL.Cls_SMS.SMSSend()
        ' Each input reduces to the same digits: 0098, 098, +98, 98 or a leading 0 is stripped,
        ' the spaces are trimmed, and +98 is added.
        For Each number As String In {"00989121234567", "0989121234567", "+989121234567", "989121234567", "09121234567", " 9121234567 "}
            Assert.Equal("+989121234567", send.correctNumber(number))
        Next
    End Sub

    <Fact>
    Public Sub ReadXML_ReturnsStatusOrigAddrAndTime()
        Dim report As String = "<report><status>DELIVERED</status><origAddr><![CDATA[+9810004]]></origAddr>" &
            "<destAddr><![CDATA[+989121234567]]></destAddr><time>2026-12-14 10:00</time></report>"
        ' The local-form number is matched against destAddr, and status, origAddr and time come
        ' back in that order.
        Assert.Equal({"DELIVERED", "+9810004", "2026-12-14 10:00"}, New SMSDLL.Cls_SMS.SMSStatus().ReadXML(report, "09121234567"))
        ' A FAILED entry for another number is placed first, so the match has to come from
        ' destAddr and not from the entry's position.
        Dim twoEntries As String = report.Replace("<report>", "<report><status>FAILED</status><origAddr><![CDATA[+9810005]]></origAddr>" &
            "<destAddr><![CDATA[+989351112233]]></destAddr><time>2026-12-14 09:00</time>")
        Assert.Equal({"DELIVERED", "+9810004", "2026-12-14 10:00"}, New SMSDLL.Cls_SMS.SMSStatus().ReadXML(twoEntries, "09121234567"))
    End Sub

    <Fact>
    Public Sub C2Unicode_WritesFourHexDigitsACharacterAndDecodeUCS2ReadsThemBack()
        Dim hex As String = New SMSDLL.Cls_SMS.SMSSend().C2Unicode("Aس€")
        ' Each character gives its code as four uppercase hex digits: A is 0041, س is 0633 and €
        ' is 20AC, joined into one string.
        Assert.Equal("0041063320AC", hex)
        Assert.Equal("Aس€", New SMSDLL.Cls_SMS.SMSStatus().DecodeUCS2(hex))
    End Sub
End Class
