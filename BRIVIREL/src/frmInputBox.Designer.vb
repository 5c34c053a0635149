<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInputBox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInputBox))
        Me.pnMain = New System.Windows.Forms.Panel()
        Me.BodyText_Panel = New System.Windows.Forms.Panel()
        Me.Meldung_Text = New System.Windows.Forms.TextBox()
        Me.InputPanel = New System.Windows.Forms.Panel()
        Me.InputTextBox = New System.Windows.Forms.TextBox()
        Me.Head_Panel = New System.Windows.Forms.Panel()
        Me.Titel_Label = New System.Windows.Forms.Label()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.CancelLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.SpaceLabel = New System.Windows.Forms.Label()
        Me.pnMain.SuspendLayout()
        Me.BodyText_Panel.SuspendLayout()
        Me.InputPanel.SuspendLayout()
        Me.Head_Panel.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnMain
        '
        Me.pnMain.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnMain.Controls.Add(Me.BodyText_Panel)
        Me.pnMain.Controls.Add(Me.InputPanel)
        Me.pnMain.Controls.Add(Me.Head_Panel)
        Me.pnMain.Controls.Add(Me.BottomPanel)
        Me.pnMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnMain.Location = New System.Drawing.Point(0, 0)
        Me.pnMain.Name = "pnMain"
        Me.pnMain.Size = New System.Drawing.Size(557, 364)
        Me.pnMain.TabIndex = 1
        '
        'BodyText_Panel
        '
        Me.BodyText_Panel.AutoScroll = True
        Me.BodyText_Panel.BackColor = System.Drawing.SystemColors.Control
        Me.BodyText_Panel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BodyText_Panel.Controls.Add(Me.Meldung_Text)
        Me.BodyText_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BodyText_Panel.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.BodyText_Panel.Location = New System.Drawing.Point(0, 38)
        Me.BodyText_Panel.Name = "BodyText_Panel"
        Me.BodyText_Panel.Padding = New System.Windows.Forms.Padding(5)
        Me.BodyText_Panel.Size = New System.Drawing.Size(555, 238)
        Me.BodyText_Panel.TabIndex = 2
        '
        'Meldung_Text
        '
        Me.Meldung_Text.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Meldung_Text.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Meldung_Text.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Meldung_Text.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Meldung_Text.ForeColor = System.Drawing.Color.Black
        Me.Meldung_Text.Location = New System.Drawing.Point(5, 5)
        Me.Meldung_Text.Multiline = True
        Me.Meldung_Text.Name = "Meldung_Text"
        Me.Meldung_Text.ReadOnly = True
        Me.Meldung_Text.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Meldung_Text.Size = New System.Drawing.Size(543, 226)
        Me.Meldung_Text.TabIndex = 0
        Me.Meldung_Text.TabStop = False
        '
        'InputPanel
        '
        Me.InputPanel.BackColor = System.Drawing.Color.LightGray
        Me.InputPanel.Controls.Add(Me.InputTextBox)
        Me.InputPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.InputPanel.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.InputPanel.Location = New System.Drawing.Point(0, 276)
        Me.InputPanel.Name = "InputPanel"
        Me.InputPanel.Padding = New System.Windows.Forms.Padding(9)
        Me.InputPanel.Size = New System.Drawing.Size(555, 40)
        Me.InputPanel.TabIndex = 7
        '
        'InputTextBox
        '
        Me.InputTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InputTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputTextBox.Location = New System.Drawing.Point(9, 9)
        Me.InputTextBox.Name = "InputTextBox"
        Me.InputTextBox.Size = New System.Drawing.Size(537, 23)
        Me.InputTextBox.TabIndex = 0
        '
        'Head_Panel
        '
        Me.Head_Panel.BackColor = System.Drawing.Color.FromArgb(CType(CType(73, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(73, Byte), Integer))
        Me.Head_Panel.Controls.Add(Me.Titel_Label)
        Me.Head_Panel.Dock = System.Windows.Forms.DockStyle.Top
        Me.Head_Panel.ForeColor = System.Drawing.Color.Gainsboro
        Me.Head_Panel.Location = New System.Drawing.Point(0, 0)
        Me.Head_Panel.Name = "Head_Panel"
        Me.Head_Panel.Padding = New System.Windows.Forms.Padding(5)
        Me.Head_Panel.Size = New System.Drawing.Size(555, 38)
        Me.Head_Panel.TabIndex = 1
        '
        'Titel_Label
        '
        Me.Titel_Label.BackColor = System.Drawing.Color.Transparent
        Me.Titel_Label.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Titel_Label.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Titel_Label.ForeColor = System.Drawing.Color.White
        Me.Titel_Label.Location = New System.Drawing.Point(5, 5)
        Me.Titel_Label.Name = "Titel_Label"
        Me.Titel_Label.Size = New System.Drawing.Size(545, 28)
        Me.Titel_Label.TabIndex = 0
        Me.Titel_Label.Text = "..."
        Me.Titel_Label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BottomPanel
        '
        Me.BottomPanel.BackColor = System.Drawing.Color.White
        Me.BottomPanel.Controls.Add(Me.cmdOk)
        Me.BottomPanel.Controls.Add(Me.CancelLinkLabel)
        Me.BottomPanel.Controls.Add(Me.SpaceLabel)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 316)
        Me.BottomPanel.Margin = New System.Windows.Forms.Padding(4)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Padding = New System.Windows.Forms.Padding(10)
        Me.BottomPanel.Size = New System.Drawing.Size(555, 46)
        Me.BottomPanel.TabIndex = 9
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdOk.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOk.Location = New System.Drawing.Point(376, 10)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(105, 26)
        Me.cmdOk.TabIndex = 9
        Me.cmdOk.Text = "Ok"
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'CancelLinkLabel
        '
        Me.CancelLinkLabel.Dock = System.Windows.Forms.DockStyle.Right
        Me.CancelLinkLabel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelLinkLabel.LinkColor = System.Drawing.Color.DimGray
        Me.CancelLinkLabel.Location = New System.Drawing.Point(481, 10)
        Me.CancelLinkLabel.Name = "CancelLinkLabel"
        Me.CancelLinkLabel.Size = New System.Drawing.Size(59, 26)
        Me.CancelLinkLabel.TabIndex = 12
        Me.CancelLinkLabel.TabStop = True
        Me.CancelLinkLabel.Text = "Abbruch"
        Me.CancelLinkLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SpaceLabel
        '
        Me.SpaceLabel.Dock = System.Windows.Forms.DockStyle.Right
        Me.SpaceLabel.Location = New System.Drawing.Point(540, 10)
        Me.SpaceLabel.Name = "SpaceLabel"
        Me.SpaceLabel.Size = New System.Drawing.Size(5, 26)
        Me.SpaceLabel.TabIndex = 10
        '
        'frmInputBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(557, 364)
        Me.Controls.Add(Me.pnMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmInputBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.pnMain.ResumeLayout(False)
        Me.BodyText_Panel.ResumeLayout(False)
        Me.BodyText_Panel.PerformLayout()
        Me.InputPanel.ResumeLayout(False)
        Me.InputPanel.PerformLayout()
        Me.Head_Panel.ResumeLayout(False)
        Me.BottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnMain As Panel
    Friend WithEvents InputPanel As Panel
    Friend WithEvents InputTextBox As TextBox
    Friend WithEvents BodyText_Panel As Panel
    Friend WithEvents Meldung_Text As TextBox
    Friend WithEvents Head_Panel As Panel
    Friend WithEvents Titel_Label As Label
    Friend WithEvents BottomPanel As Panel
    Friend WithEvents cmdOk As Button
    Friend WithEvents SpaceLabel As Label
    Friend WithEvents CancelLinkLabel As LinkLabel
End Class
