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
    Friend WithEvents cmStandard As System.Windows.Forms.ContextMenuStrip

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents butAbbrechen As System.Windows.Forms.Button
    Friend WithEvents butUebernehmen As System.Windows.Forms.Button
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabPageVerbindungsdaten As System.Windows.Forms.TabPage
    Friend WithEvents txtDatenpfad As System.Windows.Forms.TextBox
    Friend WithEvents lblDatenpfad As System.Windows.Forms.Label
    Friend WithEvents butDatenpfad As System.Windows.Forms.Button
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents panLog As System.Windows.Forms.Panel
    Friend WithEvents lblSeconds As System.Windows.Forms.Label
    Friend WithEvents txtTimeout As System.Windows.Forms.TextBox
    Friend WithEvents lblTimeout As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.butAbbrechen = New System.Windows.Forms.Button()
        Me.butUebernehmen = New System.Windows.Forms.Button()
        Me.cmStandard = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabPageVerbindungsdaten = New System.Windows.Forms.TabPage()
        Me.lblSeconds = New System.Windows.Forms.Label()
        Me.txtTimeout = New System.Windows.Forms.TextBox()
        Me.lblTimeout = New System.Windows.Forms.Label()
        Me.butDatenpfad = New System.Windows.Forms.Button()
        Me.txtDatenpfad = New System.Windows.Forms.TextBox()
        Me.lblDatenpfad = New System.Windows.Forms.Label()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.panLog = New System.Windows.Forms.Panel()
        Me.tabMain.SuspendLayout()
        Me.tabPageVerbindungsdaten.SuspendLayout()
        Me.SuspendLayout()
        '
        'butAbbrechen
        '
        Me.butAbbrechen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butAbbrechen.BackColor = System.Drawing.SystemColors.Control
        Me.butAbbrechen.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.butAbbrechen.FlatAppearance.BorderSize = 0
        Me.butAbbrechen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butAbbrechen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butAbbrechen.Location = New System.Drawing.Point(282, 204)
        Me.butAbbrechen.Name = "butAbbrechen"
        Me.butAbbrechen.Size = New System.Drawing.Size(105, 24)
        Me.butAbbrechen.TabIndex = 1
        Me.butAbbrechen.Text = "&Abbrechen"
        Me.butAbbrechen.UseVisualStyleBackColor = True
        '
        'butUebernehmen
        '
        Me.butUebernehmen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butUebernehmen.BackColor = System.Drawing.SystemColors.Control
        Me.butUebernehmen.Enabled = False
        Me.butUebernehmen.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.butUebernehmen.FlatAppearance.BorderSize = 0
        Me.butUebernehmen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butUebernehmen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butUebernehmen.Location = New System.Drawing.Point(392, 204)
        Me.butUebernehmen.Name = "butUebernehmen"
        Me.butUebernehmen.Size = New System.Drawing.Size(105, 24)
        Me.butUebernehmen.TabIndex = 2
        Me.butUebernehmen.Text = "Ü&bernehmen"
        Me.butUebernehmen.UseVisualStyleBackColor = True
        '
        'cmStandard
        '
        Me.cmStandard.Name = "cmStandard"
        Me.cmStandard.Size = New System.Drawing.Size(61, 4)
        '
        'tabMain
        '
        Me.tabMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabMain.Controls.Add(Me.tabPageVerbindungsdaten)
        Me.tabMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabMain.Location = New System.Drawing.Point(13, 12)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(485, 186)
        Me.tabMain.TabIndex = 7
        '
        'tabPageVerbindungsdaten
        '
        Me.tabPageVerbindungsdaten.Controls.Add(Me.lblSeconds)
        Me.tabPageVerbindungsdaten.Controls.Add(Me.txtTimeout)
        Me.tabPageVerbindungsdaten.Controls.Add(Me.lblTimeout)
        Me.tabPageVerbindungsdaten.Controls.Add(Me.butDatenpfad)
        Me.tabPageVerbindungsdaten.Controls.Add(Me.txtDatenpfad)
        Me.tabPageVerbindungsdaten.Controls.Add(Me.lblDatenpfad)
        Me.tabPageVerbindungsdaten.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabPageVerbindungsdaten.Location = New System.Drawing.Point(4, 24)
        Me.tabPageVerbindungsdaten.Name = "tabPageVerbindungsdaten"
        Me.tabPageVerbindungsdaten.Size = New System.Drawing.Size(477, 158)
        Me.tabPageVerbindungsdaten.TabIndex = 1
        Me.tabPageVerbindungsdaten.Text = "Update-Datenpfad"
        Me.tabPageVerbindungsdaten.UseVisualStyleBackColor = True
        '
        'lblSeconds
        '
        Me.lblSeconds.AutoSize = True
        Me.lblSeconds.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeconds.Location = New System.Drawing.Point(172, 50)
        Me.lblSeconds.Name = "lblSeconds"
        Me.lblSeconds.Size = New System.Drawing.Size(226, 13)
        Me.lblSeconds.TabIndex = 106
        Me.lblSeconds.Text = "Sekunde(n) für Datenpfad-Verbindung"
        '
        'txtTimeout
        '
        Me.txtTimeout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTimeout.ContextMenuStrip = Me.cmStandard
        Me.txtTimeout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTimeout.Location = New System.Drawing.Point(138, 47)
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.Size = New System.Drawing.Size(28, 20)
        Me.txtTimeout.TabIndex = 5
        Me.txtTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblTimeout
        '
        Me.lblTimeout.AutoSize = True
        Me.lblTimeout.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimeout.Location = New System.Drawing.Point(6, 50)
        Me.lblTimeout.Name = "lblTimeout"
        Me.lblTimeout.Size = New System.Drawing.Size(58, 13)
        Me.lblTimeout.TabIndex = 105
        Me.lblTimeout.Text = "Timeout:"
        '
        'butDatenpfad
        '
        Me.butDatenpfad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butDatenpfad.BackColor = System.Drawing.SystemColors.Control
        Me.butDatenpfad.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.butDatenpfad.FlatAppearance.BorderSize = 0
        Me.butDatenpfad.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butDatenpfad.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butDatenpfad.Location = New System.Drawing.Point(434, 22)
        Me.butDatenpfad.Name = "butDatenpfad"
        Me.butDatenpfad.Size = New System.Drawing.Size(31, 22)
        Me.butDatenpfad.TabIndex = 4
        Me.butDatenpfad.Text = "..."
        Me.butDatenpfad.UseVisualStyleBackColor = True
        '
        'txtDatenpfad
        '
        Me.txtDatenpfad.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatenpfad.ContextMenuStrip = Me.cmStandard
        Me.txtDatenpfad.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatenpfad.Location = New System.Drawing.Point(138, 23)
        Me.txtDatenpfad.Name = "txtDatenpfad"
        Me.txtDatenpfad.Size = New System.Drawing.Size(290, 20)
        Me.txtDatenpfad.TabIndex = 3
        '
        'lblDatenpfad
        '
        Me.lblDatenpfad.AutoSize = True
        Me.lblDatenpfad.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatenpfad.Location = New System.Drawing.Point(6, 26)
        Me.lblDatenpfad.Name = "lblDatenpfad"
        Me.lblDatenpfad.Size = New System.Drawing.Size(116, 13)
        Me.lblDatenpfad.TabIndex = 102
        Me.lblDatenpfad.Text = "Update-Datenpfad:"
        '
        'txtLog
        '
        Me.txtLog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLog.BackColor = System.Drawing.SystemColors.Control
        Me.txtLog.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLog.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLog.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtLog.Location = New System.Drawing.Point(14, 235)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLog.ShortcutsEnabled = False
        Me.txtLog.Size = New System.Drawing.Size(481, 113)
        Me.txtLog.TabIndex = 87
        Me.txtLog.TabStop = False
        '
        'panLog
        '
        Me.panLog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panLog.AutoScroll = True
        Me.panLog.BackColor = System.Drawing.Color.White
        Me.panLog.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panLog.Location = New System.Drawing.Point(13, 234)
        Me.panLog.Name = "panLog"
        Me.panLog.Size = New System.Drawing.Size(483, 115)
        Me.panLog.TabIndex = 88
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(511, 361)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.panLog)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.butUebernehmen)
        Me.Controls.Add(Me.butAbbrechen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "selnoTor Connector 4VX-Einstellungen"
        Me.tabMain.ResumeLayout(False)
        Me.tabPageVerbindungsdaten.ResumeLayout(False)
        Me.tabPageVerbindungsdaten.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
