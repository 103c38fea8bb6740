<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Main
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Main))
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.cbSprachen = New System.Windows.Forms.ComboBox()
        Me.btnSpeichern = New System.Windows.Forms.Button()
        Me.btnNewLanguage = New System.Windows.Forms.Button()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.txtFilter = New System.Windows.Forms.TextBox()
        Me.chkFilterActive = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgv
        '
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.dgv.Location = New System.Drawing.Point(3, 46)
        Me.dgv.Name = "dgv"
        Me.dgv.Size = New System.Drawing.Size(824, 442)
        Me.dgv.TabIndex = 2
        '
        'cbSprachen
        '
        Me.cbSprachen.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSprachen.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbSprachen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSprachen.FormattingEnabled = True
        Me.cbSprachen.Location = New System.Drawing.Point(-1, -1)
        Me.cbSprachen.Name = "cbSprachen"
        Me.cbSprachen.Size = New System.Drawing.Size(738, 21)
        Me.cbSprachen.TabIndex = 0
        Me.TTMain.SetToolTip(Me.cbSprachen, "aktuelle Sprache einstellen, diese wird als erste Spalte (Referenzspalte) eingest" & _
                "ellt")
        '
        'btnSpeichern
        '
        Me.btnSpeichern.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSpeichern.FlatAppearance.BorderColor = System.Drawing.Color.DimGray
        Me.btnSpeichern.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnSpeichern.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnSpeichern.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSpeichern.Location = New System.Drawing.Point(721, 490)
        Me.btnSpeichern.Name = "btnSpeichern"
        Me.btnSpeichern.Size = New System.Drawing.Size(106, 22)
        Me.btnSpeichern.TabIndex = 5
        Me.btnSpeichern.Text = "&Speichern"
        Me.btnSpeichern.UseVisualStyleBackColor = True
        '
        'btnNewLanguage
        '
        Me.btnNewLanguage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNewLanguage.FlatAppearance.BorderColor = System.Drawing.Color.DimGray
        Me.btnNewLanguage.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnNewLanguage.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnNewLanguage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNewLanguage.Location = New System.Drawing.Point(170, 490)
        Me.btnNewLanguage.Name = "btnNewLanguage"
        Me.btnNewLanguage.Size = New System.Drawing.Size(119, 22)
        Me.btnNewLanguage.TabIndex = 1
        Me.btnNewLanguage.Text = "&Neue Sprache"
        Me.TTMain.SetToolTip(Me.btnNewLanguage, "neue Sprache (Spalte) hinzufügen")
        Me.btnNewLanguage.UseVisualStyleBackColor = True
        '
        'btnSettings
        '
        Me.btnSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSettings.FlatAppearance.BorderColor = System.Drawing.Color.DimGray
        Me.btnSettings.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnSettings.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSettings.Location = New System.Drawing.Point(3, 490)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(161, 22)
        Me.btnSettings.TabIndex = 4
        Me.btnSettings.Text = "&Einstellungen"
        Me.TTMain.SetToolTip(Me.btnSettings, "Applikationseinstellungen setzen (aktuell: ConnectionString zu Datenbank)")
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'txtFilter
        '
        Me.txtFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFilter.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "astxtFilter", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtFilter.Location = New System.Drawing.Point(90, 24)
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.Size = New System.Drawing.Size(661, 20)
        Me.txtFilter.TabIndex = 6
        Me.txtFilter.Text = My.MySettings.Default.astxtFilter
        Me.TTMain.SetToolTip(Me.txtFilter, resources.GetString("txtFilter.ToolTip"))
        '
        'chkFilterActive
        '
        Me.chkFilterActive.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkFilterActive.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "asFilterActive", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkFilterActive.FlatAppearance.BorderColor = System.Drawing.Color.DimGray
        Me.chkFilterActive.FlatAppearance.CheckedBackColor = System.Drawing.Color.LightSteelBlue
        Me.chkFilterActive.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.chkFilterActive.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.chkFilterActive.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkFilterActive.Location = New System.Drawing.Point(757, 24)
        Me.chkFilterActive.Name = "chkFilterActive"
        Me.chkFilterActive.Size = New System.Drawing.Size(80, 21)
        Me.chkFilterActive.TabIndex = 7
        Me.chkFilterActive.Text = "Filter aktiv"
        Me.chkFilterActive.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TTMain.SetToolTip(Me.chkFilterActive, "Filter aktivieren/deaktivieren.")
        Me.chkFilterActive.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(0, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(107, 16)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Aktuelle Sprache:"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.cbSprachen)
        Me.Panel1.Location = New System.Drawing.Point(90, 2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(737, 20)
        Me.Panel1.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(0, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Filter:"
        '
        'frm_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(830, 514)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtFilter)
        Me.Controls.Add(Me.chkFilterActive)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.btnNewLanguage)
        Me.Controls.Add(Me.btnSpeichern)
        Me.Controls.Add(Me.dgv)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("Location", My.MySettings.Default, "Location", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = My.MySettings.Default.Location
        Me.Name = "frm_Main"
        Me.Text = "TORTERIO_Translate - Übersetzungsformular"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents btnSpeichern As System.Windows.Forms.Button
    Friend WithEvents cbSprachen As System.Windows.Forms.ComboBox
    Friend WithEvents btnNewLanguage As System.Windows.Forms.Button
    Friend WithEvents btnSettings As System.Windows.Forms.Button
    Friend WithEvents txtFilter As System.Windows.Forms.TextBox
    Friend WithEvents chkFilterActive As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TTMain As System.Windows.Forms.ToolTip

End Class
