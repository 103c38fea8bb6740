<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_Main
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_Main))
        Me.TXT_BlockBaseDir = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CMD_BlockBaseDir_Select = New System.Windows.Forms.Button()
        Me.CHK_SearchDir_IncludeSubDirs = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CHK_UpdateAllDrawings = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Splitter2 = New System.Windows.Forms.Splitter()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.TXT_WarningLayer_ColorIndex = New System.Windows.Forms.TextBox()
        Me.TXT_WarningLayer_Name = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Splitter3 = New System.Windows.Forms.Splitter()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.CHK_AttUpdate_TextPosition = New System.Windows.Forms.CheckBox()
        Me.CHK_AttUpdate_TextHeight = New System.Windows.Forms.CheckBox()
        Me.CHK_AttUpdate_Value = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CHK_AttUpdate_TextScale = New System.Windows.Forms.CheckBox()
        Me.CHK_AttUpdate_TextRotation = New System.Windows.Forms.CheckBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.CMD_Cancel = New System.Windows.Forms.Button()
        Me.CMD_Start = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'TXT_BlockBaseDir
        '
        Me.TXT_BlockBaseDir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_BlockBaseDir.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_BlockBaseDir.Location = New System.Drawing.Point(142, 1)
        Me.TXT_BlockBaseDir.Name = "TXT_BlockBaseDir"
        Me.TXT_BlockBaseDir.Size = New System.Drawing.Size(296, 20)
        Me.TXT_BlockBaseDir.TabIndex = 0
        Me.TXT_BlockBaseDir.Text = "C:\"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(0, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(206, 17)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Block Directory:"
        '
        'CMD_BlockBaseDir_Select
        '
        Me.CMD_BlockBaseDir_Select.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_BlockBaseDir_Select.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_BlockBaseDir_Select.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_BlockBaseDir_Select.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_BlockBaseDir_Select.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_BlockBaseDir_Select.Image = CType(resources.GetObject("CMD_BlockBaseDir_Select.Image"), System.Drawing.Image)
        Me.CMD_BlockBaseDir_Select.Location = New System.Drawing.Point(439, 1)
        Me.CMD_BlockBaseDir_Select.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_BlockBaseDir_Select.Name = "CMD_BlockBaseDir_Select"
        Me.CMD_BlockBaseDir_Select.Size = New System.Drawing.Size(24, 20)
        Me.CMD_BlockBaseDir_Select.TabIndex = 26
        Me.CMD_BlockBaseDir_Select.UseVisualStyleBackColor = True
        '
        'CHK_SearchDir_IncludeSubDirs
        '
        Me.CHK_SearchDir_IncludeSubDirs.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CHK_SearchDir_IncludeSubDirs.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CHK_SearchDir_IncludeSubDirs.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_SearchDir_IncludeSubDirs.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CHK_SearchDir_IncludeSubDirs.Location = New System.Drawing.Point(142, 25)
        Me.CHK_SearchDir_IncludeSubDirs.Name = "CHK_SearchDir_IncludeSubDirs"
        Me.CHK_SearchDir_IncludeSubDirs.Size = New System.Drawing.Size(13, 12)
        Me.CHK_SearchDir_IncludeSubDirs.TabIndex = 27
        Me.CHK_SearchDir_IncludeSubDirs.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(0, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(206, 17)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Include Subdirectories:"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.CHK_SearchDir_IncludeSubDirs)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.CMD_BlockBaseDir_Select)
        Me.Panel1.Controls.Add(Me.TXT_BlockBaseDir)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(466, 41)
        Me.Panel1.TabIndex = 29
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Enabled = False
        Me.Splitter1.Location = New System.Drawing.Point(0, 41)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(466, 4)
        Me.Splitter1.TabIndex = 30
        Me.Splitter1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.CHK_UpdateAllDrawings)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 45)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(466, 20)
        Me.Panel2.TabIndex = 31
        '
        'CHK_UpdateAllDrawings
        '
        Me.CHK_UpdateAllDrawings.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CHK_UpdateAllDrawings.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CHK_UpdateAllDrawings.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_UpdateAllDrawings.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CHK_UpdateAllDrawings.Location = New System.Drawing.Point(142, 3)
        Me.CHK_UpdateAllDrawings.Name = "CHK_UpdateAllDrawings"
        Me.CHK_UpdateAllDrawings.Size = New System.Drawing.Size(13, 12)
        Me.CHK_UpdateAllDrawings.TabIndex = 28
        Me.CHK_UpdateAllDrawings.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(0, 2)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(206, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Update all open Drawings:"
        '
        'Splitter2
        '
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter2.Enabled = False
        Me.Splitter2.Location = New System.Drawing.Point(0, 65)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(466, 4)
        Me.Splitter2.TabIndex = 32
        Me.Splitter2.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.TXT_WarningLayer_ColorIndex)
        Me.Panel3.Controls.Add(Me.TXT_WarningLayer_Name)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.Label5)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 69)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(466, 24)
        Me.Panel3.TabIndex = 33
        '
        'TXT_WarningLayer_ColorIndex
        '
        Me.TXT_WarningLayer_ColorIndex.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_WarningLayer_ColorIndex.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_WarningLayer_ColorIndex.Location = New System.Drawing.Point(438, 1)
        Me.TXT_WarningLayer_ColorIndex.Name = "TXT_WarningLayer_ColorIndex"
        Me.TXT_WarningLayer_ColorIndex.Size = New System.Drawing.Size(25, 20)
        Me.TXT_WarningLayer_ColorIndex.TabIndex = 4
        Me.TXT_WarningLayer_ColorIndex.Text = "1"
        Me.TXT_WarningLayer_ColorIndex.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_WarningLayer_Name
        '
        Me.TXT_WarningLayer_Name.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_WarningLayer_Name.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_WarningLayer_Name.Location = New System.Drawing.Point(142, 1)
        Me.TXT_WarningLayer_Name.Name = "TXT_WarningLayer_Name"
        Me.TXT_WarningLayer_Name.Size = New System.Drawing.Size(196, 20)
        Me.TXT_WarningLayer_Name.TabIndex = 2
        Me.TXT_WarningLayer_Name.Text = "TORTERIO_BlockDefUpdate_Warning"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(0, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(206, 17)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Warning-Layer:"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.Location = New System.Drawing.Point(346, 5)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(98, 17)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Layer-ColorIndex:"
        '
        'Splitter3
        '
        Me.Splitter3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter3.Enabled = False
        Me.Splitter3.Location = New System.Drawing.Point(0, 93)
        Me.Splitter3.Name = "Splitter3"
        Me.Splitter3.Size = New System.Drawing.Size(466, 4)
        Me.Splitter3.TabIndex = 34
        Me.Splitter3.TabStop = False
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.CHK_AttUpdate_TextPosition)
        Me.Panel4.Controls.Add(Me.CHK_AttUpdate_TextHeight)
        Me.Panel4.Controls.Add(Me.CHK_AttUpdate_Value)
        Me.Panel4.Controls.Add(Me.Label6)
        Me.Panel4.Controls.Add(Me.CHK_AttUpdate_TextScale)
        Me.Panel4.Controls.Add(Me.CHK_AttUpdate_TextRotation)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 97)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(466, 42)
        Me.Panel4.TabIndex = 35
        '
        'CHK_AttUpdate_TextPosition
        '
        Me.CHK_AttUpdate_TextPosition.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CHK_AttUpdate_TextPosition.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CHK_AttUpdate_TextPosition.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_AttUpdate_TextPosition.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CHK_AttUpdate_TextPosition.Location = New System.Drawing.Point(359, 5)
        Me.CHK_AttUpdate_TextPosition.Name = "CHK_AttUpdate_TextPosition"
        Me.CHK_AttUpdate_TextPosition.Size = New System.Drawing.Size(102, 18)
        Me.CHK_AttUpdate_TextPosition.TabIndex = 32
        Me.CHK_AttUpdate_TextPosition.Text = "Position"
        Me.CHK_AttUpdate_TextPosition.UseVisualStyleBackColor = True
        '
        'CHK_AttUpdate_TextHeight
        '
        Me.CHK_AttUpdate_TextHeight.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CHK_AttUpdate_TextHeight.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CHK_AttUpdate_TextHeight.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_AttUpdate_TextHeight.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CHK_AttUpdate_TextHeight.Location = New System.Drawing.Point(251, 5)
        Me.CHK_AttUpdate_TextHeight.Name = "CHK_AttUpdate_TextHeight"
        Me.CHK_AttUpdate_TextHeight.Size = New System.Drawing.Size(102, 18)
        Me.CHK_AttUpdate_TextHeight.TabIndex = 30
        Me.CHK_AttUpdate_TextHeight.Text = "Text-Height"
        Me.CHK_AttUpdate_TextHeight.UseVisualStyleBackColor = True
        '
        'CHK_AttUpdate_Value
        '
        Me.CHK_AttUpdate_Value.BackColor = System.Drawing.Color.Red
        Me.CHK_AttUpdate_Value.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CHK_AttUpdate_Value.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CHK_AttUpdate_Value.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_AttUpdate_Value.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CHK_AttUpdate_Value.Location = New System.Drawing.Point(142, 25)
        Me.CHK_AttUpdate_Value.Name = "CHK_AttUpdate_Value"
        Me.CHK_AttUpdate_Value.Size = New System.Drawing.Size(102, 18)
        Me.CHK_AttUpdate_Value.TabIndex = 29
        Me.CHK_AttUpdate_Value.Text = "Value"
        Me.CHK_AttUpdate_Value.UseVisualStyleBackColor = False
        Me.CHK_AttUpdate_Value.Visible = False
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(0, 5)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(206, 17)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Properties of Attributes to update:"
        '
        'CHK_AttUpdate_TextScale
        '
        Me.CHK_AttUpdate_TextScale.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CHK_AttUpdate_TextScale.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CHK_AttUpdate_TextScale.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_AttUpdate_TextScale.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CHK_AttUpdate_TextScale.Location = New System.Drawing.Point(251, 22)
        Me.CHK_AttUpdate_TextScale.Name = "CHK_AttUpdate_TextScale"
        Me.CHK_AttUpdate_TextScale.Size = New System.Drawing.Size(102, 18)
        Me.CHK_AttUpdate_TextScale.TabIndex = 31
        Me.CHK_AttUpdate_TextScale.Text = "Text-Scale"
        Me.CHK_AttUpdate_TextScale.UseVisualStyleBackColor = True
        '
        'CHK_AttUpdate_TextRotation
        '
        Me.CHK_AttUpdate_TextRotation.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CHK_AttUpdate_TextRotation.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CHK_AttUpdate_TextRotation.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_AttUpdate_TextRotation.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CHK_AttUpdate_TextRotation.Location = New System.Drawing.Point(359, 22)
        Me.CHK_AttUpdate_TextRotation.Name = "CHK_AttUpdate_TextRotation"
        Me.CHK_AttUpdate_TextRotation.Size = New System.Drawing.Size(102, 18)
        Me.CHK_AttUpdate_TextRotation.TabIndex = 33
        Me.CHK_AttUpdate_TextRotation.Text = "Text-Rotation"
        Me.CHK_AttUpdate_TextRotation.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.CMD_Cancel)
        Me.Panel5.Controls.Add(Me.CMD_Start)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel5.Location = New System.Drawing.Point(0, 140)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(466, 25)
        Me.Panel5.TabIndex = 36
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMD_Cancel.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Cancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CMD_Cancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightBlue
        Me.CMD_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Cancel.Location = New System.Drawing.Point(0, 2)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.Size = New System.Drawing.Size(141, 22)
        Me.CMD_Cancel.TabIndex = 3
        Me.CMD_Cancel.Text = "Cancel"
        Me.CMD_Cancel.UseVisualStyleBackColor = True
        '
        'CMD_Start
        '
        Me.CMD_Start.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Start.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMD_Start.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Start.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CMD_Start.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightBlue
        Me.CMD_Start.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Start.Location = New System.Drawing.Point(143, 2)
        Me.CMD_Start.Name = "CMD_Start"
        Me.CMD_Start.Size = New System.Drawing.Size(323, 22)
        Me.CMD_Start.TabIndex = 2
        Me.CMD_Start.Text = "S T A R T"
        Me.CMD_Start.UseVisualStyleBackColor = True
        '
        'F_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(466, 165)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Splitter3)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Splitter2)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximumSize = New System.Drawing.Size(1200, 199)
        Me.MinimumSize = New System.Drawing.Size(482, 199)
        Me.Name = "F_Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "TORTERIO_BlockDefUpdate"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TXT_BlockBaseDir As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CMD_BlockBaseDir_Select As System.Windows.Forms.Button
    Friend WithEvents CHK_SearchDir_IncludeSubDirs As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents CHK_UpdateAllDrawings As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TXT_WarningLayer_ColorIndex As System.Windows.Forms.TextBox
    Friend WithEvents TXT_WarningLayer_Name As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Splitter3 As System.Windows.Forms.Splitter
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
    Friend WithEvents CMD_Start As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CHK_AttUpdate_TextRotation As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_AttUpdate_TextPosition As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_AttUpdate_TextScale As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_AttUpdate_TextHeight As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_AttUpdate_Value As System.Windows.Forms.CheckBox
End Class
