' Each of Form1's jobs, as a user runs it: fill the fields, click the button, read the labels.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Port 2061 differs from the 2062 used by Cls_SMSTests, so the gateways of the two test
    ''' classes can run at the same time.
    ''' </summary>
    Private ReadOnly Gateway As Gateway
    Private ReadOnly Form As New Form1()

    Public Sub New()
        Dim accounts As String = Path.GetTempFileName()
        ' The account gets a credit of 1000, which GetRemain_ShowsTheCredit expects at the start
        ' of lblRemain.
        File.WriteAllText(accounts, "test4 YOUR_PASSWORD LORRANEX 1000")
        Gateway = New Gateway(2061, accounts)
        Gateway.Start()
        Form.Show()
        ' The port in this URL must match the one the gateway was started on, or every click
        ' fails.
        Field("txtIPAddress").Text = "http://127.0.0.1:2061/CPSMSService/Access"
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own form and gateway and
    ''' shuts them down here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        Gateway.Stop()
    End Sub

    Private Function Field(name As String) As Control
        ' Passing True searches nested containers as well. If no control has that name, indexing 0
        ' throws.
        Return Form.Controls.Find(name, True)(0)
    End Function

    ''' <summary>
    ''' Batch sends take several numbers in one comma-separated string.
    ''' </summary>
    Private Sub Send(button As String, mobiles As String)
        Field("txtMobile").Text = mobiles
        Field("txtMessage").Text = "سلام"
        DirectCast(Field(button), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub GetRemain_ShowsTheCredit()
        DirectCast(Field("btn_Remain"), Button).PerformClick()
        Assert.StartsWith("1000 ", Field("lblRemain").Text)
    End Sub

    <Fact>
    Public Sub SendSingle_ShowsTrueAndABatchId()
        Send("btn_SendSingle", "09121234567")
        Assert.Equal("True", Field("lblReturnValue").Text)
        Assert.Matches("^[0-9]{15,17}$", Field("lblBatchId").Text)
    End Sub

    <Fact>
    Public Sub SendBatch_ShowsOk()
        Send("btn_SendBatch", "09121234567,09351112233")
        Assert.Equal("OK", Field("lblReturnValue").Text)
    End Sub

    <Fact>
    Public Sub Status_ShowsEachRecipientOfTheLastSend()
        Send("btn_SendBatch", "09121234567,09351112233")
        ' Status reports on the last send made by this same form instance, with each number
        ' rewritten to the +98 form.
        DirectCast(Field("btn_Status"), Button).PerformClick()
        Assert.Equal("+989121234567:DELIVERED;+989351112233:DELIVERED;", Field("lblStatus").Text)
    End Sub
End Class
