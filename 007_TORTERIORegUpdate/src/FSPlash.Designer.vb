<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSplash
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
        Me.lbl_TXT1 = New System.Windows.Forms.Label()
        Me.lbl_TXT2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbl_TXT1
        '
        Me.lbl_TXT1.BackColor = System.Drawing.Color.Transparent
        Me.lbl_TXT1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_TXT1.Location = New System.Drawing.Point(16, 283)
        Me.lbl_TXT1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_TXT1.Name = "lbl_TXT1"
        Me.lbl_TXT1.Size = New System.Drawing.Size(309, 41)
        Me.lbl_TXT1.TabIndex = 0
        Me.lbl_TXT1.Text = "Label1"
        '
        'lbl_TXT2
        '
        Me.lbl_TXT2.BackColor = System.Drawing.Color.Transparent
        Me.lbl_TXT2.Location = New System.Drawing.Point(16, 324)
        Me.lbl_TXT2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_TXT2.Name = "lbl_TXT2"
        Me.lbl_TXT2.Size = New System.Drawing.Size(309, 41)
        Me.lbl_TXT2.TabIndex = 1
        Me.lbl_TXT2.Text = "Label1"
        '
        'FSplash
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(681, 375)
        Me.Controls.Add(Me.lbl_TXT2)
        Me.Controls.Add(Me.lbl_TXT1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(681, 375)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(681, 375)
        Me.Name = "FSplash"
        Me.ShowIcon = False
        Me.Text = "FSplash"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbl_TXT1 As System.Windows.Forms.Label
    Friend WithEvents lbl_TXT2 As System.Windows.Forms.Label
End Class
