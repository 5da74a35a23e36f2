<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectIntegerFromRangeForm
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
    Me.MaximumValueLabel = New System.Windows.Forms.Label
    Me.MinimumValueLabel = New System.Windows.Forms.Label
    Me.SelectedValueLabel = New System.Windows.Forms.Label
    Me.ValueNumericUpDown = New System.Windows.Forms.NumericUpDown
    Me.OkButton = New System.Windows.Forms.Button
    Me.CloseButton = New System.Windows.Forms.Button
    CType(Me.ValueNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'MaximumValueLabel
    '
    Me.MaximumValueLabel.AutoSize = True
    Me.MaximumValueLabel.Location = New System.Drawing.Point(13, 13)
    Me.MaximumValueLabel.Name = "MaximumValueLabel"
    Me.MaximumValueLabel.Size = New System.Drawing.Size(81, 13)
    Me.MaximumValueLabel.TabIndex = 0
    Me.MaximumValueLabel.Text = "Maximum Value"
    '
    'MinimumValueLabel
    '
    Me.MinimumValueLabel.AutoSize = True
    Me.MinimumValueLabel.Location = New System.Drawing.Point(13, 30)
    Me.MinimumValueLabel.Name = "MinimumValueLabel"
    Me.MinimumValueLabel.Size = New System.Drawing.Size(75, 13)
    Me.MinimumValueLabel.TabIndex = 1
    Me.MinimumValueLabel.Text = "MinimumValue"
    '
    'SelectedValueLabel
    '
    Me.SelectedValueLabel.AutoSize = True
    Me.SelectedValueLabel.Location = New System.Drawing.Point(13, 64)
    Me.SelectedValueLabel.Name = "SelectedValueLabel"
    Me.SelectedValueLabel.Size = New System.Drawing.Size(79, 13)
    Me.SelectedValueLabel.TabIndex = 3
    Me.SelectedValueLabel.Text = "&Selected Value"
    '
    'ValueNumericUpDown
    '
    Me.ValueNumericUpDown.Location = New System.Drawing.Point(99, 64)
    Me.ValueNumericUpDown.Name = "ValueNumericUpDown"
    Me.ValueNumericUpDown.Size = New System.Drawing.Size(100, 20)
    Me.ValueNumericUpDown.TabIndex = 4
    '
    'OkButton
    '
    Me.OkButton.Location = New System.Drawing.Point(205, 64)
    Me.OkButton.Name = "OkButton"
    Me.OkButton.Size = New System.Drawing.Size(75, 23)
    Me.OkButton.TabIndex = 5
    Me.OkButton.Text = "&OK"
    Me.OkButton.UseVisualStyleBackColor = True
    '
    'CloseButton
    '
    Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.CloseButton.Location = New System.Drawing.Point(205, 93)
    Me.CloseButton.Name = "CloseButton"
    Me.CloseButton.Size = New System.Drawing.Size(75, 23)
    Me.CloseButton.TabIndex = 6
    Me.CloseButton.Text = "&Close"
    Me.CloseButton.UseVisualStyleBackColor = True
    '
    'SelectIntegerFromRangeForm
    '
    Me.AcceptButton = Me.OkButton
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.CloseButton
    Me.ClientSize = New System.Drawing.Size(292, 129)
    Me.Controls.Add(Me.CloseButton)
    Me.Controls.Add(Me.OkButton)
    Me.Controls.Add(Me.ValueNumericUpDown)
    Me.Controls.Add(Me.SelectedValueLabel)
    Me.Controls.Add(Me.MinimumValueLabel)
    Me.Controls.Add(Me.MaximumValueLabel)
    Me.Name = "SelectIntegerFromRangeForm"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "EditBadPartsForm"
    CType(Me.ValueNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents MaximumValueLabel As System.Windows.Forms.Label
  Friend WithEvents MinimumValueLabel As System.Windows.Forms.Label
  Friend WithEvents SelectedValueLabel As System.Windows.Forms.Label
  Friend WithEvents ValueNumericUpDown As System.Windows.Forms.NumericUpDown
  Friend WithEvents OkButton As System.Windows.Forms.Button
  Friend WithEvents CloseButton As System.Windows.Forms.Button
End Class
