<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.txtStatus = New System.Windows.Forms.TextBox
        Me.lblStatus = New System.Windows.Forms.Label
        Me.ni = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.txtDummy = New System.Windows.Forms.TextBox
        Me.panTop = New System.Windows.Forms.Panel
        Me.lblPort = New System.Windows.Forms.Label
        Me.lnkWebsite = New System.Windows.Forms.LinkLabel
        Me.lnkTempPath = New System.Windows.Forms.LinkLabel
        Me.lnkDataPath = New System.Windows.Forms.LinkLabel
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.butBeenden = New System.Windows.Forms.Button
        Me.butAusblenden = New System.Windows.Forms.Button
        Me.butOnlineViewer = New System.Windows.Forms.Button
        Me.tmrUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.picLine2 = New System.Windows.Forms.PictureBox
        Me.picLine1 = New System.Windows.Forms.PictureBox
        Me.panTop.SuspendLayout()
        CType(Me.picLine2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLine1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtStatus
        '
        Me.txtStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStatus.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatus.Location = New System.Drawing.Point(8, 226)
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ReadOnly = True
        Me.txtStatus.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtStatus.Size = New System.Drawing.Size(327, 99)
        Me.txtStatus.TabIndex = 16
        Me.txtStatus.TabStop = False
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.White
        Me.lblStatus.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblStatus.Location = New System.Drawing.Point(5, 117)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(246, 24)
        Me.lblStatus.TabIndex = 17
        Me.lblStatus.Text = "Connector 4VX wird gestartet..."
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ni
        '
        Me.ni.Text = "selnoTor Connector 4VX"
        Me.ni.Visible = True
        '
        'txtDummy
        '
        Me.txtDummy.BackColor = System.Drawing.Color.White
        Me.txtDummy.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDummy.ForeColor = System.Drawing.Color.DarkGray
        Me.txtDummy.Location = New System.Drawing.Point(0, 360)
        Me.txtDummy.Name = "txtDummy"
        Me.txtDummy.ReadOnly = True
        Me.txtDummy.Size = New System.Drawing.Size(0, 20)
        Me.txtDummy.TabIndex = 19
        Me.txtDummy.TabStop = False
        '
        'panTop
        '
        Me.panTop.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panTop.BackColor = System.Drawing.Color.White
        Me.panTop.Controls.Add(Me.lblPort)
        Me.panTop.Controls.Add(Me.lnkWebsite)
        Me.panTop.Controls.Add(Me.lnkTempPath)
        Me.panTop.Controls.Add(Me.lnkDataPath)
        Me.panTop.Controls.Add(Me.lblVersion)
        Me.panTop.Controls.Add(Me.lblCopyright)
        Me.panTop.Location = New System.Drawing.Point(0, 0)
        Me.panTop.Name = "panTop"
        Me.panTop.Size = New System.Drawing.Size(343, 331)
        Me.panTop.TabIndex = 101
        '
        'lblPort
        '
        Me.lblPort.BackColor = System.Drawing.Color.White
        Me.lblPort.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPort.ForeColor = System.Drawing.Color.Gray
        Me.lblPort.Location = New System.Drawing.Point(254, 122)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(81, 13)
        Me.lblPort.TabIndex = 104
        Me.lblPort.Text = "Port:"
        Me.lblPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lnkWebsite
        '
        Me.lnkWebsite.ActiveLinkColor = System.Drawing.Color.Blue
        Me.lnkWebsite.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkWebsite.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.lnkWebsite.Location = New System.Drawing.Point(163, 200)
        Me.lnkWebsite.Name = "lnkWebsite"
        Me.lnkWebsite.Size = New System.Drawing.Size(172, 13)
        Me.lnkWebsite.TabIndex = 80
        Me.lnkWebsite.TabStop = True
        Me.lnkWebsite.Text = "www.connector-vendor.example"
        Me.lnkWebsite.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lnkWebsite.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'lnkTempPath
        '
        Me.lnkTempPath.ActiveLinkColor = System.Drawing.Color.Blue
        Me.lnkTempPath.AutoSize = True
        Me.lnkTempPath.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkTempPath.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.lnkTempPath.Location = New System.Drawing.Point(5, 200)
        Me.lnkTempPath.Name = "lnkTempPath"
        Me.lnkTempPath.Size = New System.Drawing.Size(123, 13)
        Me.lnkTempPath.TabIndex = 79
        Me.lnkTempPath.TabStop = True
        Me.lnkTempPath.Text = "Temp-Ordner öffnen"
        Me.lnkTempPath.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'lnkDataPath
        '
        Me.lnkDataPath.ActiveLinkColor = System.Drawing.Color.Blue
        Me.lnkDataPath.AutoSize = True
        Me.lnkDataPath.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkDataPath.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.lnkDataPath.Location = New System.Drawing.Point(5, 181)
        Me.lnkDataPath.Name = "lnkDataPath"
        Me.lnkDataPath.Size = New System.Drawing.Size(126, 13)
        Me.lnkDataPath.TabIndex = 78
        Me.lnkDataPath.TabStop = True
        Me.lnkDataPath.Text = "Daten-Ordner öffnen"
        Me.lnkDataPath.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.White
        Me.lblVersion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.Gray
        Me.lblVersion.Location = New System.Drawing.Point(5, 142)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(330, 13)
        Me.lblVersion.TabIndex = 77
        Me.lblVersion.Text = "Version"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCopyright
        '
        Me.lblCopyright.BackColor = System.Drawing.Color.White
        Me.lblCopyright.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.ForeColor = System.Drawing.Color.Gray
        Me.lblCopyright.Location = New System.Drawing.Point(5, 161)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(330, 13)
        Me.lblCopyright.TabIndex = 76
        Me.lblCopyright.Text = "© 1997-2022 selnoTor software GmbH"
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'butBeenden
        '
        Me.butBeenden.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butBeenden.BackColor = System.Drawing.SystemColors.Control
        Me.butBeenden.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.butBeenden.FlatAppearance.BorderSize = 0
        Me.butBeenden.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butBeenden.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butBeenden.Location = New System.Drawing.Point(231, 337)
        Me.butBeenden.Name = "butBeenden"
        Me.butBeenden.Size = New System.Drawing.Size(105, 24)
        Me.butBeenden.TabIndex = 2
        Me.butBeenden.Text = "Beenden"
        Me.butBeenden.UseVisualStyleBackColor = True
        '
        'butAusblenden
        '
        Me.butAusblenden.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butAusblenden.BackColor = System.Drawing.SystemColors.Control
        Me.butAusblenden.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.butAusblenden.FlatAppearance.BorderSize = 0
        Me.butAusblenden.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butAusblenden.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butAusblenden.Location = New System.Drawing.Point(119, 337)
        Me.butAusblenden.Name = "butAusblenden"
        Me.butAusblenden.Size = New System.Drawing.Size(105, 24)
        Me.butAusblenden.TabIndex = 1
        Me.butAusblenden.Text = "Ausblenden"
        Me.butAusblenden.UseVisualStyleBackColor = True
        '
        'butOnlineViewer
        '
        Me.butOnlineViewer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butOnlineViewer.BackColor = System.Drawing.SystemColors.Control
        Me.butOnlineViewer.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.butOnlineViewer.FlatAppearance.BorderSize = 0
        Me.butOnlineViewer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butOnlineViewer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butOnlineViewer.Location = New System.Drawing.Point(7, 337)
        Me.butOnlineViewer.Name = "butOnlineViewer"
        Me.butOnlineViewer.Size = New System.Drawing.Size(105, 24)
        Me.butOnlineViewer.TabIndex = 0
        Me.butOnlineViewer.Text = "Online-Viewer"
        Me.butOnlineViewer.UseVisualStyleBackColor = True
        '
        'tmrUpdate
        '
        Me.tmrUpdate.Interval = 120000
        '
        'picLine2
        '
        Me.picLine2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picLine2.BackColor = System.Drawing.Color.Gainsboro
        Me.picLine2.Location = New System.Drawing.Point(8, 178)
        Me.picLine2.Name = "picLine2"
        Me.picLine2.Size = New System.Drawing.Size(327, 1)
        Me.picLine2.TabIndex = 102
        Me.picLine2.TabStop = False
        '
        'picLine1
        '
        Me.picLine1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picLine1.BackColor = System.Drawing.Color.Gainsboro
        Me.picLine1.Location = New System.Drawing.Point(8, 138)
        Me.picLine1.Name = "picLine1"
        Me.picLine1.Size = New System.Drawing.Size(327, 1)
        Me.picLine1.TabIndex = 103
        Me.picLine1.TabStop = False
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(343, 367)
        Me.Controls.Add(Me.picLine1)
        Me.Controls.Add(Me.picLine2)
        Me.Controls.Add(Me.butOnlineViewer)
        Me.Controls.Add(Me.butBeenden)
        Me.Controls.Add(Me.butAusblenden)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.txtDummy)
        Me.Controls.Add(Me.panTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.Opacity = 0
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = ""
        Me.Text = "selnoTor Connector 4VX"
        Me.TopMost = True
        Me.panTop.ResumeLayout(False)
        Me.panTop.PerformLayout()
        CType(Me.picLine2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLine1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents ni As System.Windows.Forms.NotifyIcon
    Friend WithEvents txtDummy As System.Windows.Forms.TextBox
    Friend WithEvents panTop As System.Windows.Forms.Panel
    Friend WithEvents butBeenden As System.Windows.Forms.Button
    Friend WithEvents butAusblenden As System.Windows.Forms.Button
    Friend WithEvents tmrUpdate As System.Windows.Forms.Timer
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lnkTempPath As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkDataPath As System.Windows.Forms.LinkLabel
    Friend WithEvents picLine2 As System.Windows.Forms.PictureBox
    Friend WithEvents picLine1 As System.Windows.Forms.PictureBox
    Friend WithEvents lnkWebsite As System.Windows.Forms.LinkLabel
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents butOnlineViewer As System.Windows.Forms.Button
End Class
