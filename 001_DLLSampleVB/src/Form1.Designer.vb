<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.panel4 = New System.Windows.Forms.Panel
        Me.lblStatus = New System.Windows.Forms.Label
        Me.label12 = New System.Windows.Forms.Label
        Me.lblBatchId = New System.Windows.Forms.Label
        Me.btn_Status = New System.Windows.Forms.Button
        Me.panel3 = New System.Windows.Forms.Panel
        Me.lblReturnValue = New System.Windows.Forms.Label
        Me.chkFlash = New System.Windows.Forms.CheckBox
        Me.txtMessage = New System.Windows.Forms.TextBox
        Me.label10 = New System.Windows.Forms.Label
        Me.txtMobile = New System.Windows.Forms.TextBox
        Me.label9 = New System.Windows.Forms.Label
        Me.btn_SendBatch = New System.Windows.Forms.Button
        Me.btn_SendSingle = New System.Windows.Forms.Button
        Me.panel2 = New System.Windows.Forms.Panel
        Me.btn_Remain = New System.Windows.Forms.Button
        Me.label1 = New System.Windows.Forms.Label
        Me.lblRemain = New System.Windows.Forms.Label
        Me.panel1 = New System.Windows.Forms.Panel
        Me.label3 = New System.Windows.Forms.Label
        Me.txtNumber = New System.Windows.Forms.TextBox
        Me.txtIPAddress = New System.Windows.Forms.TextBox
        Me.label7 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtCompany = New System.Windows.Forms.TextBox
        Me.txtUsername = New System.Windows.Forms.TextBox
        Me.label4 = New System.Windows.Forms.Label
        Me.label5 = New System.Windows.Forms.Label
        Me.label6 = New System.Windows.Forms.Label
        Me.panel4.SuspendLayout()
        Me.panel3.SuspendLayout()
        Me.panel2.SuspendLayout()
        Me.panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'panel4
        '
        Me.panel4.Controls.Add(Me.lblStatus)
        Me.panel4.Controls.Add(Me.label12)
        Me.panel4.Controls.Add(Me.lblBatchId)
        Me.panel4.Controls.Add(Me.btn_Status)
        Me.panel4.Location = New System.Drawing.Point(11, 372)
        Me.panel4.Name = "panel4"
        Me.panel4.Size = New System.Drawing.Size(368, 120)
        Me.panel4.TabIndex = 7
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(8, 57)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblStatus.Size = New System.Drawing.Size(357, 52)
        Me.lblStatus.TabIndex = 15
        '
        'label12
        '
        Me.label12.AutoSize = True
        Me.label12.Location = New System.Drawing.Point(5, 11)
        Me.label12.Name = "label12"
        Me.label12.Size = New System.Drawing.Size(44, 13)
        Me.label12.TabIndex = 14
        Me.label12.Text = "BatchId"
        '
        'lblBatchId
        '
        Me.lblBatchId.Location = New System.Drawing.Point(87, 11)
        Me.lblBatchId.Name = "lblBatchId"
        Me.lblBatchId.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblBatchId.Size = New System.Drawing.Size(163, 20)
        Me.lblBatchId.TabIndex = 5
        '
        'btn_Status
        '
        Me.btn_Status.Location = New System.Drawing.Point(290, 13)
        Me.btn_Status.Name = "btn_Status"
        Me.btn_Status.Size = New System.Drawing.Size(75, 23)
        Me.btn_Status.TabIndex = 0
        Me.btn_Status.Text = "Status"
        Me.btn_Status.UseVisualStyleBackColor = True
        '
        'panel3
        '
        Me.panel3.Controls.Add(Me.lblReturnValue)
        Me.panel3.Controls.Add(Me.chkFlash)
        Me.panel3.Controls.Add(Me.txtMessage)
        Me.panel3.Controls.Add(Me.label10)
        Me.panel3.Controls.Add(Me.txtMobile)
        Me.panel3.Controls.Add(Me.label9)
        Me.panel3.Controls.Add(Me.btn_SendBatch)
        Me.panel3.Controls.Add(Me.btn_SendSingle)
        Me.panel3.Location = New System.Drawing.Point(11, 238)
        Me.panel3.Name = "panel3"
        Me.panel3.Size = New System.Drawing.Size(368, 128)
        Me.panel3.TabIndex = 6
        '
        'lblReturnValue
        '
        Me.lblReturnValue.Location = New System.Drawing.Point(6, 96)
        Me.lblReturnValue.Name = "lblReturnValue"
        Me.lblReturnValue.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblReturnValue.Size = New System.Drawing.Size(278, 24)
        Me.lblReturnValue.TabIndex = 18
        '
        'chkFlash
        '
        Me.chkFlash.AutoSize = True
        Me.chkFlash.Location = New System.Drawing.Point(292, 12)
        Me.chkFlash.Name = "chkFlash"
        Me.chkFlash.Size = New System.Drawing.Size(51, 17)
        Me.chkFlash.TabIndex = 2
        Me.chkFlash.Text = "Flash"
        Me.chkFlash.UseVisualStyleBackColor = True
        '
        'txtMessage
        '
        Me.txtMessage.Location = New System.Drawing.Point(86, 37)
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Size = New System.Drawing.Size(197, 50)
        Me.txtMessage.TabIndex = 1
        '
        'label10
        '
        Me.label10.AutoSize = True
        Me.label10.Location = New System.Drawing.Point(5, 48)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(74, 13)
        Me.label10.TabIndex = 15
        Me.label10.Text = "Message Text"
        '
        'txtMobile
        '
        Me.txtMobile.Location = New System.Drawing.Point(87, 11)
        Me.txtMobile.Name = "txtMobile"
        Me.txtMobile.Size = New System.Drawing.Size(197, 20)
        Me.txtMobile.TabIndex = 0
        '
        'label9
        '
        Me.label9.AutoSize = True
        Me.label9.Location = New System.Drawing.Point(5, 15)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(38, 13)
        Me.label9.TabIndex = 13
        Me.label9.Text = "Mobile"
        '
        'btn_SendBatch
        '
        Me.btn_SendBatch.Location = New System.Drawing.Point(290, 66)
        Me.btn_SendBatch.Name = "btn_SendBatch"
        Me.btn_SendBatch.Size = New System.Drawing.Size(75, 23)
        Me.btn_SendBatch.TabIndex = 4
        Me.btn_SendBatch.Text = "Send Batch"
        Me.btn_SendBatch.UseVisualStyleBackColor = True
        '
        'btn_SendSingle
        '
        Me.btn_SendSingle.Location = New System.Drawing.Point(290, 38)
        Me.btn_SendSingle.Name = "btn_SendSingle"
        Me.btn_SendSingle.Size = New System.Drawing.Size(75, 23)
        Me.btn_SendSingle.TabIndex = 3
        Me.btn_SendSingle.Text = "Send Single"
        Me.btn_SendSingle.UseVisualStyleBackColor = True
        '
        'panel2
        '
        Me.panel2.Controls.Add(Me.btn_Remain)
        Me.panel2.Controls.Add(Me.label1)
        Me.panel2.Controls.Add(Me.lblRemain)
        Me.panel2.Location = New System.Drawing.Point(11, 197)
        Me.panel2.Name = "panel2"
        Me.panel2.Size = New System.Drawing.Size(368, 35)
        Me.panel2.TabIndex = 5
        '
        'btn_Remain
        '
        Me.btn_Remain.Location = New System.Drawing.Point(290, 6)
        Me.btn_Remain.Name = "btn_Remain"
        Me.btn_Remain.Size = New System.Drawing.Size(75, 23)
        Me.btn_Remain.TabIndex = 1
        Me.btn_Remain.Text = "GetRemain"
        Me.btn_Remain.UseVisualStyleBackColor = True
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.ForeColor = System.Drawing.Color.DarkGreen
        Me.label1.Location = New System.Drawing.Point(5, 10)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(52, 14)
        Me.label1.TabIndex = 3
        Me.label1.Text = "Remain"
        '
        'lblRemain
        '
        Me.lblRemain.Location = New System.Drawing.Point(87, 6)
        Me.lblRemain.Name = "lblRemain"
        Me.lblRemain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblRemain.Size = New System.Drawing.Size(163, 20)
        Me.lblRemain.TabIndex = 0
        '
        'panel1
        '
        Me.panel1.Controls.Add(Me.label3)
        Me.panel1.Controls.Add(Me.txtNumber)
        Me.panel1.Controls.Add(Me.txtIPAddress)
        Me.panel1.Controls.Add(Me.label7)
        Me.panel1.Controls.Add(Me.txtPassword)
        Me.panel1.Controls.Add(Me.txtCompany)
        Me.panel1.Controls.Add(Me.txtUsername)
        Me.panel1.Controls.Add(Me.label4)
        Me.panel1.Controls.Add(Me.label5)
        Me.panel1.Controls.Add(Me.label6)
        Me.panel1.Location = New System.Drawing.Point(12, 12)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(368, 178)
        Me.panel1.TabIndex = 4
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Location = New System.Drawing.Point(5, 14)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(58, 13)
        Me.label3.TabIndex = 8
        Me.label3.Text = "IP Address"
        '
        'txtNumber
        '
        Me.txtNumber.Location = New System.Drawing.Point(87, 144)
        Me.txtNumber.Name = "txtNumber"
        Me.txtNumber.Size = New System.Drawing.Size(266, 20)
        Me.txtNumber.TabIndex = 5
        Me.txtNumber.Text = "10004"
        '
        'txtIPAddress
        '
        Me.txtIPAddress.Location = New System.Drawing.Point(87, 10)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(266, 20)
        Me.txtIPAddress.TabIndex = 0
        Me.txtIPAddress.Text = "http://192.168.100.8:2055/CPSMSService/Access"
        '
        'label7
        '
        Me.label7.AutoSize = True
        Me.label7.Location = New System.Drawing.Point(5, 148)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(44, 13)
        Me.label7.TabIndex = 14
        Me.label7.Text = "Number"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(87, 82)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(266, 20)
        Me.txtPassword.TabIndex = 2
        Me.txtPassword.Text = "YOUR_PASSWORD"
        '
        'txtCompany
        '
        Me.txtCompany.Location = New System.Drawing.Point(87, 113)
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.Size = New System.Drawing.Size(266, 20)
        Me.txtCompany.TabIndex = 3
        Me.txtCompany.Text = "LORRANEX"
        '
        'txtUsername
        '
        Me.txtUsername.Location = New System.Drawing.Point(87, 46)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(266, 20)
        Me.txtUsername.TabIndex = 1
        Me.txtUsername.Text = "test4"
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Location = New System.Drawing.Point(5, 117)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(51, 13)
        Me.label4.TabIndex = 12
        Me.label4.Text = "Company"
        '
        'label5
        '
        Me.label5.AutoSize = True
        Me.label5.Location = New System.Drawing.Point(5, 86)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(53, 13)
        Me.label5.TabIndex = 10
        Me.label5.Text = "Password"
        '
        'label6
        '
        Me.label6.AutoSize = True
        Me.label6.Location = New System.Drawing.Point(5, 50)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(55, 13)
        Me.label6.TabIndex = 11
        Me.label6.Text = "Username"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(392, 498)
        Me.Controls.Add(Me.panel4)
        Me.Controls.Add(Me.panel3)
        Me.Controls.Add(Me.panel2)
        Me.Controls.Add(Me.panel1)
        Me.Name = "Form1"
        Me.Text = "Lorranex Midelix Belsavo SMS Services"
        Me.panel4.ResumeLayout(False)
        Me.panel4.PerformLayout()
        Me.panel3.ResumeLayout(False)
        Me.panel3.PerformLayout()
        Me.panel2.ResumeLayout(False)
        Me.panel2.PerformLayout()
        Me.panel1.ResumeLayout(False)
        Me.panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents panel4 As System.Windows.Forms.Panel
    Private WithEvents lblStatus As System.Windows.Forms.Label
    Private WithEvents label12 As System.Windows.Forms.Label
    Private WithEvents lblBatchId As System.Windows.Forms.Label
    Private WithEvents btn_Status As System.Windows.Forms.Button
    Private WithEvents panel3 As System.Windows.Forms.Panel
    Private WithEvents lblReturnValue As System.Windows.Forms.Label
    Private WithEvents chkFlash As System.Windows.Forms.CheckBox
    Private WithEvents txtMessage As System.Windows.Forms.TextBox
    Private WithEvents label10 As System.Windows.Forms.Label
    Private WithEvents txtMobile As System.Windows.Forms.TextBox
    Private WithEvents label9 As System.Windows.Forms.Label
    Private WithEvents btn_SendBatch As System.Windows.Forms.Button
    Private WithEvents btn_SendSingle As System.Windows.Forms.Button
    Private WithEvents panel2 As System.Windows.Forms.Panel
    Private WithEvents btn_Remain As System.Windows.Forms.Button
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents lblRemain As System.Windows.Forms.Label
    Private WithEvents panel1 As System.Windows.Forms.Panel
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents txtNumber As System.Windows.Forms.TextBox
    Private WithEvents txtIPAddress As System.Windows.Forms.TextBox
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents txtPassword As System.Windows.Forms.TextBox
    Private WithEvents txtCompany As System.Windows.Forms.TextBox
    Private WithEvents txtUsername As System.Windows.Forms.TextBox
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents label6 As System.Windows.Forms.Label

End Class
