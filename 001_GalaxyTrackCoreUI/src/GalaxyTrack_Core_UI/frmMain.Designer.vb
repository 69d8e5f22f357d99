Namespace GalaxyTrack_Core_UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MenuBar = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsEditStations = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpContents = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpIndex = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.tsslHostServiceStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslGalaxyDBStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslBeldatraDBStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslDigitalIO = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlStationStatus = New System.Windows.Forms.Panel()
        Me.dgvStationStatus = New System.Windows.Forms.DataGridView()
        Me.colLineNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIPAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIPStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEnabled = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chkMinimizeToSysTray = New System.Windows.Forms.CheckBox()
        Me.chkKeepWindowOnTop = New System.Windows.Forms.CheckBox()
        Me.MenuBar.SuspendLayout()
        Me.StatusBar.SuspendLayout()
        Me.pnlStationStatus.SuspendLayout()
        CType(Me.dgvStationStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuBar
        '
        Me.MenuBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuTools, Me.mnuHelp})
        Me.MenuBar.Location = New System.Drawing.Point(0, 0)
        Me.MenuBar.Name = "MenuBar"
        Me.MenuBar.Size = New System.Drawing.Size(624, 24)
        Me.MenuBar.TabIndex = 0
        Me.MenuBar.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(92, 22)
        Me.mnuFileExit.Text = "E&xit"
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsEditStations, Me.mnuToolsOptions})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(48, 20)
        Me.mnuTools.Text = "&Tools"
        '
        'mnuToolsEditStations
        '
        Me.mnuToolsEditStations.Enabled = False
        Me.mnuToolsEditStations.Name = "mnuToolsEditStations"
        Me.mnuToolsEditStations.Size = New System.Drawing.Size(152, 22)
        Me.mnuToolsEditStations.Text = "&Edit Stations..."
        '
        'mnuToolsOptions
        '
        Me.mnuToolsOptions.Name = "mnuToolsOptions"
        Me.mnuToolsOptions.Size = New System.Drawing.Size(152, 22)
        Me.mnuToolsOptions.Text = "&Options..."
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpContents, Me.mnuHelpIndex, Me.mnuHelpSearch, Me.mnuHelpSeparator1, Me.mnuHelpAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpContents
        '
        Me.mnuHelpContents.Name = "mnuHelpContents"
        Me.mnuHelpContents.Size = New System.Drawing.Size(122, 22)
        Me.mnuHelpContents.Text = "&Contents"
        '
        'mnuHelpIndex
        '
        Me.mnuHelpIndex.Name = "mnuHelpIndex"
        Me.mnuHelpIndex.Size = New System.Drawing.Size(122, 22)
        Me.mnuHelpIndex.Text = "&Index"
        '
        'mnuHelpSearch
        '
        Me.mnuHelpSearch.Name = "mnuHelpSearch"
        Me.mnuHelpSearch.Size = New System.Drawing.Size(122, 22)
        Me.mnuHelpSearch.Text = "&Search"
        '
        'mnuHelpSeparator1
        '
        Me.mnuHelpSeparator1.Name = "mnuHelpSeparator1"
        Me.mnuHelpSeparator1.Size = New System.Drawing.Size(119, 6)
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(122, 22)
        Me.mnuHelpAbout.Text = "&About..."
        '
        'StatusBar
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslHostServiceStatus, Me.tsslGalaxyDBStatus, Me.tsslBeldatraDBStatus, Me.tsslDigitalIO})
        Me.StatusBar.Location = New System.Drawing.Point(0, 337)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.ShowItemToolTips = True
        Me.StatusBar.Size = New System.Drawing.Size(624, 24)
        Me.StatusBar.TabIndex = 1
        Me.StatusBar.Text = "StatusStrip1"
        '
        'tsslHostServiceStatus
        '
        Me.tsslHostServiceStatus.AutoSize = False
        Me.tsslHostServiceStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslHostServiceStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.tsslHostServiceStatus.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslHostServiceStatus.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.tsslHostServiceStatus.Name = "tsslHostServiceStatus"
        Me.tsslHostServiceStatus.Size = New System.Drawing.Size(150, 19)
        '
        'tsslGalaxyDBStatus
        '
        Me.tsslGalaxyDBStatus.AutoSize = False
        Me.tsslGalaxyDBStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslGalaxyDBStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.tsslGalaxyDBStatus.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslGalaxyDBStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsslGalaxyDBStatus.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.tsslGalaxyDBStatus.Name = "tsslGalaxyDBStatus"
        Me.tsslGalaxyDBStatus.Size = New System.Drawing.Size(150, 19)
        '
        'tsslBeldatraDBStatus
        '
        Me.tsslBeldatraDBStatus.AutoSize = False
        Me.tsslBeldatraDBStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslBeldatraDBStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.tsslBeldatraDBStatus.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslBeldatraDBStatus.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.tsslBeldatraDBStatus.Name = "tsslBeldatraDBStatus"
        Me.tsslBeldatraDBStatus.Size = New System.Drawing.Size(150, 19)
        '
        'tsslDigitalIO
        '
        Me.tsslDigitalIO.AutoSize = False
        Me.tsslDigitalIO.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslDigitalIO.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.tsslDigitalIO.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslDigitalIO.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.tsslDigitalIO.Name = "tsslDigitalIO"
        Me.tsslDigitalIO.Size = New System.Drawing.Size(150, 19)
        '
        'pnlStationStatus
        '
        Me.pnlStationStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlStationStatus.Controls.Add(Me.dgvStationStatus)
        Me.pnlStationStatus.Controls.Add(Me.chkMinimizeToSysTray)
        Me.pnlStationStatus.Controls.Add(Me.chkKeepWindowOnTop)
        Me.pnlStationStatus.Location = New System.Drawing.Point(0, 24)
        Me.pnlStationStatus.Name = "pnlStationStatus"
        Me.pnlStationStatus.Size = New System.Drawing.Size(624, 313)
        Me.pnlStationStatus.TabIndex = 2
        '
        'dgvStationStatus
        '
        Me.dgvStationStatus.AllowUserToAddRows = False
        Me.dgvStationStatus.AllowUserToDeleteRows = False
        Me.dgvStationStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvStationStatus.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgvStationStatus.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvStationStatus.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colLineNumber, Me.colName, Me.colIPAddress, Me.colIPStatus, Me.colEnabled, Me.colStatus})
        Me.dgvStationStatus.Location = New System.Drawing.Point(3, 3)
        Me.dgvStationStatus.MultiSelect = False
        Me.dgvStationStatus.Name = "dgvStationStatus"
        Me.dgvStationStatus.ReadOnly = True
        Me.dgvStationStatus.RowHeadersVisible = False
        Me.dgvStationStatus.Size = New System.Drawing.Size(618, 280)
        Me.dgvStationStatus.TabIndex = 0
        '
        'colLineNumber
        '
        Me.colLineNumber.HeaderText = "Line"
        Me.colLineNumber.Name = "colLineNumber"
        Me.colLineNumber.ReadOnly = True
        '
        'colName
        '
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        '
        'colIPAddress
        '
        Me.colIPAddress.HeaderText = "IP Address"
        Me.colIPAddress.Name = "colIPAddress"
        Me.colIPAddress.ReadOnly = True
        '
        'colIPStatus
        '
        Me.colIPStatus.HeaderText = "IP Status"
        Me.colIPStatus.Name = "colIPStatus"
        Me.colIPStatus.ReadOnly = True
        '
        'colEnabled
        '
        Me.colEnabled.HeaderText = "Enabled"
        Me.colEnabled.Name = "colEnabled"
        Me.colEnabled.ReadOnly = True
        '
        'colStatus
        '
        Me.colStatus.HeaderText = "Status"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        '
        'chkMinimizeToSysTray
        '
        Me.chkMinimizeToSysTray.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkMinimizeToSysTray.AutoSize = True
        Me.chkMinimizeToSysTray.Location = New System.Drawing.Point(3, 289)
        Me.chkMinimizeToSysTray.Name = "chkMinimizeToSysTray"
        Me.chkMinimizeToSysTray.Size = New System.Drawing.Size(141, 17)
        Me.chkMinimizeToSysTray.TabIndex = 1
        Me.chkMinimizeToSysTray.Text = "Minimize to system tray"
        Me.chkMinimizeToSysTray.UseVisualStyleBackColor = True
        '
        'chkKeepWindowOnTop
        '
        Me.chkKeepWindowOnTop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkKeepWindowOnTop.AutoSize = True
        Me.chkKeepWindowOnTop.Location = New System.Drawing.Point(150, 289)
        Me.chkKeepWindowOnTop.Name = "chkKeepWindowOnTop"
        Me.chkKeepWindowOnTop.Size = New System.Drawing.Size(119, 17)
        Me.chkKeepWindowOnTop.TabIndex = 2
        Me.chkKeepWindowOnTop.Text = "Keep window on top"
        Me.chkKeepWindowOnTop.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 361)
        Me.Controls.Add(Me.pnlStationStatus)
        Me.Controls.Add(Me.MenuBar)
        Me.Controls.Add(Me.StatusBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GalaxyTrack Core"
        Me.MenuBar.ResumeLayout(False)
        Me.MenuBar.PerformLayout()
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.pnlStationStatus.ResumeLayout(False)
        Me.pnlStationStatus.PerformLayout()
        CType(Me.dgvStationStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuBar As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsEditStations As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpContents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpIndex As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents tsslGalaxyDBStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslBeldatraDBStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pnlStationStatus As System.Windows.Forms.Panel
    Friend WithEvents chkMinimizeToSysTray As System.Windows.Forms.CheckBox
    Friend WithEvents chkKeepWindowOnTop As System.Windows.Forms.CheckBox
    Friend WithEvents tsslHostServiceStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslDigitalIO As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents dgvStationStatus As System.Windows.Forms.DataGridView
    Friend WithEvents colLineNumber As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIPAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIPStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEnabled As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
