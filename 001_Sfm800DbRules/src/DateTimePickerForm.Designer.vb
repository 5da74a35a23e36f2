Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DateTimePickerForm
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
        Me.EarliestDateTimeLabel = New System.Windows.Forms.Label
        Me.EarliestDateAndTimeTextBox = New System.Windows.Forms.TextBox
        Me.LatestDateAndTimeLabel = New System.Windows.Forms.Label
        Me.LatestDateAndTimeTextBox = New System.Windows.Forms.TextBox
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.EditDateLabel = New System.Windows.Forms.Label
        Me.dtpDate = New System.Windows.Forms.DateTimePicker
        Me.EditTimeLabel = New System.Windows.Forms.Label
        Me.dtpTime = New System.Windows.Forms.DateTimePicker
        Me.SuspendLayout()
        '
        'EarliestDateTimeLabel
        '
        Me.EarliestDateTimeLabel.AutoSize = True
        Me.EarliestDateTimeLabel.Location = New System.Drawing.Point(13, 13)
        Me.EarliestDateTimeLabel.Name = "EarliestDateTimeLabel"
        Me.EarliestDateTimeLabel.Size = New System.Drawing.Size(102, 13)
        Me.EarliestDateTimeLabel.TabIndex = 0
        Me.EarliestDateTimeLabel.Text = "Earliest Date && Time"
        '
        'EarliestDateAndTimeTextBox
        '
        Me.EarliestDateAndTimeTextBox.Location = New System.Drawing.Point(13, 30)
        Me.EarliestDateAndTimeTextBox.Name = "EarliestDateAndTimeTextBox"
        Me.EarliestDateAndTimeTextBox.ReadOnly = True
        Me.EarliestDateAndTimeTextBox.Size = New System.Drawing.Size(317, 20)
        Me.EarliestDateAndTimeTextBox.TabIndex = 1
        Me.EarliestDateAndTimeTextBox.TabStop = False
        '
        'LatestDateAndTimeLabel
        '
        Me.LatestDateAndTimeLabel.AutoSize = True
        Me.LatestDateAndTimeLabel.Location = New System.Drawing.Point(13, 57)
        Me.LatestDateAndTimeLabel.Name = "LatestDateAndTimeLabel"
        Me.LatestDateAndTimeLabel.Size = New System.Drawing.Size(97, 13)
        Me.LatestDateAndTimeLabel.TabIndex = 2
        Me.LatestDateAndTimeLabel.Text = "Latest Date && Time"
        '
        'LatestDateAndTimeTextBox
        '
        Me.LatestDateAndTimeTextBox.Location = New System.Drawing.Point(13, 74)
        Me.LatestDateAndTimeTextBox.Name = "LatestDateAndTimeTextBox"
        Me.LatestDateAndTimeTextBox.ReadOnly = True
        Me.LatestDateAndTimeTextBox.Size = New System.Drawing.Size(317, 20)
        Me.LatestDateAndTimeTextBox.TabIndex = 3
        Me.LatestDateAndTimeTextBox.TabStop = False
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(255, 144)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(75, 23)
        Me.cmdOk.TabIndex = 5
        Me.cmdOk.Text = "&OK"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(255, 173)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'EditDateLabel
        '
        Me.EditDateLabel.AutoSize = True
        Me.EditDateLabel.Location = New System.Drawing.Point(13, 101)
        Me.EditDateLabel.Name = "EditDateLabel"
        Me.EditDateLabel.Size = New System.Drawing.Size(63, 13)
        Me.EditDateLabel.TabIndex = 7
        Me.EditDateLabel.Text = "Select &Date"
        '
        'dtpDate
        '
        Me.dtpDate.Location = New System.Drawing.Point(13, 118)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(200, 20)
        Me.dtpDate.TabIndex = 8
        '
        'EditTimeLabel
        '
        Me.EditTimeLabel.AutoSize = True
        Me.EditTimeLabel.Location = New System.Drawing.Point(220, 101)
        Me.EditTimeLabel.Name = "EditTimeLabel"
        Me.EditTimeLabel.Size = New System.Drawing.Size(63, 13)
        Me.EditTimeLabel.TabIndex = 9
        Me.EditTimeLabel.Text = "Select &Time"
        '
        'dtpTime
        '
        Me.dtpTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpTime.Location = New System.Drawing.Point(220, 118)
        Me.dtpTime.Name = "dtpTime"
        Me.dtpTime.ShowUpDown = True
        Me.dtpTime.Size = New System.Drawing.Size(110, 20)
        Me.dtpTime.TabIndex = 10
        '
        'DateTimePickerForm
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(342, 216)
        Me.Controls.Add(Me.dtpTime)
        Me.Controls.Add(Me.EditTimeLabel)
        Me.Controls.Add(Me.dtpDate)
        Me.Controls.Add(Me.EditDateLabel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.LatestDateAndTimeTextBox)
        Me.Controls.Add(Me.LatestDateAndTimeLabel)
        Me.Controls.Add(Me.EarliestDateAndTimeTextBox)
        Me.Controls.Add(Me.EarliestDateTimeLabel)
        Me.Name = "DateTimePickerForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "DateTimePickerForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EarliestDateTimeLabel As System.Windows.Forms.Label
    Friend WithEvents EarliestDateAndTimeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LatestDateAndTimeLabel As System.Windows.Forms.Label
    Friend WithEvents LatestDateAndTimeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents EditDateLabel As System.Windows.Forms.Label
    Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents EditTimeLabel As System.Windows.Forms.Label
    Friend WithEvents dtpTime As System.Windows.Forms.DateTimePicker
End Class
