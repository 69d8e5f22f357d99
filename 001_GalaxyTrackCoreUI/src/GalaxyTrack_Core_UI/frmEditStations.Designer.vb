Namespace GalaxyTrack_Core_UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditStations
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditStations))
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lblHorizSplit = New System.Windows.Forms.Label()
        Me.btnMoveDown = New System.Windows.Forms.Button()
        Me.mnuStationGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiEnabled = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiMoveUp = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiMoveDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblDBError = New System.Windows.Forms.Label()
        Me.lvwStations = New System.Windows.Forms.ListView()
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colIPAddress = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colLineNumber = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnMoveUp = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.mnuStationGrid.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.Location = New System.Drawing.Point(486, 55)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(112, 41)
        Me.btnEdit.TabIndex = 1
        Me.btnEdit.Text = "Edit"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        Me.btnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNew.Location = New System.Drawing.Point(486, 1)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(112, 48)
        Me.btnNew.TabIndex = 0
        Me.btnNew.Text = "New"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Location = New System.Drawing.Point(486, 102)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(112, 41)
        Me.btnDelete.TabIndex = 3
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnClose.Location = New System.Drawing.Point(486, 188)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(112, 41)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblHorizSplit
        '
        Me.lblHorizSplit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHorizSplit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHorizSplit.Location = New System.Drawing.Point(1, 175)
        Me.lblHorizSplit.Name = "lblHorizSplit"
        Me.lblHorizSplit.Size = New System.Drawing.Size(482, 9)
        Me.lblHorizSplit.TabIndex = 4
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMoveDown.Location = New System.Drawing.Point(486, 149)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(112, 41)
        Me.btnMoveDown.TabIndex = 5
        Me.btnMoveDown.Text = "Move  Down"
        Me.btnMoveDown.UseVisualStyleBackColor = True
        '
        'mnuStationGrid
        '
        Me.mnuStationGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiEdit, Me.cmiNew, Me.cmiDelete, Me.ToolStripSeparator1, Me.cmiEnabled, Me.ToolStripSeparator2, Me.cmiMoveUp, Me.cmiMoveDown})
        Me.mnuStationGrid.Name = "mnuStationGrid"
        Me.mnuStationGrid.ShowCheckMargin = True
        Me.mnuStationGrid.ShowImageMargin = False
        Me.mnuStationGrid.Size = New System.Drawing.Size(126, 148)
        '
        'cmiEdit
        '
        Me.cmiEdit.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmiEdit.Name = "cmiEdit"
        Me.cmiEdit.Size = New System.Drawing.Size(125, 22)
        Me.cmiEdit.Text = "Edit"
        '
        'cmiNew
        '
        Me.cmiNew.Name = "cmiNew"
        Me.cmiNew.Size = New System.Drawing.Size(125, 22)
        Me.cmiNew.Text = "New"
        '
        'cmiDelete
        '
        Me.cmiDelete.Name = "cmiDelete"
        Me.cmiDelete.Size = New System.Drawing.Size(125, 22)
        Me.cmiDelete.Text = "Delete"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(122, 6)
        Me.ToolStripSeparator1.Visible = False
        '
        'cmiEnabled
        '
        Me.cmiEnabled.Checked = True
        Me.cmiEnabled.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cmiEnabled.Name = "cmiEnabled"
        Me.cmiEnabled.Size = New System.Drawing.Size(125, 22)
        Me.cmiEnabled.Text = "Enabled"
        Me.cmiEnabled.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(122, 6)
        '
        'cmiMoveUp
        '
        Me.cmiMoveUp.Name = "cmiMoveUp"
        Me.cmiMoveUp.Size = New System.Drawing.Size(125, 22)
        Me.cmiMoveUp.Text = "Move  Up"
        '
        'cmiMoveDown
        '
        Me.cmiMoveDown.Name = "cmiMoveDown"
        Me.cmiMoveDown.Size = New System.Drawing.Size(125, 22)
        Me.cmiMoveDown.Text = "Move  Down"
        '
        'lblDBError
        '
        Me.lblDBError.BackColor = System.Drawing.Color.Red
        Me.lblDBError.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDBError.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDBError.ForeColor = System.Drawing.Color.White
        Me.lblDBError.Location = New System.Drawing.Point(1, 187)
        Me.lblDBError.Name = "lblDBError"
        Me.lblDBError.Size = New System.Drawing.Size(482, 28)
        Me.lblDBError.TabIndex = 5
        Me.lblDBError.Text = "--Database offline--"
        Me.lblDBError.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblDBError.Visible = False
        '
        'lvwStations
        '
        Me.lvwStations.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvwStations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colLineNumber, Me.colName, Me.colIPAddress})
        Me.lvwStations.ContextMenuStrip = Me.mnuStationGrid
        Me.lvwStations.FullRowSelect = True
        Me.lvwStations.GridLines = True
        Me.lvwStations.HideSelection = False
        Me.lvwStations.Location = New System.Drawing.Point(1, 0)
        Me.lvwStations.MultiSelect = False
        Me.lvwStations.Name = "lvwStations"
        Me.lvwStations.ShowGroups = False
        Me.lvwStations.Size = New System.Drawing.Size(482, 175)
        Me.lvwStations.TabIndex = 0
        Me.lvwStations.UseCompatibleStateImageBehavior = False
        Me.lvwStations.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Name"
        Me.colName.Width = 300
        '
        'colIPAddress
        '
        Me.colIPAddress.Text = "IP Address"
        Me.colIPAddress.Width = 100
        '
        'colLineNumber
        '
        Me.colLineNumber.Text = "Line No."
        Me.colLineNumber.Width = 70
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMoveUp.Location = New System.Drawing.Point(487, 7)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(112, 41)
        Me.btnMoveUp.TabIndex = 3
        Me.btnMoveUp.Text = "Move  Up"
        Me.btnMoveUp.UseVisualStyleBackColor = True
        '
        'frmEditStations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(600, 231)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblDBError)
        Me.Controls.Add(Me.lvwStations)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblHorizSplit)
        Me.Controls.Add(Me.btnMoveUp)
        Me.Controls.Add(Me.btnMoveDown)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(616, 1000)
        Me.MinimumSize = New System.Drawing.Size(616, 269)
        Me.Name = "frmEditStations"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configure Stations"
        Me.mnuStationGrid.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnEdit As Button
    Friend WithEvents btnNew As Button
    Friend WithEvents btnDelete As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents lblHorizSplit As Label
    Friend WithEvents btnMoveDown As Button
    Friend WithEvents mnuStationGrid As ContextMenuStrip
    Friend WithEvents cmiEdit As ToolStripMenuItem
    Friend WithEvents cmiDelete As ToolStripMenuItem
    Friend WithEvents cmiNew As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents cmiEnabled As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents cmiMoveUp As ToolStripMenuItem
    Friend WithEvents cmiMoveDown As ToolStripMenuItem
    Friend WithEvents lblDBError As Label
    Friend WithEvents lvwStations As ListView
    Friend WithEvents colName As ColumnHeader
    Friend WithEvents colLineNumber As ColumnHeader
    Friend WithEvents colIPAddress As ColumnHeader
    Friend WithEvents btnMoveUp As Button
    Friend WithEvents ToolTip1 As ToolTip
End Class
End Namespace
