<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DateTimeChooser
    Inherits System.Windows.Forms.UserControl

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
        Me.ValueLabel = New System.Windows.Forms.Label()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.ForeButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ValueLabel
        '
        Me.ValueLabel.BackColor = System.Drawing.Color.White
        Me.ValueLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ValueLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValueLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.ValueLabel.Location = New System.Drawing.Point(28, 0)
        Me.ValueLabel.Margin = New System.Windows.Forms.Padding(5)
        Me.ValueLabel.Name = "ValueLabel"
        Me.ValueLabel.Padding = New System.Windows.Forms.Padding(3)
        Me.ValueLabel.Size = New System.Drawing.Size(173, 30)
        Me.ValueLabel.TabIndex = 0
        Me.ValueLabel.Text = "Dezember 2019"
        Me.ValueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BackButton
        '
        Me.BackButton.Dock = System.Windows.Forms.DockStyle.Left
        Me.BackButton.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.BackButton.FlatAppearance.BorderSize = 0
        Me.BackButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.BackButton.Location = New System.Drawing.Point(0, 0)
        Me.BackButton.Name = "BackButton"
        Me.BackButton.Size = New System.Drawing.Size(28, 30)
        Me.BackButton.TabIndex = 1
        Me.BackButton.Text = "<"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'ForeButton
        '
        Me.ForeButton.Dock = System.Windows.Forms.DockStyle.Right
        Me.ForeButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ForeButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.ForeButton.Location = New System.Drawing.Point(201, 0)
        Me.ForeButton.Margin = New System.Windows.Forms.Padding(0)
        Me.ForeButton.Name = "ForeButton"
        Me.ForeButton.Size = New System.Drawing.Size(28, 30)
        Me.ForeButton.TabIndex = 2
        Me.ForeButton.Text = ">"
        Me.ForeButton.UseVisualStyleBackColor = True
        '
        'DateTimeChooser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.ValueLabel)
        Me.Controls.Add(Me.ForeButton)
        Me.Controls.Add(Me.BackButton)
        Me.Name = "DateTimeChooser"
        Me.Size = New System.Drawing.Size(229, 30)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ValueLabel As Label
    Friend WithEvents BackButton As Button
    Friend WithEvents ForeButton As Button
End Class
