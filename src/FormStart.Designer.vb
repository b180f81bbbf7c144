<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormStart
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    '
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormStart))
        Me.TimerLoop = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Mostra = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Esci = New System.Windows.Forms.ToolStripMenuItem()
        Me.TextLogin = New System.Windows.Forms.TextBox()
        Me.TextPsw = New System.Windows.Forms.TextBox()
        Me.ButtonSalva = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TimerLoop
        '
        Me.TimerLoop.Interval = 1000
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(195, 34)
        Me.Label1.TabIndex = 0
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Reader To Cloud"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mostra, Me.ToolStripSeparator1, Me.Esci})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(112, 54)
        '
        'Mostra
        '
        Me.Mostra.Name = "Mostra"
        Me.Mostra.Size = New System.Drawing.Size(111, 22)
        Me.Mostra.Text = "Mostra"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(108, 6)
        '
        'Esci
        '
        Me.Esci.Name = "Esci"
        Me.Esci.Size = New System.Drawing.Size(111, 22)
        Me.Esci.Text = "Esci"
        '
        'TextLogin
        '
        Me.TextLogin.BackColor = System.Drawing.Color.Orange
        Me.TextLogin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextLogin.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextLogin.Location = New System.Drawing.Point(3, 3)
        Me.TextLogin.Name = "TextLogin"
        Me.TextLogin.Size = New System.Drawing.Size(63, 20)
        Me.TextLogin.TabIndex = 1
        Me.TextLogin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextPsw
        '
        Me.TextPsw.BackColor = System.Drawing.Color.Orange
        Me.TextPsw.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextPsw.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextPsw.Location = New System.Drawing.Point(72, 3)
        Me.TextPsw.Name = "TextPsw"
        Me.TextPsw.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextPsw.Size = New System.Drawing.Size(63, 20)
        Me.TextPsw.TabIndex = 2
        Me.TextPsw.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ButtonSalva
        '
        Me.ButtonSalva.Location = New System.Drawing.Point(141, 2)
        Me.ButtonSalva.Name = "ButtonSalva"
        Me.ButtonSalva.Size = New System.Drawing.Size(57, 23)
        Me.ButtonSalva.TabIndex = 3
        Me.ButtonSalva.Text = "Salva"
        Me.ButtonSalva.UseVisualStyleBackColor = True
        '
        'FormStart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Orange
        Me.ClientSize = New System.Drawing.Size(200, 67)
        Me.Controls.Add(Me.ButtonSalva)
        Me.Controls.Add(Me.TextPsw)
        Me.Controls.Add(Me.TextLogin)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormStart"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Reader To Cloud"
        Me.TopMost = True
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TimerLoop As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Mostra As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Esci As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TextLogin As System.Windows.Forms.TextBox
    Friend WithEvents TextPsw As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSalva As System.Windows.Forms.Button

End Class
