<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_EnterRegCode
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_EnterRegCode))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtCodes = New System.Windows.Forms.TextBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.cmd_Activate = New System.Windows.Forms.Button()
        Me.cmd_Cancel = New System.Windows.Forms.Button()
        Me.txtCode = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtCodes
        '
        Me.txtCodes.AcceptsReturn = True
        Me.txtCodes.BackColor = System.Drawing.SystemColors.Window
        Me.txtCodes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCodes.Enabled = False
        Me.txtCodes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCodes.Location = New System.Drawing.Point(54, 9)
        Me.txtCodes.MaxLength = 0
        Me.txtCodes.Multiline = True
        Me.txtCodes.Name = "txtCodes"
        Me.txtCodes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCodes.Size = New System.Drawing.Size(273, 59)
        Me.txtCodes.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.txtCodes, "Firmenname")
        '
        'txtName
        '
        Me.txtName.AcceptsReturn = True
        Me.txtName.BackColor = System.Drawing.SystemColors.Window
        Me.txtName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtName.Location = New System.Drawing.Point(54, 78)
        Me.txtName.MaxLength = 0
        Me.txtName.Name = "txtName"
        Me.txtName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtName.Size = New System.Drawing.Size(273, 20)
        Me.txtName.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.txtName, "Name der Anwendung")
        '
        'cmd_Activate
        '
        Me.cmd_Activate.BackColor = System.Drawing.SystemColors.Control
        Me.cmd_Activate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmd_Activate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmd_Activate.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmd_Activate.Location = New System.Drawing.Point(237, 126)
        Me.cmd_Activate.Name = "cmd_Activate"
        Me.cmd_Activate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmd_Activate.Size = New System.Drawing.Size(90, 27)
        Me.cmd_Activate.TabIndex = 12
        Me.cmd_Activate.Text = "Aktivieren"
        Me.cmd_Activate.UseVisualStyleBackColor = False
        '
        'cmd_Cancel
        '
        Me.cmd_Cancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmd_Cancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmd_Cancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmd_Cancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmd_Cancel.Location = New System.Drawing.Point(142, 126)
        Me.cmd_Cancel.Name = "cmd_Cancel"
        Me.cmd_Cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmd_Cancel.Size = New System.Drawing.Size(90, 27)
        Me.cmd_Cancel.TabIndex = 11
        Me.cmd_Cancel.Text = "Abbrechen"
        Me.cmd_Cancel.UseVisualStyleBackColor = False
        '
        'txtCode
        '
        Me.txtCode.AcceptsReturn = True
        Me.txtCode.BackColor = System.Drawing.SystemColors.Window
        Me.txtCode.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCode.Location = New System.Drawing.Point(54, 102)
        Me.txtCode.MaxLength = 0
        Me.txtCode.Name = "txtCode"
        Me.txtCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCode.Size = New System.Drawing.Size(273, 20)
        Me.txtCode.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.txtCode, "Name der Anwendung")
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(1, 156)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(323, 27)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Um einen Aktivierungscode zu erhalten, senden Sie bitte einen Screenshot dieses F" & _
    "ensters an hotline@support.example"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(2, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(75, 19)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Infos:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(2, 81)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(43, 19)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Name"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(2, 105)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(43, 19)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Code"
        '
        'F_EnterRegCode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(335, 184)
        Me.Controls.Add(Me.txtCodes)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.cmd_Activate)
        Me.Controls.Add(Me.cmd_Cancel)
        Me.Controls.Add(Me.txtCode)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(351, 223)
        Me.MinimumSize = New System.Drawing.Size(351, 223)
        Me.Name = "F_EnterRegCode"
        Me.Text = "F_EnterRegCode"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents txtCodes As System.Windows.Forms.TextBox
    Public WithEvents txtName As System.Windows.Forms.TextBox
    Public WithEvents cmd_Activate As System.Windows.Forms.Button
    Public WithEvents cmd_Cancel As System.Windows.Forms.Button
    Public WithEvents txtCode As System.Windows.Forms.TextBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
End Class
