<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SytaRel_Monitor
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SytaRel_Monitor))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.StatusToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.SytaRelStartenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SytaRelBeendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.FehlerdateiPrüfenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfigXMLÖffnenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VersionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.BeendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Tag = "ZENDAVIO Server Dienst"
        Me.NotifyIcon1.Text = "ZENDAVIO Server Dienst"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusToolStripMenuItem, Me.ToolStripSeparator3, Me.SytaRelStartenToolStripMenuItem, Me.SytaRelBeendenToolStripMenuItem, Me.ToolStripSeparator1, Me.FehlerdateiPrüfenToolStripMenuItem, Me.ConfigXMLÖffnenToolStripMenuItem, Me.VersionToolStripMenuItem, Me.ToolStripSeparator2, Me.BeendenToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(211, 154)
        '
        'StatusToolStripMenuItem
        '
        Me.StatusToolStripMenuItem.Image = Global.SytaRel_Monitor.My.Resources.Resources.led_red
        Me.StatusToolStripMenuItem.Name = "StatusToolStripMenuItem"
        Me.StatusToolStripMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.StatusToolStripMenuItem.Text = "Status"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(207, 6)
        '
        'SytaRelStartenToolStripMenuItem
        '
        Me.SytaRelStartenToolStripMenuItem.Name = "SytaRelStartenToolStripMenuItem"
        Me.SytaRelStartenToolStripMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.SytaRelStartenToolStripMenuItem.Text = "ZENDAVIO Server Dienst starten"
        '
        'SytaRelBeendenToolStripMenuItem
        '
        Me.SytaRelBeendenToolStripMenuItem.Name = "SytaRelBeendenToolStripMenuItem"
        Me.SytaRelBeendenToolStripMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.SytaRelBeendenToolStripMenuItem.Text = "ZENDAVIO Server Dienst beenden"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(207, 6)
        '
        'FehlerdateiPrüfenToolStripMenuItem
        '
        Me.FehlerdateiPrüfenToolStripMenuItem.Name = "FehlerdateiPrüfenToolStripMenuItem"
        Me.FehlerdateiPrüfenToolStripMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.FehlerdateiPrüfenToolStripMenuItem.Text = "Fehlerdatei öffnen"
        '
        'ConfigXMLÖffnenToolStripMenuItem
        '
        Me.ConfigXMLÖffnenToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.ConfigXMLÖffnenToolStripMenuItem.Name = "ConfigXMLÖffnenToolStripMenuItem"
        Me.ConfigXMLÖffnenToolStripMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.ConfigXMLÖffnenToolStripMenuItem.Text = "Config-XML öffnen"
        '
        'VersionToolStripMenuItem
        '
        Me.VersionToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.VersionToolStripMenuItem.Name = "VersionToolStripMenuItem"
        Me.VersionToolStripMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.VersionToolStripMenuItem.Text = "Version"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(207, 6)
        '
        'BeendenToolStripMenuItem
        '
        Me.BeendenToolStripMenuItem.Name = "BeendenToolStripMenuItem"
        Me.BeendenToolStripMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.BeendenToolStripMenuItem.Text = "Beenden"
        '
        'Timer1
        '
        '
        'Timer2
        '
        '
        'SytaRel_Monitor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(447, 68)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SytaRel_Monitor"
        Me.Text = "ZENDAVIO Server Dienst"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents NotifyIcon1 As NotifyIcon
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents SytaRelStartenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SytaRelBeendenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents FehlerdateiPrüfenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ConfigXMLÖffnenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VersionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents BeendenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents StatusToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Timer2 As Timer
End Class
