<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUltimaOnlineClient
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
        Me.components = New System.ComponentModel.Container()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lblTotalVerdata = New System.Windows.Forms.Label()
        Me.lstVerdata = New System.Windows.Forms.ListView()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.cmdVerdataSaveAs = New System.Windows.Forms.Button()
        Me.mnuEntry = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuDeleteEntry = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.mnuEntry.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(781, 471)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.cmdVerdataSaveAs)
        Me.TabPage1.Controls.Add(Me.lblTotalVerdata)
        Me.TabPage1.Controls.Add(Me.lstVerdata)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(773, 445)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Verdata"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'lblTotalVerdata
        '
        Me.lblTotalVerdata.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotalVerdata.AutoSize = True
        Me.lblTotalVerdata.Location = New System.Drawing.Point(6, 419)
        Me.lblTotalVerdata.Name = "lblTotalVerdata"
        Me.lblTotalVerdata.Size = New System.Drawing.Size(40, 13)
        Me.lblTotalVerdata.TabIndex = 1
        Me.lblTotalVerdata.Text = "Total : "
        '
        'lstVerdata
        '
        Me.lstVerdata.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstVerdata.ContextMenuStrip = Me.mnuEntry
        Me.lstVerdata.FullRowSelect = True
        Me.lstVerdata.Location = New System.Drawing.Point(6, 6)
        Me.lstVerdata.Name = "lstVerdata"
        Me.lstVerdata.Size = New System.Drawing.Size(761, 410)
        Me.lstVerdata.TabIndex = 0
        Me.lstVerdata.UseCompatibleStateImageBehavior = False
        Me.lstVerdata.View = System.Windows.Forms.View.Details
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(773, 445)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'cmdVerdataSaveAs
        '
        Me.cmdVerdataSaveAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdVerdataSaveAs.Location = New System.Drawing.Point(692, 419)
        Me.cmdVerdataSaveAs.Name = "cmdVerdataSaveAs"
        Me.cmdVerdataSaveAs.Size = New System.Drawing.Size(75, 23)
        Me.cmdVerdataSaveAs.TabIndex = 2
        Me.cmdVerdataSaveAs.Text = "&Save As..."
        Me.cmdVerdataSaveAs.UseVisualStyleBackColor = True
        '
        'mnuEntry
        '
        Me.mnuEntry.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeleteEntry})
        Me.mnuEntry.Name = "mnuEntry"
        Me.mnuEntry.Size = New System.Drawing.Size(138, 26)
        '
        'mnuDeleteEntry
        '
        Me.mnuDeleteEntry.Name = "mnuDeleteEntry"
        Me.mnuDeleteEntry.Size = New System.Drawing.Size(152, 22)
        Me.mnuDeleteEntry.Text = "&Delete Entry"
        '
        'frmUltimaOnlineClient
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(805, 495)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "frmUltimaOnlineClient"
        Me.Text = "frmUltimaOnlineClient"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.mnuEntry.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lstVerdata As System.Windows.Forms.ListView
    Friend WithEvents lblTotalVerdata As System.Windows.Forms.Label
    Friend WithEvents cmdVerdataSaveAs As System.Windows.Forms.Button
    Friend WithEvents mnuEntry As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuDeleteEntry As System.Windows.Forms.ToolStripMenuItem
End Class
