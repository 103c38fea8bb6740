<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_Main
    Inherits System.Windows.Forms.Form

    'Form은 Dispose를 재정의하여 구성 요소 목록을 정리합니다.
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

    'Windows Form 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer

    '참고: 다음 프로시저는 Windows Form 디자이너에 필요합니다.
    '수정하려면 Windows Form 디자이너를 사용하십시오.  
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TXT_LocalIP = New System.Windows.Forms.TextBox()
        Me.TXT_LocalPort = New System.Windows.Forms.TextBox()
        Me.TXT_Comm = New System.Windows.Forms.TextBox()
        Me.CMD_StartService = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TXT_LocalIP
        '
        Me.TXT_LocalIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_LocalIP.Location = New System.Drawing.Point(3, 6)
        Me.TXT_LocalIP.Name = "TXT_LocalIP"
        Me.TXT_LocalIP.Size = New System.Drawing.Size(103, 20)
        Me.TXT_LocalIP.TabIndex = 0
        Me.TXT_LocalIP.Text = "192.168.251.100"
        Me.TXT_LocalIP.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TXT_LocalPort
        '
        Me.TXT_LocalPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_LocalPort.Location = New System.Drawing.Point(112, 6)
        Me.TXT_LocalPort.Name = "TXT_LocalPort"
        Me.TXT_LocalPort.Size = New System.Drawing.Size(37, 20)
        Me.TXT_LocalPort.TabIndex = 1
        Me.TXT_LocalPort.Text = "8000"
        Me.TXT_LocalPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TXT_Comm
        '
        Me.TXT_Comm.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_Comm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_Comm.Location = New System.Drawing.Point(3, 28)
        Me.TXT_Comm.Multiline = True
        Me.TXT_Comm.Name = "TXT_Comm"
        Me.TXT_Comm.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TXT_Comm.Size = New System.Drawing.Size(582, 208)
        Me.TXT_Comm.TabIndex = 2
        '
        'CMD_StartService
        '
        Me.CMD_StartService.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CMD_StartService.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_StartService.Location = New System.Drawing.Point(3, 238)
        Me.CMD_StartService.Name = "CMD_StartService"
        Me.CMD_StartService.Size = New System.Drawing.Size(143, 22)
        Me.CMD_StartService.TabIndex = 3
        Me.CMD_StartService.Text = "Start Service"
        Me.CMD_StartService.UseVisualStyleBackColor = True
        '
        'F_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(588, 262)
        Me.Controls.Add(Me.CMD_StartService)
        Me.Controls.Add(Me.TXT_Comm)
        Me.Controls.Add(Me.TXT_LocalPort)
        Me.Controls.Add(Me.TXT_LocalIP)
        Me.Name = "F_Main"
        Me.Text = "TORTERIO.AdobeRemoteService.Server"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TXT_LocalIP As System.Windows.Forms.TextBox
    Friend WithEvents TXT_LocalPort As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Comm As System.Windows.Forms.TextBox
    Friend WithEvents CMD_StartService As System.Windows.Forms.Button

End Class
