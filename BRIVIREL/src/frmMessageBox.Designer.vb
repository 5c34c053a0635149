<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMessageBox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMessageBox))
        Me.pnMain = New System.Windows.Forms.Panel()
        Me.Body_Panel = New System.Windows.Forms.Panel()
        Me.BodyText_Panel = New System.Windows.Forms.Panel()
        Me.Meldung_Text = New System.Windows.Forms.TextBox()
        Me.SpacerLabel = New System.Windows.Forms.Label()
        Me.BodyHead_Panel = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Titel_Label = New System.Windows.Forms.Label()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.NOKLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.Exit_PictureBox = New System.Windows.Forms.PictureBox()
        Me.DetailsLabel = New System.Windows.Forms.LinkLabel()
        Me.Printer_PictureBox = New System.Windows.Forms.PictureBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnMain.SuspendLayout()
        Me.Body_Panel.SuspendLayout()
        Me.BodyText_Panel.SuspendLayout()
        Me.BodyHead_Panel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomPanel.SuspendLayout()
        CType(Me.Exit_PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Printer_PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnMain
        '
        Me.pnMain.BackColor = System.Drawing.Color.Gainsboro
        Me.pnMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnMain.Controls.Add(Me.Body_Panel)
        Me.pnMain.Controls.Add(Me.BottomPanel)
        Me.pnMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnMain.Location = New System.Drawing.Point(0, 0)
        Me.pnMain.Name = "pnMain"
        Me.pnMain.Size = New System.Drawing.Size(506, 284)
        Me.pnMain.TabIndex = 0
        '
        'Body_Panel
        '
        Me.Body_Panel.BackColor = System.Drawing.Color.White
        Me.Body_Panel.Controls.Add(Me.BodyText_Panel)
        Me.Body_Panel.Controls.Add(Me.BodyHead_Panel)
        Me.Body_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body_Panel.Location = New System.Drawing.Point(0, 0)
        Me.Body_Panel.Name = "Body_Panel"
        Me.Body_Panel.Size = New System.Drawing.Size(504, 235)
        Me.Body_Panel.TabIndex = 6
        '
        'BodyText_Panel
        '
        Me.BodyText_Panel.AutoScroll = True
        Me.BodyText_Panel.BackColor = System.Drawing.Color.WhiteSmoke
        Me.BodyText_Panel.Controls.Add(Me.Meldung_Text)
        Me.BodyText_Panel.Controls.Add(Me.SpacerLabel)
        Me.BodyText_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BodyText_Panel.Location = New System.Drawing.Point(0, 31)
        Me.BodyText_Panel.Name = "BodyText_Panel"
        Me.BodyText_Panel.Padding = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.BodyText_Panel.Size = New System.Drawing.Size(504, 204)
        Me.BodyText_Panel.TabIndex = 2
        '
        'Meldung_Text
        '
        Me.Meldung_Text.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Meldung_Text.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Meldung_Text.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Meldung_Text.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Meldung_Text.ForeColor = System.Drawing.Color.Black
        Me.Meldung_Text.Location = New System.Drawing.Point(5, 5)
        Me.Meldung_Text.Multiline = True
        Me.Meldung_Text.Name = "Meldung_Text"
        Me.Meldung_Text.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Meldung_Text.Size = New System.Drawing.Size(494, 184)
        Me.Meldung_Text.TabIndex = 0
        Me.Meldung_Text.TabStop = False
        '
        'SpacerLabel
        '
        Me.SpacerLabel.BackColor = System.Drawing.Color.Transparent
        Me.SpacerLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SpacerLabel.Location = New System.Drawing.Point(5, 189)
        Me.SpacerLabel.Name = "SpacerLabel"
        Me.SpacerLabel.Size = New System.Drawing.Size(494, 10)
        Me.SpacerLabel.TabIndex = 1
        '
        'BodyHead_Panel
        '
        Me.BodyHead_Panel.BackColor = System.Drawing.Color.FromArgb(CType(CType(73, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(73, Byte), Integer))
        Me.BodyHead_Panel.Controls.Add(Me.PictureBox1)
        Me.BodyHead_Panel.Controls.Add(Me.Titel_Label)
        Me.BodyHead_Panel.Dock = System.Windows.Forms.DockStyle.Top
        Me.BodyHead_Panel.Location = New System.Drawing.Point(0, 0)
        Me.BodyHead_Panel.Name = "BodyHead_Panel"
        Me.BodyHead_Panel.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.BodyHead_Panel.Size = New System.Drawing.Size(504, 31)
        Me.BodyHead_Panel.TabIndex = 1
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.ErrorImage = My.Resources.Resources.ic_warning_black_24dp_2x
        Me.PictureBox1.Image = My.Resources.Resources.ic_info_outline_black_24dp_2x
        Me.PictureBox1.Location = New System.Drawing.Point(474, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'Titel_Label
        '
        Me.Titel_Label.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Titel_Label.BackColor = System.Drawing.Color.Transparent
        Me.Titel_Label.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Titel_Label.ForeColor = System.Drawing.Color.White
        Me.Titel_Label.Location = New System.Drawing.Point(6, 4)
        Me.Titel_Label.Name = "Titel_Label"
        Me.Titel_Label.Size = New System.Drawing.Size(450, 23)
        Me.Titel_Label.TabIndex = 0
        Me.Titel_Label.Text = "Da Da Da Da Da"
        Me.Titel_Label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BottomPanel
        '
        Me.BottomPanel.BackColor = System.Drawing.Color.White
        Me.BottomPanel.Controls.Add(Me.cmdOk)
        Me.BottomPanel.Controls.Add(Me.NOKLinkLabel)
        Me.BottomPanel.Controls.Add(Me.Exit_PictureBox)
        Me.BottomPanel.Controls.Add(Me.DetailsLabel)
        Me.BottomPanel.Controls.Add(Me.Printer_PictureBox)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 235)
        Me.BottomPanel.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)
        Me.BottomPanel.Size = New System.Drawing.Size(504, 47)
        Me.BottomPanel.TabIndex = 9
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdOk.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOk.Location = New System.Drawing.Point(316, 10)
        Me.cmdOk.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(119, 27)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "Ok"
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'NOKLinkLabel
        '
        Me.NOKLinkLabel.AutoSize = True
        Me.NOKLinkLabel.Dock = System.Windows.Forms.DockStyle.Right
        Me.NOKLinkLabel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NOKLinkLabel.LinkColor = System.Drawing.Color.DimGray
        Me.NOKLinkLabel.Location = New System.Drawing.Point(435, 10)
        Me.NOKLinkLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.NOKLinkLabel.Name = "NOKLinkLabel"
        Me.NOKLinkLabel.Size = New System.Drawing.Size(59, 27)
        Me.NOKLinkLabel.TabIndex = 10
        Me.NOKLinkLabel.TabStop = True
        Me.NOKLinkLabel.Text = "Abbruch"
        Me.NOKLinkLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Exit_PictureBox
        '
        Me.Exit_PictureBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Exit_PictureBox.BackColor = System.Drawing.Color.Transparent
        Me.Exit_PictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Exit_PictureBox.Image = My.Resources.Resources.ic_close_black_24dp_1x
        Me.Exit_PictureBox.Location = New System.Drawing.Point(11, 15)
        Me.Exit_PictureBox.Name = "Exit_PictureBox"
        Me.Exit_PictureBox.Padding = New System.Windows.Forms.Padding(2, 2, 0, 0)
        Me.Exit_PictureBox.Size = New System.Drawing.Size(20, 20)
        Me.Exit_PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Exit_PictureBox.TabIndex = 8
        Me.Exit_PictureBox.TabStop = False
        '
        'DetailsLabel
        '
        Me.DetailsLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DetailsLabel.AutoSize = True
        Me.DetailsLabel.DisabledLinkColor = System.Drawing.Color.Black
        Me.DetailsLabel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DetailsLabel.ForeColor = System.Drawing.Color.DimGray
        Me.DetailsLabel.LinkColor = System.Drawing.Color.Black
        Me.DetailsLabel.Location = New System.Drawing.Point(56, 18)
        Me.DetailsLabel.Name = "DetailsLabel"
        Me.DetailsLabel.Size = New System.Drawing.Size(47, 17)
        Me.DetailsLabel.TabIndex = 7
        Me.DetailsLabel.TabStop = True
        Me.DetailsLabel.Text = "Details"
        Me.DetailsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.DetailsLabel.Visible = False
        '
        'Printer_PictureBox
        '
        Me.Printer_PictureBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Printer_PictureBox.BackColor = System.Drawing.Color.Transparent
        Me.Printer_PictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Printer_PictureBox.Image = My.Resources.Resources.printer
        Me.Printer_PictureBox.Location = New System.Drawing.Point(32, 15)
        Me.Printer_PictureBox.Name = "Printer_PictureBox"
        Me.Printer_PictureBox.Padding = New System.Windows.Forms.Padding(2, 2, 0, 0)
        Me.Printer_PictureBox.Size = New System.Drawing.Size(20, 20)
        Me.Printer_PictureBox.TabIndex = 0
        Me.Printer_PictureBox.TabStop = False
        '
        'Timer1
        '
        '
        'frmMessageBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkGray
        Me.ClientSize = New System.Drawing.Size(506, 284)
        Me.Controls.Add(Me.pnMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmMessageBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.pnMain.ResumeLayout(False)
        Me.Body_Panel.ResumeLayout(False)
        Me.BodyText_Panel.ResumeLayout(False)
        Me.BodyText_Panel.PerformLayout()
        Me.BodyHead_Panel.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomPanel.ResumeLayout(False)
        Me.BottomPanel.PerformLayout()
        CType(Me.Exit_PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Printer_PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnMain As Panel
    Friend WithEvents cmdOk As Button
    Friend WithEvents Meldung_Text As TextBox
    Friend WithEvents Titel_Label As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Printer_PictureBox As PictureBox
    Friend WithEvents Body_Panel As Panel
    Friend WithEvents BodyHead_Panel As Panel
    Friend WithEvents BodyText_Panel As Panel
    Friend WithEvents DetailsLabel As LinkLabel
    Friend WithEvents Exit_PictureBox As PictureBox
    Friend WithEvents Timer1 As Timer
    Friend WithEvents BottomPanel As Panel
    Friend WithEvents NOKLinkLabel As LinkLabel
    Friend WithEvents SpacerLabel As Label
End Class
