<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataImportUtility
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
        Me.Panel_Top = New System.Windows.Forms.Panel()
        Me.CheckBox_NewLine = New System.Windows.Forms.CheckBox()
        Me.Button_Export = New System.Windows.Forms.Button()
        Me.Label_FormName = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DateTimePicker_ENtryDate = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBox_Branch = New System.Windows.Forms.ComboBox()
        Me.Button_Import = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button_Browse = New System.Windows.Forms.Button()
        Me.TextBox_Path = New System.Windows.Forms.TextBox()
        Me.TabControl_Import = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.DataGridView_ImportData = New System.Windows.Forms.DataGridView()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.DataGridView_Log = New System.Windows.Forms.DataGridView()
        Me.Panel_Top.SuspendLayout()
        Me.TabControl_Import.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DataGridView_ImportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.DataGridView_Log, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel_Top
        '
        Me.Panel_Top.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Top.Controls.Add(Me.CheckBox_NewLine)
        Me.Panel_Top.Controls.Add(Me.Button_Export)
        Me.Panel_Top.Controls.Add(Me.Label_FormName)
        Me.Panel_Top.Controls.Add(Me.Label3)
        Me.Panel_Top.Controls.Add(Me.DateTimePicker_ENtryDate)
        Me.Panel_Top.Controls.Add(Me.Label2)
        Me.Panel_Top.Controls.Add(Me.ComboBox_Branch)
        Me.Panel_Top.Controls.Add(Me.Button_Import)
        Me.Panel_Top.Controls.Add(Me.Label1)
        Me.Panel_Top.Controls.Add(Me.Button_Browse)
        Me.Panel_Top.Controls.Add(Me.TextBox_Path)
        Me.Panel_Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel_Top.Location = New System.Drawing.Point(0, 0)
        Me.Panel_Top.Name = "Panel_Top"
        Me.Panel_Top.Size = New System.Drawing.Size(932, 71)
        Me.Panel_Top.TabIndex = 0
        '
        'CheckBox_NewLine
        '
        Me.CheckBox_NewLine.AutoSize = True
        Me.CheckBox_NewLine.Location = New System.Drawing.Point(443, 40)
        Me.CheckBox_NewLine.Name = "CheckBox_NewLine"
        Me.CheckBox_NewLine.Size = New System.Drawing.Size(114, 17)
        Me.CheckBox_NewLine.TabIndex = 10
        Me.CheckBox_NewLine.Text = "Remove New Line"
        Me.CheckBox_NewLine.UseVisualStyleBackColor = True
        '
        'Button_Export
        '
        Me.Button_Export.Location = New System.Drawing.Point(643, 38)
        Me.Button_Export.Name = "Button_Export"
        Me.Button_Export.Size = New System.Drawing.Size(71, 21)
        Me.Button_Export.TabIndex = 9
        Me.Button_Export.Text = "Export Log"
        Me.Button_Export.UseVisualStyleBackColor = True
        '
        'Label_FormName
        '
        Me.Label_FormName.AutoSize = True
        Me.Label_FormName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_FormName.Location = New System.Drawing.Point(730, 15)
        Me.Label_FormName.Name = "Label_FormName"
        Me.Label_FormName.Size = New System.Drawing.Size(13, 16)
        Me.Label_FormName.TabIndex = 8
        Me.Label_FormName.Text = "-"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(278, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Entry Date"
        '
        'DateTimePicker_ENtryDate
        '
        Me.DateTimePicker_ENtryDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker_ENtryDate.Location = New System.Drawing.Point(338, 38)
        Me.DateTimePicker_ENtryDate.Name = "DateTimePicker_ENtryDate"
        Me.DateTimePicker_ENtryDate.Size = New System.Drawing.Size(102, 20)
        Me.DateTimePicker_ENtryDate.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Branch"
        '
        'ComboBox_Branch
        '
        Me.ComboBox_Branch.FormattingEnabled = True
        Me.ComboBox_Branch.Location = New System.Drawing.Point(56, 38)
        Me.ComboBox_Branch.Name = "ComboBox_Branch"
        Me.ComboBox_Branch.Size = New System.Drawing.Size(213, 21)
        Me.ComboBox_Branch.TabIndex = 4
        '
        'Button_Import
        '
        Me.Button_Import.Location = New System.Drawing.Point(643, 11)
        Me.Button_Import.Name = "Button_Import"
        Me.Button_Import.Size = New System.Drawing.Size(71, 21)
        Me.Button_Import.TabIndex = 3
        Me.Button_Import.Text = "Import"
        Me.Button_Import.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "File Path"
        '
        'Button_Browse
        '
        Me.Button_Browse.Location = New System.Drawing.Point(566, 11)
        Me.Button_Browse.Name = "Button_Browse"
        Me.Button_Browse.Size = New System.Drawing.Size(71, 21)
        Me.Button_Browse.TabIndex = 1
        Me.Button_Browse.Text = "Browse"
        Me.Button_Browse.UseVisualStyleBackColor = True
        '
        'TextBox_Path
        '
        Me.TextBox_Path.Location = New System.Drawing.Point(56, 11)
        Me.TextBox_Path.Name = "TextBox_Path"
        Me.TextBox_Path.Size = New System.Drawing.Size(501, 20)
        Me.TextBox_Path.TabIndex = 0
        '
        'TabControl_Import
        '
        Me.TabControl_Import.Controls.Add(Me.TabPage1)
        Me.TabControl_Import.Controls.Add(Me.TabPage2)
        Me.TabControl_Import.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl_Import.Location = New System.Drawing.Point(0, 71)
        Me.TabControl_Import.Name = "TabControl_Import"
        Me.TabControl_Import.SelectedIndex = 0
        Me.TabControl_Import.Size = New System.Drawing.Size(932, 347)
        Me.TabControl_Import.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DataGridView_ImportData)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(924, 321)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Import"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'DataGridView_ImportData
        '
        Me.DataGridView_ImportData.AllowUserToAddRows = False
        Me.DataGridView_ImportData.AllowUserToDeleteRows = False
        Me.DataGridView_ImportData.AllowUserToOrderColumns = True
        Me.DataGridView_ImportData.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView_ImportData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_ImportData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_ImportData.Location = New System.Drawing.Point(3, 3)
        Me.DataGridView_ImportData.Name = "DataGridView_ImportData"
        Me.DataGridView_ImportData.ReadOnly = True
        Me.DataGridView_ImportData.Size = New System.Drawing.Size(918, 315)
        Me.DataGridView_ImportData.TabIndex = 2
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.DataGridView_Log)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(743, 321)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Log"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'DataGridView_Log
        '
        Me.DataGridView_Log.AllowUserToAddRows = False
        Me.DataGridView_Log.AllowUserToDeleteRows = False
        Me.DataGridView_Log.AllowUserToOrderColumns = True
        Me.DataGridView_Log.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView_Log.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_Log.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_Log.Location = New System.Drawing.Point(3, 3)
        Me.DataGridView_Log.Name = "DataGridView_Log"
        Me.DataGridView_Log.ReadOnly = True
        Me.DataGridView_Log.Size = New System.Drawing.Size(737, 315)
        Me.DataGridView_Log.TabIndex = 3
        '
        'DataImportUtility
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(932, 418)
        Me.Controls.Add(Me.TabControl_Import)
        Me.Controls.Add(Me.Panel_Top)
        Me.KeyPreview = True
        Me.Name = "DataImportUtility"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Data Import Utility"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Panel_Top.ResumeLayout(False)
        Me.Panel_Top.PerformLayout()
        Me.TabControl_Import.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.DataGridView_ImportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        CType(Me.DataGridView_Log, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel_Top As System.Windows.Forms.Panel
    Friend WithEvents Button_Browse As System.Windows.Forms.Button
    Friend WithEvents TextBox_Path As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button_Import As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBox_Branch As System.Windows.Forms.ComboBox
    Friend WithEvents DateTimePicker_ENtryDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents TabControl_Import As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents DataGridView_ImportData As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents DataGridView_Log As System.Windows.Forms.DataGridView
    Friend WithEvents Label_FormName As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button_Export As System.Windows.Forms.Button
    Friend WithEvents CheckBox_NewLine As System.Windows.Forms.CheckBox
End Class
