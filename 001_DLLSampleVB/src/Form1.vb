' Wires form buttons to SMSDLL calls that query remaining credit, send one message or a batch, and
' report delivery status. Each handler reads credentials, company and server address from text
' boxes and shows results in labels. The send handlers put the returned batch id into lblBatchId,
' which the status handler then reads, so a status query only makes sense after a send.
Imports SMSDLL
Public Class Form1
    Private batch As String = ""
    Private Sub btn_Remain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Remain.Click
        Dim remain As New Cls_SMS.GetRemain()
        Dim Value As String = remain.GetRemainCredit(txtUsername.Text, txtPassword.Text, txtCompany.Text, txtIPAddress.Text)
        lblRemain.Text = Value & " عدد پيامك  "
    End Sub

    Private Sub btn_SendSingle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SendSingle.Click
        Dim sender_number As New Cls_SMS.SMSSend()
        Dim Value() As String = sender_number.SendSMS_Single(txtMessage.Text, txtMobile.Text, txtNumber.Text, txtUsername.Text, txtPassword.Text, txtIPAddress.Text, txtCompany.Text, chkFlash.Checked)
        ' Element 1 of the returned array is shown as the batch id and element 0 as the return
        ' value.
        lblBatchId.Text = Value(1)
        lblReturnValue.Text = Value(0)
    End Sub

    Private Sub btn_SendBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SendBatch.Click
        Dim sender_group As New Cls_SMS.SMSSend()
        ' No trimming is done, so "a, b" keeps a leading space on "b", and an empty box yields one
        ' empty receiver.
        Dim Receivers As String() = txtMobile.Text.Split(",")
        Dim Value() As String = sender_group.SendSMS_Batch(txtMessage.Text, Receivers, txtNumber.Text, txtUsername.Text, txtPassword.Text, txtIPAddress.Text, txtCompany.Text, chkFlash.Checked)
        lblBatchId.Text = Value(1)
        lblReturnValue.Text = Value(0)
    End Sub

    Private Sub btn_Status_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Status.Click
        Dim status As New Cls_SMS.SMSStatus()
        ' The status key is the company name, a plus sign and the batch id from the last send,
        ' e.g. "LORRANEX+123". Before any send, the id part is empty.
        Dim Value As Array = status.StatusSMS(txtUsername.Text, txtPassword.Text, txtIPAddress.Text, txtCompany.Text, txtCompany.Text & "+" & lblBatchId.Text)
        Dim result As String = String.Empty
        Dim tmpdata As Cls_SMS.SMSStatus.STC_SMSStatus
        For ct As Integer = 0 To Value.Length - 1
            ' Each entry adds "number:status;" to the text, e.g. two entries give "A:1;B:2;".
            tmpdata = Value(ct)
            result &= tmpdata.ReceiveNumber & ":" & tmpdata.DeliveryStatus & ";"
        Next
        lblStatus.Text = result
    End Sub
    ''' <summary>
    ''' Turns each UTF-16 character into four uppercase hex digits, e.g. "A" becomes "0041".
    ''' </summary>
    Private Function EncodeUCS2(ByVal Content As String) As String
        ' On any error, the input comes back unchanged.
        On Error GoTo NEW_CODING
        Dim str As String = Content
        Dim X As Integer, RS As String
        RS = ""
        For X = 1 To Len(str)
            RS = RS & Format(AscW(Mid(str, X, 1)), "X4")
        Next X
        Return RS
NEW_CODING:
        Return str
    End Function
End Class
