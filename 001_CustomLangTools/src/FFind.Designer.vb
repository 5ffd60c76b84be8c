<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FFind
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FFind))
        Me.checkboxWholeWords = New System.Windows.Forms.CheckBox
        Me.checkboxUppercase = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rbtnDown = New System.Windows.Forms.RadioButton
        Me.rbtnUp = New System.Windows.Forms.RadioButton
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'checkboxWholeWords
        '
        Me.checkboxWholeWords.Location = New System.Drawing.Point(12, 31)
        Me.checkboxWholeWords.Name = "checkboxWholeWords"
        Me.checkboxWholeWords.Size = New System.Drawing.Size(144, 17)
        Me.checkboxWholeWords.TabIndex = 0
        Me.checkboxWholeWords.Text = "Whole words only"
        Me.checkboxWholeWords.UseVisualStyleBackColor = True
        '
        'checkboxUppercase
        '
        Me.checkboxUppercase.Location = New System.Drawing.Point(12, 54)
        Me.checkboxUppercase.Name = "checkboxUppercase"
        Me.checkboxUppercase.Size = New System.Drawing.Size(144, 24)
        Me.checkboxUppercase.TabIndex = 1
        Me.checkboxUppercase.Text = "Uppercase/Tiny"
        Me.checkboxUppercase.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbtnDown)
        Me.GroupBox1.Controls.Add(Me.rbtnUp)
        Me.GroupBox1.Location = New System.Drawing.Point(162, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(80, 70)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Direction"
        '
        'rbtnDown
        '
        Me.rbtnDown.Checked = True
        Me.rbtnDown.Location = New System.Drawing.Point(6, 42)
        Me.rbtnDown.Name = "rbtnDown"
        Me.rbtnDown.Size = New System.Drawing.Size(68, 24)
        Me.rbtnDown.TabIndex = 1
        Me.rbtnDown.TabStop = True
        Me.rbtnDown.Text = "Down"
        Me.rbtnDown.UseVisualStyleBackColor = True
        '
        'rbtnUp
        '
        Me.rbtnUp.Location = New System.Drawing.Point(6, 19)
        Me.rbtnUp.Name = "rbtnUp"
        Me.rbtnUp.Size = New System.Drawing.Size(68, 24)
        Me.rbtnUp.TabIndex = 0
        Me.rbtnUp.Text = "Up"
        Me.rbtnUp.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(35, 98)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 3
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(136, 98)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'FFind
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(254, 142)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.checkboxUppercase)
        Me.Controls.Add(Me.checkboxWholeWords)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FFind"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents checkboxWholeWords As System.Windows.Forms.CheckBox
    Friend WithEvents checkboxUppercase As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbtnDown As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnUp As System.Windows.Forms.RadioButton
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
