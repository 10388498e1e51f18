<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.trvClasses = New System.Windows.Forms.TreeView()
        Me.mnuClasses = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tlAddSubClass = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlRemoveClass = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExpandToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FixToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.grpClass = New System.Windows.Forms.GroupBox()
        Me.txtTotal = New System.Windows.Forms.TextBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnClasses = New System.Windows.Forms.Panel()
        Me.grpFacultes = New System.Windows.Forms.GroupBox()
        Me.cmdAjouter = New System.Windows.Forms.Button()
        Me.lstFac = New System.Windows.Forms.ListView()
        Me.clFac = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clNiveau = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clDesc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.nbArmorLVL = New System.Windows.Forms.NumericUpDown()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.MainToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FacultésToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModificationDesFacultésToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdateGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClasses.SuspendLayout()
        Me.grpClass.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.grpFacultes.SuspendLayout()
        CType(Me.nbArmorLVL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'trvClasses
        '
        Me.trvClasses.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.trvClasses.ContextMenuStrip = Me.mnuClasses
        Me.trvClasses.ImageIndex = 1
        Me.trvClasses.ImageList = Me.ImageList1
        Me.trvClasses.Location = New System.Drawing.Point(12, 38)
        Me.trvClasses.Name = "trvClasses"
        Me.trvClasses.SelectedImageIndex = 1
        Me.trvClasses.Size = New System.Drawing.Size(236, 657)
        Me.trvClasses.TabIndex = 0
        '
        'mnuClasses
        '
        Me.mnuClasses.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlAddSubClass, Me.tlRemoveClass, Me.ExpandToolStripMenuItem, Me.FixToolStripMenuItem})
        Me.mnuClasses.Name = "mnuClasses"
        Me.mnuClasses.Size = New System.Drawing.Size(147, 92)
        '
        'tlAddSubClass
        '
        Me.tlAddSubClass.Name = "tlAddSubClass"
        Me.tlAddSubClass.Size = New System.Drawing.Size(146, 22)
        Me.tlAddSubClass.Text = "&Add SubClass"
        '
        'tlRemoveClass
        '
        Me.tlRemoveClass.Name = "tlRemoveClass"
        Me.tlRemoveClass.Size = New System.Drawing.Size(146, 22)
        Me.tlRemoveClass.Text = "&Delete Class"
        '
        'ExpandToolStripMenuItem
        '
        Me.ExpandToolStripMenuItem.Name = "ExpandToolStripMenuItem"
        Me.ExpandToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.ExpandToolStripMenuItem.Text = "&Expand"
        '
        'FixToolStripMenuItem
        '
        Me.FixToolStripMenuItem.Name = "FixToolStripMenuItem"
        Me.FixToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.FixToolStripMenuItem.Text = "&Fix"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Magenta
        Me.ImageList1.Images.SetKeyName(0, "gear_2.bmp")
        Me.ImageList1.Images.SetKeyName(1, "VSObject_Library.bmp")
        Me.ImageList1.Images.SetKeyName(2, "ActionRequired_03.bmp")
        '
        'grpClass
        '
        Me.grpClass.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpClass.Controls.Add(Me.txtTotal)
        Me.grpClass.Controls.Add(Me.SplitContainer1)
        Me.grpClass.Controls.Add(Me.Label5)
        Me.grpClass.Controls.Add(Me.Label4)
        Me.grpClass.Controls.Add(Me.nbArmorLVL)
        Me.grpClass.Controls.Add(Me.txtDesc)
        Me.grpClass.Controls.Add(Me.Label2)
        Me.grpClass.Controls.Add(Me.txtName)
        Me.grpClass.Controls.Add(Me.Label3)
        Me.grpClass.Location = New System.Drawing.Point(254, 38)
        Me.grpClass.Name = "grpClass"
        Me.grpClass.Size = New System.Drawing.Size(746, 657)
        Me.grpClass.TabIndex = 1
        Me.grpClass.TabStop = False
        '
        'txtTotal
        '
        Me.txtTotal.Location = New System.Drawing.Point(648, 16)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.ReadOnly = True
        Me.txtTotal.Size = New System.Drawing.Size(48, 20)
        Me.txtTotal.TabIndex = 17
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Location = New System.Drawing.Point(9, 65)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnClasses)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.grpFacultes)
        Me.SplitContainer1.Size = New System.Drawing.Size(731, 586)
        Me.SplitContainer1.SplitterDistance = 417
        Me.SplitContainer1.TabIndex = 18
        '
        'pnClasses
        '
        Me.pnClasses.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnClasses.AutoScroll = True
        Me.pnClasses.Location = New System.Drawing.Point(8, 3)
        Me.pnClasses.Name = "pnClasses"
        Me.pnClasses.Size = New System.Drawing.Size(715, 409)
        Me.pnClasses.TabIndex = 8
        '
        'grpFacultes
        '
        Me.grpFacultes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpFacultes.Controls.Add(Me.cmdAjouter)
        Me.grpFacultes.Controls.Add(Me.lstFac)
        Me.grpFacultes.Location = New System.Drawing.Point(8, 8)
        Me.grpFacultes.Name = "grpFacultes"
        Me.grpFacultes.Size = New System.Drawing.Size(715, 152)
        Me.grpFacultes.TabIndex = 13
        Me.grpFacultes.TabStop = False
        Me.grpFacultes.Text = "Facultés"
        '
        'cmdAjouter
        '
        Me.cmdAjouter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAjouter.Location = New System.Drawing.Point(634, 123)
        Me.cmdAjouter.Name = "cmdAjouter"
        Me.cmdAjouter.Size = New System.Drawing.Size(75, 23)
        Me.cmdAjouter.TabIndex = 1
        Me.cmdAjouter.Text = "&Ajouter"
        Me.cmdAjouter.UseVisualStyleBackColor = True
        '
        'lstFac
        '
        Me.lstFac.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFac.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clFac, Me.clNiveau, Me.clDesc})
        Me.lstFac.FullRowSelect = True
        Me.lstFac.LargeImageList = Me.ImageList1
        Me.lstFac.Location = New System.Drawing.Point(6, 19)
        Me.lstFac.MultiSelect = False
        Me.lstFac.Name = "lstFac"
        Me.lstFac.Size = New System.Drawing.Size(619, 124)
        Me.lstFac.SmallImageList = Me.ImageList1
        Me.lstFac.TabIndex = 0
        Me.lstFac.UseCompatibleStateImageBehavior = False
        Me.lstFac.View = System.Windows.Forms.View.Details
        '
        'clFac
        '
        Me.clFac.Text = "Faculté"
        Me.clFac.Width = 200
        '
        'clNiveau
        '
        Me.clNiveau.Text = "Niveau"
        Me.clNiveau.Width = 70
        '
        'clDesc
        '
        Me.clDesc.Text = "Description"
        Me.clDesc.Width = 300
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(529, 15)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(110, 20)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Total des skills :"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(329, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(110, 20)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Niveau d'armure :"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'nbArmorLVL
        '
        Me.nbArmorLVL.Location = New System.Drawing.Point(448, 15)
        Me.nbArmorLVL.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nbArmorLVL.Name = "nbArmorLVL"
        Me.nbArmorLVL.Size = New System.Drawing.Size(48, 20)
        Me.nbArmorLVL.TabIndex = 14
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(95, 39)
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(659, 20)
        Me.txtDesc.TabIndex = 12
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(9, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 20)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Desc :"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(95, 16)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(228, 20)
        Me.txtName.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 20)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Nom :"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MainToolStripMenuItem, Me.FacultésToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1012, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'MainToolStripMenuItem
        '
        Me.MainToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ExitToolStripMenuItem})
        Me.MainToolStripMenuItem.Name = "MainToolStripMenuItem"
        Me.MainToolStripMenuItem.Size = New System.Drawing.Size(54, 20)
        Me.MainToolStripMenuItem.Text = "&Fichier"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(115, 22)
        Me.ToolStripMenuItem1.Text = "&Save All"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(115, 22)
        Me.ExitToolStripMenuItem.Text = "&Exit"
        '
        'FacultésToolStripMenuItem
        '
        Me.FacultésToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ModificationDesFacultésToolStripMenuItem, Me.mnuUpdateGroup})
        Me.FacultésToolStripMenuItem.Name = "FacultésToolStripMenuItem"
        Me.FacultésToolStripMenuItem.Size = New System.Drawing.Size(62, 20)
        Me.FacultésToolStripMenuItem.Text = "&Facultés"
        '
        'ModificationDesFacultésToolStripMenuItem
        '
        Me.ModificationDesFacultésToolStripMenuItem.Name = "ModificationDesFacultésToolStripMenuItem"
        Me.ModificationDesFacultésToolStripMenuItem.Size = New System.Drawing.Size(264, 22)
        Me.ModificationDesFacultésToolStripMenuItem.Text = "&Modification des facultés"
        '
        'mnuUpdateGroup
        '
        Me.mnuUpdateGroup.Name = "mnuUpdateGroup"
        Me.mnuUpdateGroup.Size = New System.Drawing.Size(264, 22)
        Me.mnuUpdateGroup.Text = "Mise à jour des groupes des facultés"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1012, 707)
        Me.Controls.Add(Me.grpClass)
        Me.Controls.Add(Me.trvClasses)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "DoppelGanger - MySQL Garvadex Class Connector"
        Me.mnuClasses.ResumeLayout(False)
        Me.grpClass.ResumeLayout(False)
        Me.grpClass.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.grpFacultes.ResumeLayout(False)
        CType(Me.nbArmorLVL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents trvClasses As System.Windows.Forms.TreeView
    Friend WithEvents grpClass As System.Windows.Forms.GroupBox
    Friend WithEvents mnuClasses As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tlAddSubClass As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlRemoveClass As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents MainToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FacultésToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnClasses As System.Windows.Forms.Panel
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nbArmorLVL As System.Windows.Forms.NumericUpDown
    Friend WithEvents grpFacultes As System.Windows.Forms.GroupBox
    Friend WithEvents cmdAjouter As System.Windows.Forms.Button
    Friend WithEvents ModificationDesFacultésToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUpdateGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpandToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtTotal As System.Windows.Forms.TextBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents FixToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lstFac As System.Windows.Forms.ListView
    Friend WithEvents clFac As System.Windows.Forms.ColumnHeader
    Friend WithEvents clNiveau As System.Windows.Forms.ColumnHeader
    Friend WithEvents clDesc As System.Windows.Forms.ColumnHeader

End Class
