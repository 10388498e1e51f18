<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmChooseFac
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmdView = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.nbNiveau = New System.Windows.Forms.NumericUpDown
        Me.cboFacultes = New System.Windows.Forms.ComboBox
        Me.lblFaculte = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdMax = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        CType(Me.nbNiveau, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.cmdMax)
        Me.GroupBox1.Controls.Add(Me.cmdView)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.nbNiveau)
        Me.GroupBox1.Controls.Add(Me.cboFacultes)
        Me.GroupBox1.Controls.Add(Me.lblFaculte)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(510, 48)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Sélection de la faculté"
        '
        'cmdView
        '
        Me.cmdView.Location = New System.Drawing.Point(261, 16)
        Me.cmdView.Name = "cmdView"
        Me.cmdView.Size = New System.Drawing.Size(24, 23)
        Me.cmdView.TabIndex = 12
        Me.cmdView.Text = "?"
        Me.cmdView.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(291, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 21)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Niveau :"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'nbNiveau
        '
        Me.nbNiveau.Location = New System.Drawing.Point(349, 20)
        Me.nbNiveau.Name = "nbNiveau"
        Me.nbNiveau.Size = New System.Drawing.Size(103, 20)
        Me.nbNiveau.TabIndex = 10
        '
        'cboFacultes
        '
        Me.cboFacultes.FormattingEnabled = True
        Me.cboFacultes.Location = New System.Drawing.Point(71, 18)
        Me.cboFacultes.Name = "cboFacultes"
        Me.cboFacultes.Size = New System.Drawing.Size(184, 21)
        Me.cboFacultes.TabIndex = 9
        '
        'lblFaculte
        '
        Me.lblFaculte.Location = New System.Drawing.Point(8, 19)
        Me.lblFaculte.Name = "lblFaculte"
        Me.lblFaculte.Size = New System.Drawing.Size(57, 21)
        Me.lblFaculte.TabIndex = 8
        Me.lblFaculte.Text = "Faculté :"
        Me.lblFaculte.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(447, 76)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(366, 76)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 11
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdMax
        '
        Me.cmdMax.Location = New System.Drawing.Point(458, 18)
        Me.cmdMax.Name = "cmdMax"
        Me.cmdMax.Size = New System.Drawing.Size(41, 23)
        Me.cmdMax.TabIndex = 13
        Me.cmdMax.Text = "&Max"
        Me.cmdMax.UseVisualStyleBackColor = True
        '
        'FrmChooseFac
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(534, 111)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "FrmChooseFac"
        Me.Text = "Sélection d'une faculté"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.nbNiveau, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents nbNiveau As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboFacultes As System.Windows.Forms.ComboBox
    Friend WithEvents lblFaculte As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdView As System.Windows.Forms.Button
    Friend WithEvents cmdMax As System.Windows.Forms.Button
End Class
