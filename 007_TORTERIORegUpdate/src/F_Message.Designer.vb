<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_Message
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_Message))
Me.cmdRequestCompanyID = New System.Windows.Forms.Button
Me.txt_Code = New System.Windows.Forms.TextBox
Me.Label10 = New System.Windows.Forms.Label
Me.cmd_CopyClipboard = New System.Windows.Forms.Button
Me.txtCodes = New System.Windows.Forms.TextBox
Me.txt_Schutz = New System.Windows.Forms.TextBox
Me.txt_AppID = New System.Windows.Forms.TextBox
Me.cmd_Cancel = New System.Windows.Forms.Button
Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
Me.txt_kommentar = New System.Windows.Forms.TextBox
Me.txt_company = New System.Windows.Forms.TextBox
Me.txt_name = New System.Windows.Forms.TextBox
Me.txt_email = New System.Windows.Forms.TextBox
Me.txt_tel = New System.Windows.Forms.TextBox
Me.txt_date = New System.Windows.Forms.TextBox
Me.txt_version = New System.Windows.Forms.TextBox
Me.txt_Application = New System.Windows.Forms.TextBox
Me.cmd_send = New System.Windows.Forms.Button
Me.Label4 = New System.Windows.Forms.Label
Me.Label9 = New System.Windows.Forms.Label
Me.Label8 = New System.Windows.Forms.Label
Me.Label7 = New System.Windows.Forms.Label
Me.Label6 = New System.Windows.Forms.Label
Me.Label5 = New System.Windows.Forms.Label
Me.Label3 = New System.Windows.Forms.Label
Me.Label2 = New System.Windows.Forms.Label
Me.Label1 = New System.Windows.Forms.Label
Me.SuspendLayout()
'
'cmdRequestCompanyID
'
resources.ApplyResources(Me.cmdRequestCompanyID, "cmdRequestCompanyID")
Me.cmdRequestCompanyID.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdRequestCompanyID.Name = "cmdRequestCompanyID"
Me.ToolTip1.SetToolTip(Me.cmdRequestCompanyID, resources.GetString("cmdRequestCompanyID.ToolTip"))
Me.cmdRequestCompanyID.UseVisualStyleBackColor = True
'
'txt_Code
'
Me.txt_Code.AcceptsReturn = True
resources.ApplyResources(Me.txt_Code, "txt_Code")
Me.txt_Code.BackColor = System.Drawing.SystemColors.Window
Me.txt_Code.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txt_Code.ForeColor = System.Drawing.SystemColors.WindowText
Me.txt_Code.Name = "txt_Code"
Me.ToolTip1.SetToolTip(Me.txt_Code, resources.GetString("txt_Code.ToolTip"))
'
'Label10
'
resources.ApplyResources(Me.Label10, "Label10")
Me.Label10.BackColor = System.Drawing.SystemColors.Control
Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label10.Name = "Label10"
Me.ToolTip1.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
'
'cmd_CopyClipboard
'
resources.ApplyResources(Me.cmd_CopyClipboard, "cmd_CopyClipboard")
Me.cmd_CopyClipboard.Name = "cmd_CopyClipboard"
Me.ToolTip1.SetToolTip(Me.cmd_CopyClipboard, resources.GetString("cmd_CopyClipboard.ToolTip"))
Me.cmd_CopyClipboard.UseVisualStyleBackColor = True
'
'txtCodes
'
Me.txtCodes.AcceptsReturn = True
resources.ApplyResources(Me.txtCodes, "txtCodes")
Me.txtCodes.BackColor = System.Drawing.SystemColors.Window
Me.txtCodes.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txtCodes.ForeColor = System.Drawing.SystemColors.WindowText
Me.txtCodes.Name = "txtCodes"
Me.ToolTip1.SetToolTip(Me.txtCodes, resources.GetString("txtCodes.ToolTip"))
'
'txt_Schutz
'
Me.txt_Schutz.AcceptsReturn = True
resources.ApplyResources(Me.txt_Schutz, "txt_Schutz")
Me.txt_Schutz.BackColor = System.Drawing.Color.Red
Me.txt_Schutz.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txt_Schutz.ForeColor = System.Drawing.SystemColors.WindowText
Me.txt_Schutz.Name = "txt_Schutz"
Me.ToolTip1.SetToolTip(Me.txt_Schutz, resources.GetString("txt_Schutz.ToolTip"))
'
'txt_AppID
'
Me.txt_AppID.AcceptsReturn = True
resources.ApplyResources(Me.txt_AppID, "txt_AppID")
Me.txt_AppID.BackColor = System.Drawing.Color.Red
Me.txt_AppID.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txt_AppID.ForeColor = System.Drawing.SystemColors.WindowText
Me.txt_AppID.Name = "txt_AppID"
Me.ToolTip1.SetToolTip(Me.txt_AppID, resources.GetString("txt_AppID.ToolTip"))
'
'cmd_Cancel
'
resources.ApplyResources(Me.cmd_Cancel, "cmd_Cancel")
Me.cmd_Cancel.BackColor = System.Drawing.SystemColors.Control
Me.cmd_Cancel.Cursor = System.Windows.Forms.Cursors.Default
Me.cmd_Cancel.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmd_Cancel.Name = "cmd_Cancel"
Me.ToolTip1.SetToolTip(Me.cmd_Cancel, resources.GetString("cmd_Cancel.ToolTip"))
Me.cmd_Cancel.UseVisualStyleBackColor = False
'
'txt_kommentar
'
Me.txt_kommentar.AcceptsReturn = True
resources.ApplyResources(Me.txt_kommentar, "txt_kommentar")
Me.txt_kommentar.BackColor = System.Drawing.SystemColors.Window
Me.txt_kommentar.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txt_kommentar.ForeColor = System.Drawing.SystemColors.WindowText
Me.txt_kommentar.Name = "txt_kommentar"
Me.ToolTip1.SetToolTip(Me.txt_kommentar, resources.GetString("txt_kommentar.ToolTip"))
'
'txt_company
'
Me.txt_company.AcceptsReturn = True
resources.ApplyResources(Me.txt_company, "txt_company")
Me.txt_company.BackColor = System.Drawing.SystemColors.Window
Me.txt_company.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txt_company.ForeColor = System.Drawing.SystemColors.WindowText
Me.txt_company.Name = "txt_company"
Me.ToolTip1.SetToolTip(Me.txt_company, resources.GetString("txt_company.ToolTip"))
'
'txt_name
'
Me.txt_name.AcceptsReturn = True
resources.ApplyResources(Me.txt_name, "txt_name")
Me.txt_name.BackColor = System.Drawing.SystemColors.Window
Me.txt_name.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txt_name.ForeColor = System.Drawing.SystemColors.WindowText
Me.txt_name.Name = "txt_name"
Me.ToolTip1.SetToolTip(Me.txt_name, resources.GetString("txt_name.ToolTip"))
'
'txt_email
'
Me.txt_email.AcceptsReturn = True
resources.ApplyResources(Me.txt_email, "txt_email")
Me.txt_email.BackColor = System.Drawing.SystemColors.Window
Me.txt_email.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txt_email.ForeColor = System.Drawing.SystemColors.WindowText
Me.txt_email.Name = "txt_email"
Me.ToolTip1.SetToolTip(Me.txt_email, resources.GetString("txt_email.ToolTip"))
'
'txt_tel
'
Me.txt_tel.AcceptsReturn = True
resources.ApplyResources(Me.txt_tel, "txt_tel")
Me.txt_tel.BackColor = System.Drawing.SystemColors.Window
Me.txt_tel.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txt_tel.ForeColor = System.Drawing.SystemColors.WindowText
Me.txt_tel.Name = "txt_tel"
Me.ToolTip1.SetToolTip(Me.txt_tel, resources.GetString("txt_tel.ToolTip"))
'
'txt_date
'
Me.txt_date.AcceptsReturn = True
resources.ApplyResources(Me.txt_date, "txt_date")
Me.txt_date.BackColor = System.Drawing.SystemColors.Window
Me.txt_date.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txt_date.ForeColor = System.Drawing.SystemColors.WindowText
Me.txt_date.Name = "txt_date"
Me.ToolTip1.SetToolTip(Me.txt_date, resources.GetString("txt_date.ToolTip"))
'
'txt_version
'
Me.txt_version.AcceptsReturn = True
resources.ApplyResources(Me.txt_version, "txt_version")
Me.txt_version.BackColor = System.Drawing.SystemColors.Window
Me.txt_version.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txt_version.ForeColor = System.Drawing.SystemColors.WindowText
Me.txt_version.Name = "txt_version"
Me.ToolTip1.SetToolTip(Me.txt_version, resources.GetString("txt_version.ToolTip"))
'
'txt_Application
'
Me.txt_Application.AcceptsReturn = True
resources.ApplyResources(Me.txt_Application, "txt_Application")
Me.txt_Application.BackColor = System.Drawing.SystemColors.Window
Me.txt_Application.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txt_Application.ForeColor = System.Drawing.SystemColors.WindowText
Me.txt_Application.Name = "txt_Application"
Me.ToolTip1.SetToolTip(Me.txt_Application, resources.GetString("txt_Application.ToolTip"))
'
'cmd_send
'
resources.ApplyResources(Me.cmd_send, "cmd_send")
Me.cmd_send.BackColor = System.Drawing.SystemColors.Control
Me.cmd_send.Cursor = System.Windows.Forms.Cursors.Default
Me.cmd_send.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmd_send.Name = "cmd_send"
Me.ToolTip1.SetToolTip(Me.cmd_send, resources.GetString("cmd_send.ToolTip"))
Me.cmd_send.UseVisualStyleBackColor = False
'
'Label4
'
resources.ApplyResources(Me.Label4, "Label4")
Me.Label4.BackColor = System.Drawing.SystemColors.Control
Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label4.Name = "Label4"
Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
'
'Label9
'
resources.ApplyResources(Me.Label9, "Label9")
Me.Label9.BackColor = System.Drawing.SystemColors.Control
Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label9.Name = "Label9"
Me.ToolTip1.SetToolTip(Me.Label9, resources.GetString("Label9.ToolTip"))
'
'Label8
'
resources.ApplyResources(Me.Label8, "Label8")
Me.Label8.BackColor = System.Drawing.SystemColors.Control
Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label8.Name = "Label8"
Me.ToolTip1.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
'
'Label7
'
resources.ApplyResources(Me.Label7, "Label7")
Me.Label7.BackColor = System.Drawing.SystemColors.Control
Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label7.Name = "Label7"
Me.ToolTip1.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
'
'Label6
'
resources.ApplyResources(Me.Label6, "Label6")
Me.Label6.BackColor = System.Drawing.SystemColors.Control
Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label6.Name = "Label6"
Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
'
'Label5
'
resources.ApplyResources(Me.Label5, "Label5")
Me.Label5.BackColor = System.Drawing.SystemColors.Control
Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label5.Name = "Label5"
Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
'
'Label3
'
resources.ApplyResources(Me.Label3, "Label3")
Me.Label3.BackColor = System.Drawing.SystemColors.Control
Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label3.Name = "Label3"
Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
'
'Label2
'
resources.ApplyResources(Me.Label2, "Label2")
Me.Label2.BackColor = System.Drawing.SystemColors.Control
Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label2.Name = "Label2"
Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
'
'Label1
'
resources.ApplyResources(Me.Label1, "Label1")
Me.Label1.BackColor = System.Drawing.SystemColors.Control
Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label1.Name = "Label1"
Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
'
'F_Message
'
resources.ApplyResources(Me, "$this")
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
Me.Controls.Add(Me.cmdRequestCompanyID)
Me.Controls.Add(Me.txt_Code)
Me.Controls.Add(Me.Label10)
Me.Controls.Add(Me.cmd_CopyClipboard)
Me.Controls.Add(Me.txtCodes)
Me.Controls.Add(Me.txt_Schutz)
Me.Controls.Add(Me.txt_AppID)
Me.Controls.Add(Me.cmd_Cancel)
Me.Controls.Add(Me.cmd_send)
Me.Controls.Add(Me.txt_kommentar)
Me.Controls.Add(Me.txt_company)
Me.Controls.Add(Me.txt_name)
Me.Controls.Add(Me.txt_email)
Me.Controls.Add(Me.txt_tel)
Me.Controls.Add(Me.txt_date)
Me.Controls.Add(Me.txt_version)
Me.Controls.Add(Me.txt_Application)
Me.Controls.Add(Me.Label4)
Me.Controls.Add(Me.Label9)
Me.Controls.Add(Me.Label8)
Me.Controls.Add(Me.Label7)
Me.Controls.Add(Me.Label6)
Me.Controls.Add(Me.Label5)
Me.Controls.Add(Me.Label3)
Me.Controls.Add(Me.Label2)
Me.Controls.Add(Me.Label1)
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
Me.Name = "F_Message"
Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
Me.ResumeLayout(False)
Me.PerformLayout()

End Sub
	Friend WithEvents cmdRequestCompanyID As System.Windows.Forms.Button
    Public WithEvents txt_Code As System.Windows.Forms.TextBox
    Public WithEvents Label10 As System.Windows.Forms.Label
	Friend WithEvents cmd_CopyClipboard As System.Windows.Forms.Button
    Public WithEvents txtCodes As System.Windows.Forms.TextBox
    Public WithEvents txt_Schutz As System.Windows.Forms.TextBox
    Public WithEvents txt_AppID As System.Windows.Forms.TextBox
	Public WithEvents cmd_Cancel As System.Windows.Forms.Button
	Public WithEvents cmd_send As System.Windows.Forms.Button
    Public WithEvents txt_kommentar As System.Windows.Forms.TextBox
    Public WithEvents txt_company As System.Windows.Forms.TextBox
    Public WithEvents txt_name As System.Windows.Forms.TextBox
    Public WithEvents txt_email As System.Windows.Forms.TextBox
    Public WithEvents txt_tel As System.Windows.Forms.TextBox
    Public WithEvents txt_date As System.Windows.Forms.TextBox
    Public WithEvents txt_version As System.Windows.Forms.TextBox
    Public WithEvents txt_Application As System.Windows.Forms.TextBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
#End Region
End Class
