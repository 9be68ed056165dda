<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OpeningStock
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
        Me.Label_FormName = New System.Windows.Forms.Label()
        Me.GroupBox_Variant = New System.Windows.Forms.GroupBox()
        Me.RadioButton_None = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Batch = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Serial = New System.Windows.Forms.RadioButton()
        Me.RadioButton_BatchSerial = New System.Windows.Forms.RadioButton()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.GroupBox_Variant.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label_FormName
        '
        Me.Label_FormName.AutoSize = True
        Me.Label_FormName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_FormName.Location = New System.Drawing.Point(12, 9)
        Me.Label_FormName.Name = "Label_FormName"
        Me.Label_FormName.Size = New System.Drawing.Size(13, 16)
        Me.Label_FormName.TabIndex = 0
        Me.Label_FormName.Text = "-"
        '
        'GroupBox_Variant
        '
        Me.GroupBox_Variant.Controls.Add(Me.RadioButton_None)
        Me.GroupBox_Variant.Controls.Add(Me.RadioButton_Batch)
        Me.GroupBox_Variant.Controls.Add(Me.RadioButton_Serial)
        Me.GroupBox_Variant.Controls.Add(Me.RadioButton_BatchSerial)
        Me.GroupBox_Variant.Location = New System.Drawing.Point(12, 34)
        Me.GroupBox_Variant.Name = "GroupBox_Variant"
        Me.GroupBox_Variant.Size = New System.Drawing.Size(260, 118)
        Me.GroupBox_Variant.TabIndex = 1
        Me.GroupBox_Variant.TabStop = False
        Me.GroupBox_Variant.Text = "Variant"
        '
        'RadioButton_None
        '
        Me.RadioButton_None.AutoSize = True
        Me.RadioButton_None.Location = New System.Drawing.Point(12, 20)
        Me.RadioButton_None.Name = "RadioButton_None"
        Me.RadioButton_None.Size = New System.Drawing.Size(51, 17)
        Me.RadioButton_None.TabIndex = 0
        Me.RadioButton_None.Tag = ""
        Me.RadioButton_None.Text = "None"
        Me.RadioButton_None.UseVisualStyleBackColor = True
        '
        'RadioButton_Batch
        '
        Me.RadioButton_Batch.AutoSize = True
        Me.RadioButton_Batch.Location = New System.Drawing.Point(12, 43)
        Me.RadioButton_Batch.Name = "RadioButton_Batch"
        Me.RadioButton_Batch.Size = New System.Drawing.Size(53, 17)
        Me.RadioButton_Batch.TabIndex = 1
        Me.RadioButton_Batch.Tag = "Batch"
        Me.RadioButton_Batch.Text = "Batch"
        Me.RadioButton_Batch.UseVisualStyleBackColor = True
        '
        'RadioButton_Serial
        '
        Me.RadioButton_Serial.AutoSize = True
        Me.RadioButton_Serial.Location = New System.Drawing.Point(12, 66)
        Me.RadioButton_Serial.Name = "RadioButton_Serial"
        Me.RadioButton_Serial.Size = New System.Drawing.Size(51, 17)
        Me.RadioButton_Serial.TabIndex = 2
        Me.RadioButton_Serial.Tag = "Serial"
        Me.RadioButton_Serial.Text = "Serial"
        Me.RadioButton_Serial.UseVisualStyleBackColor = True
        '
        'RadioButton_BatchSerial
        '
        Me.RadioButton_BatchSerial.AutoSize = True
        Me.RadioButton_BatchSerial.Location = New System.Drawing.Point(12, 89)
        Me.RadioButton_BatchSerial.Name = "RadioButton_BatchSerial"
        Me.RadioButton_BatchSerial.Size = New System.Drawing.Size(104, 17)
        Me.RadioButton_BatchSerial.TabIndex = 3
        Me.RadioButton_BatchSerial.Tag = "BatchSerial"
        Me.RadioButton_BatchSerial.Text = "Batch and Serial"
        Me.RadioButton_BatchSerial.UseVisualStyleBackColor = True
        '
        'Button_OK
        '
        Me.Button_OK.Location = New System.Drawing.Point(201, 160)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(71, 21)
        Me.Button_OK.TabIndex = 2
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'OpeningStock
        '
        Me.AcceptButton = Me.Button_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 191)
        Me.Controls.Add(Me.Label_FormName)
        Me.Controls.Add(Me.GroupBox_Variant)
        Me.Controls.Add(Me.Button_OK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OpeningStock"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Opening Stock"
        Me.GroupBox_Variant.ResumeLayout(False)
        Me.GroupBox_Variant.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_FormName As System.Windows.Forms.Label
    Friend WithEvents GroupBox_Variant As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton_None As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Batch As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Serial As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_BatchSerial As System.Windows.Forms.RadioButton
    Friend WithEvents Button_OK As System.Windows.Forms.Button
End Class
