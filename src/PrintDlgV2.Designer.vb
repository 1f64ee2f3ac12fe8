<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintDlgV2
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Printlist = New System.Windows.Forms.ComboBox
        Me.threeholechk = New System.Windows.Forms.CheckBox
        Me.InsertBlank = New System.Windows.Forms.CheckBox
        Me.Dplexflip = New System.Windows.Forms.CheckBox
        Me.PrinttoPDF = New System.Windows.Forms.CheckBox
        Me.Duplexchk = New System.Windows.Forms.CheckBox
        Me.Advancedbtn = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Copies = New System.Windows.Forms.NumericUpDown
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.RadioButton3 = New System.Windows.Forms.RadioButton
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        CType(Me.Copies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(7, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 21)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Printer"
        '
        'Printlist
        '
        Me.Printlist.FormattingEnabled = True
        Me.Printlist.Location = New System.Drawing.Point(71, 12)
        Me.Printlist.Name = "Printlist"
        Me.Printlist.Size = New System.Drawing.Size(382, 21)
        Me.Printlist.TabIndex = 4
        '
        'threeholechk
        '
        Me.threeholechk.AutoSize = True
        Me.threeholechk.Location = New System.Drawing.Point(113, 69)
        Me.threeholechk.Name = "threeholechk"
        Me.threeholechk.Size = New System.Drawing.Size(126, 17)
        Me.threeholechk.TabIndex = 34
        Me.threeholechk.Text = "Format 3 Hole Punch"
        Me.threeholechk.UseVisualStyleBackColor = True
        '
        'InsertBlank
        '
        Me.InsertBlank.AutoSize = True
        Me.InsertBlank.Location = New System.Drawing.Point(24, 93)
        Me.InsertBlank.Name = "InsertBlank"
        Me.InsertBlank.Size = New System.Drawing.Size(192, 17)
        Me.InsertBlank.TabIndex = 33
        Me.InsertBlank.Text = "Force New Document to new page"
        Me.InsertBlank.UseVisualStyleBackColor = True
        '
        'Dplexflip
        '
        Me.Dplexflip.AutoSize = True
        Me.Dplexflip.Location = New System.Drawing.Point(85, 46)
        Me.Dplexflip.Name = "Dplexflip"
        Me.Dplexflip.Size = New System.Drawing.Size(42, 17)
        Me.Dplexflip.TabIndex = 32
        Me.Dplexflip.Text = "Flip"
        Me.Dplexflip.UseVisualStyleBackColor = True
        Me.Dplexflip.Visible = False
        '
        'PrinttoPDF
        '
        Me.PrinttoPDF.AutoSize = True
        Me.PrinttoPDF.Location = New System.Drawing.Point(24, 70)
        Me.PrinttoPDF.Name = "PrinttoPDF"
        Me.PrinttoPDF.Size = New System.Drawing.Size(83, 17)
        Me.PrinttoPDF.TabIndex = 31
        Me.PrinttoPDF.Text = "Print to PDF"
        Me.PrinttoPDF.UseVisualStyleBackColor = True
        '
        'Duplexchk
        '
        Me.Duplexchk.AutoSize = True
        Me.Duplexchk.Location = New System.Drawing.Point(24, 46)
        Me.Duplexchk.Name = "Duplexchk"
        Me.Duplexchk.Size = New System.Drawing.Size(59, 17)
        Me.Duplexchk.TabIndex = 30
        Me.Duplexchk.Text = "Duplex"
        Me.Duplexchk.UseVisualStyleBackColor = True
        '
        'Advancedbtn
        '
        Me.Advancedbtn.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Advancedbtn.Location = New System.Drawing.Point(317, 150)
        Me.Advancedbtn.Name = "Advancedbtn"
        Me.Advancedbtn.Size = New System.Drawing.Size(67, 23)
        Me.Advancedbtn.TabIndex = 38
        Me.Advancedbtn.Text = "Advanced"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(318, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(143, 62)
        Me.Label3.TabIndex = 37
        Me.Label3.Text = "To set advanced printer settings such as the paper tray and print quality click t" & _
            "he advanced button below."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(317, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 36
        Me.Label5.Text = "Copies"
        '
        'Copies
        '
        Me.Copies.Location = New System.Drawing.Point(365, 47)
        Me.Copies.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.Copies.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Copies.Name = "Copies"
        Me.Copies.Size = New System.Drawing.Size(73, 20)
        Me.Copies.TabIndex = 35
        Me.Copies.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(317, 222)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 39
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(386, 222)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 40
        Me.Cancel_Button.Text = "Cancel"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New System.Drawing.Point(12, 10)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(93, 17)
        Me.RadioButton1.TabIndex = 7
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "All Documents"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.NumericUpDown2)
        Me.GroupBox1.Controls.Add(Me.NumericUpDown1)
        Me.GroupBox1.Controls.Add(Me.RadioButton3)
        Me.GroupBox1.Controls.Add(Me.RadioButton2)
        Me.GroupBox1.Controls.Add(Me.RadioButton1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 115)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(278, 136)
        Me.GroupBox1.TabIndex = 41
        Me.GroupBox1.TabStop = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(186, 35)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(20, 13)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "To"
        Me.Label6.Visible = False
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.Location = New System.Drawing.Point(212, 33)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.NumericUpDown2.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(56, 20)
        Me.NumericUpDown2.TabIndex = 11
        Me.NumericUpDown2.Value = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.NumericUpDown2.Visible = False
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(124, 33)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(56, 20)
        Me.NumericUpDown1.TabIndex = 10
        Me.NumericUpDown1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Visible = False
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Location = New System.Drawing.Point(12, 56)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(106, 17)
        Me.RadioButton3.TabIndex = 9
        Me.RadioButton3.Text = "Single Document"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(12, 33)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(57, 17)
        Me.RadioButton2.TabIndex = 8
        Me.RadioButton2.Text = "Range"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(13, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(231, 54)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "If the index is being printed it is document 1 you will need to add 1 to the inde" & _
            "x number for the actual document to print."
        '
        'PrintDlgV2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(482, 257)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.Advancedbtn)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Copies)
        Me.Controls.Add(Me.threeholechk)
        Me.Controls.Add(Me.InsertBlank)
        Me.Controls.Add(Me.Dplexflip)
        Me.Controls.Add(Me.PrinttoPDF)
        Me.Controls.Add(Me.Duplexchk)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Printlist)
        Me.Name = "PrintDlgV2"
        Me.Text = "Printer Settings"
        CType(Me.Copies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Printlist As System.Windows.Forms.ComboBox
    Friend WithEvents threeholechk As System.Windows.Forms.CheckBox
    Friend WithEvents InsertBlank As System.Windows.Forms.CheckBox
    Friend WithEvents Dplexflip As System.Windows.Forms.CheckBox
    Friend WithEvents PrinttoPDF As System.Windows.Forms.CheckBox
    Friend WithEvents Duplexchk As System.Windows.Forms.CheckBox
    Friend WithEvents Advancedbtn As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Copies As System.Windows.Forms.NumericUpDown
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
