Partial Class LabelText
    Inherits System.Windows.Forms.UserControl

  'UserControl überschreibt den Löschvorgang zum Bereinigen der Komponentenliste.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Wird vom Windows Form-Designer benötigt.
  Private components As System.ComponentModel.IContainer

  'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten mit dem Windows Form-Designer ist möglich.
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  Friend WithEvents Textbox As System.Windows.Forms.TextBox
  Friend WithEvents Label As System.Windows.Forms.Label
  Friend WithEvents OptionalLabel As System.Windows.Forms.Label
  Friend WithEvents MTooltip As System.Windows.Forms.ToolTip
    Friend WithEvents lbl_unit As System.Windows.Forms.Label
    Friend WithEvents LBL_Obligated As System.Windows.Forms.Label
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Textbox = New System.Windows.Forms.TextBox
        Me.Label = New System.Windows.Forms.Label
        Me.OptionalLabel = New System.Windows.Forms.Label
        Me.MTooltip = New System.Windows.Forms.ToolTip(Me.components)
        Me.LBL_Obligated = New System.Windows.Forms.Label
        Me.lbl_unit = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Textbox
        '
        Me.Textbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Textbox.Location = New System.Drawing.Point(64, 0)
        Me.Textbox.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Textbox.Name = "Textbox"
        Me.Textbox.Size = New System.Drawing.Size(60, 20)
        Me.Textbox.TabIndex = 0
        Me.Textbox.Text = "0"
        '
        'Label
        '
        Me.Label.BackColor = System.Drawing.Color.Transparent
        Me.Label.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label.Location = New System.Drawing.Point(0, 0)
        Me.Label.Name = "Label"
        Me.Label.Size = New System.Drawing.Size(64, 20)
        Me.Label.TabIndex = 1
        Me.Label.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label.Visible = True
        '
        'OptionalLabel
        '
        Me.OptionalLabel.BackColor = System.Drawing.Color.Transparent
        Me.OptionalLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.OptionalLabel.Location = New System.Drawing.Point(174, 0)
        Me.OptionalLabel.Name = "OptionalLabel"
        Me.OptionalLabel.Size = New System.Drawing.Size(10, 24)
        Me.OptionalLabel.TabIndex = 2
        Me.OptionalLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.OptionalLabel.Visible = False
        '
        'LBL_Obligated
        '
        Me.LBL_Obligated.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LBL_Obligated.ForeColor = System.Drawing.Color.Red
        Me.LBL_Obligated.Location = New System.Drawing.Point(0, 0)
        Me.LBL_Obligated.Name = "LBL_Obligated"
        Me.LBL_Obligated.Size = New System.Drawing.Size(12, 12)
        Me.LBL_Obligated.TabIndex = 3
        Me.LBL_Obligated.Text = "*"
        Me.LBL_Obligated.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LBL_Obligated.Visible = False
        '
        'lbl_unit
        '
        Me.lbl_unit.BackColor = System.Drawing.Color.Transparent
        Me.lbl_unit.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbl_unit.Location = New System.Drawing.Point(130, 0)
        Me.lbl_unit.Name = "lbl_unit"
        Me.lbl_unit.Size = New System.Drawing.Size(25, 20)
        Me.lbl_unit.TabIndex = 4
        Me.lbl_unit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelText
        '
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.lbl_unit)
        Me.Controls.Add(Me.LBL_Obligated)
        Me.Controls.Add(Me.OptionalLabel)
        Me.Controls.Add(Me.Label)
        Me.Controls.Add(Me.Textbox)
        Me.Name = "LabelText"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
