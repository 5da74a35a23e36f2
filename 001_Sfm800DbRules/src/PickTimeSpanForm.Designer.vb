<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PickTimeSpanForm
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
        Me.ShortestTimeSpanLabel = New System.Windows.Forms.Label
        Me.ShortestTimeSpanTextBox = New System.Windows.Forms.TextBox
        Me.LongestTimeSpanLabel = New System.Windows.Forms.Label
        Me.LongestTimeSpanTextBox = New System.Windows.Forms.TextBox
        Me.DaysLabel = New System.Windows.Forms.Label
        Me.DaysNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.HoursLabel = New System.Windows.Forms.Label
        Me.HoursNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.MinutesLabel = New System.Windows.Forms.Label
        Me.MinutesNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.SecondsLabel = New System.Windows.Forms.Label
        Me.SecondsNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        CType(Me.DaysNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HoursNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MinutesNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SecondsNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ShortestTimeSpanLabel
        '
        Me.ShortestTimeSpanLabel.AutoSize = True
        Me.ShortestTimeSpanLabel.Location = New System.Drawing.Point(12, 9)
        Me.ShortestTimeSpanLabel.Name = "ShortestTimeSpanLabel"
        Me.ShortestTimeSpanLabel.Size = New System.Drawing.Size(100, 13)
        Me.ShortestTimeSpanLabel.TabIndex = 0
        Me.ShortestTimeSpanLabel.Text = "Shortest Time Span"
        '
        'ShortestTimeSpanTextBox
        '
        Me.ShortestTimeSpanTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.ShortestTimeSpanTextBox.Location = New System.Drawing.Point(12, 25)
        Me.ShortestTimeSpanTextBox.Name = "ShortestTimeSpanTextBox"
        Me.ShortestTimeSpanTextBox.ReadOnly = True
        Me.ShortestTimeSpanTextBox.Size = New System.Drawing.Size(100, 20)
        Me.ShortestTimeSpanTextBox.TabIndex = 1
        Me.ShortestTimeSpanTextBox.TabStop = False
        '
        'LongestTimeSpanLabel
        '
        Me.LongestTimeSpanLabel.AutoSize = True
        Me.LongestTimeSpanLabel.Location = New System.Drawing.Point(12, 48)
        Me.LongestTimeSpanLabel.Name = "LongestTimeSpanLabel"
        Me.LongestTimeSpanLabel.Size = New System.Drawing.Size(99, 13)
        Me.LongestTimeSpanLabel.TabIndex = 2
        Me.LongestTimeSpanLabel.Text = "Longest Time Span"
        '
        'LongestTimeSpanTextBox
        '
        Me.LongestTimeSpanTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.LongestTimeSpanTextBox.Location = New System.Drawing.Point(12, 64)
        Me.LongestTimeSpanTextBox.Name = "LongestTimeSpanTextBox"
        Me.LongestTimeSpanTextBox.ReadOnly = True
        Me.LongestTimeSpanTextBox.Size = New System.Drawing.Size(100, 20)
        Me.LongestTimeSpanTextBox.TabIndex = 3
        Me.LongestTimeSpanTextBox.TabStop = False
        '
        'DaysLabel
        '
        Me.DaysLabel.AutoSize = True
        Me.DaysLabel.Location = New System.Drawing.Point(12, 111)
        Me.DaysLabel.Name = "DaysLabel"
        Me.DaysLabel.Size = New System.Drawing.Size(31, 13)
        Me.DaysLabel.TabIndex = 4
        Me.DaysLabel.Text = "&Days"
        '
        'DaysNumericUpDown
        '
        Me.DaysNumericUpDown.Location = New System.Drawing.Point(15, 128)
        Me.DaysNumericUpDown.Name = "DaysNumericUpDown"
        Me.DaysNumericUpDown.Size = New System.Drawing.Size(61, 20)
        Me.DaysNumericUpDown.TabIndex = 9
        '
        'HoursLabel
        '
        Me.HoursLabel.AutoSize = True
        Me.HoursLabel.Location = New System.Drawing.Point(81, 111)
        Me.HoursLabel.Name = "HoursLabel"
        Me.HoursLabel.Size = New System.Drawing.Size(35, 13)
        Me.HoursLabel.TabIndex = 10
        Me.HoursLabel.Text = "&Hours"
        '
        'HoursNumericUpDown
        '
        Me.HoursNumericUpDown.Location = New System.Drawing.Point(84, 128)
        Me.HoursNumericUpDown.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.HoursNumericUpDown.Name = "HoursNumericUpDown"
        Me.HoursNumericUpDown.Size = New System.Drawing.Size(61, 20)
        Me.HoursNumericUpDown.TabIndex = 11
        '
        'MinutesLabel
        '
        Me.MinutesLabel.AutoSize = True
        Me.MinutesLabel.Location = New System.Drawing.Point(148, 111)
        Me.MinutesLabel.Name = "MinutesLabel"
        Me.MinutesLabel.Size = New System.Drawing.Size(44, 13)
        Me.MinutesLabel.TabIndex = 12
        Me.MinutesLabel.Text = "&Minutes"
        '
        'MinutesNumericUpDown
        '
        Me.MinutesNumericUpDown.Location = New System.Drawing.Point(151, 127)
        Me.MinutesNumericUpDown.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.MinutesNumericUpDown.Name = "MinutesNumericUpDown"
        Me.MinutesNumericUpDown.Size = New System.Drawing.Size(61, 20)
        Me.MinutesNumericUpDown.TabIndex = 13
        '
        'SecondsLabel
        '
        Me.SecondsLabel.AutoSize = True
        Me.SecondsLabel.Location = New System.Drawing.Point(215, 111)
        Me.SecondsLabel.Name = "SecondsLabel"
        Me.SecondsLabel.Size = New System.Drawing.Size(49, 13)
        Me.SecondsLabel.TabIndex = 14
        Me.SecondsLabel.Text = "&Seconds"
        '
        'SecondsNumericUpDown
        '
        Me.SecondsNumericUpDown.Location = New System.Drawing.Point(218, 127)
        Me.SecondsNumericUpDown.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.SecondsNumericUpDown.Name = "SecondsNumericUpDown"
        Me.SecondsNumericUpDown.Size = New System.Drawing.Size(62, 20)
        Me.SecondsNumericUpDown.TabIndex = 15
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(204, 153)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(75, 23)
        Me.cmdOk.TabIndex = 16
        Me.cmdOk.Text = "&OK"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(204, 182)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 17
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'PickTimeSpanForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 219)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.SecondsNumericUpDown)
        Me.Controls.Add(Me.SecondsLabel)
        Me.Controls.Add(Me.MinutesNumericUpDown)
        Me.Controls.Add(Me.MinutesLabel)
        Me.Controls.Add(Me.HoursNumericUpDown)
        Me.Controls.Add(Me.HoursLabel)
        Me.Controls.Add(Me.DaysNumericUpDown)
        Me.Controls.Add(Me.DaysLabel)
        Me.Controls.Add(Me.LongestTimeSpanTextBox)
        Me.Controls.Add(Me.LongestTimeSpanLabel)
        Me.Controls.Add(Me.ShortestTimeSpanTextBox)
        Me.Controls.Add(Me.ShortestTimeSpanLabel)
        Me.Name = "PickTimeSpanForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "PickTimeSpanForm"
        CType(Me.DaysNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HoursNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MinutesNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SecondsNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ShortestTimeSpanLabel As System.Windows.Forms.Label
    Friend WithEvents ShortestTimeSpanTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LongestTimeSpanLabel As System.Windows.Forms.Label
    Friend WithEvents LongestTimeSpanTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DaysLabel As System.Windows.Forms.Label
    Friend WithEvents DaysNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents HoursLabel As System.Windows.Forms.Label
    Friend WithEvents HoursNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents MinutesLabel As System.Windows.Forms.Label
    Friend WithEvents MinutesNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents SecondsLabel As System.Windows.Forms.Label
    Friend WithEvents SecondsNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
