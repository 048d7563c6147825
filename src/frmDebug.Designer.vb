<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class frmDebug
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDebug))
        Me.butStart = New System.Windows.Forms.Button()
        Me.butStop = New System.Windows.Forms.Button()
        Me.ScreenLogListener1 = New Valtatia.Logging.ScreenLogListener()
        Me.butConfigPath = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'butStart
        '
        Me.butStart.Location = New System.Drawing.Point(12, 12)
        Me.butStart.Name = "butStart"
        Me.butStart.Size = New System.Drawing.Size(75, 23)
        Me.butStart.TabIndex = 0
        Me.butStart.Text = "Start"
        Me.butStart.UseVisualStyleBackColor = True
        '
        'butStop
        '
        Me.butStop.Enabled = False
        Me.butStop.Location = New System.Drawing.Point(93, 12)
        Me.butStop.Name = "butStop"
        Me.butStop.Size = New System.Drawing.Size(75, 23)
        Me.butStop.TabIndex = 1
        Me.butStop.Text = "Stop"
        Me.butStop.UseVisualStyleBackColor = True
        '
        'ScreenLogListener1
        '
        Me.ScreenLogListener1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ScreenLogListener1.Location = New System.Drawing.Point(12, 41)
        Me.ScreenLogListener1.Name = "ScreenLogListener1"
        Me.ScreenLogListener1.Size = New System.Drawing.Size(964, 476)
        Me.ScreenLogListener1.TabIndex = 2
        Me.ScreenLogListener1.Text = "ScreenLogListener1"
        '
        'butConfigPath
        '
        Me.butConfigPath.Location = New System.Drawing.Point(174, 12)
        Me.butConfigPath.Name = "butConfigPath"
        Me.butConfigPath.Size = New System.Drawing.Size(75, 23)
        Me.butConfigPath.TabIndex = 3
        Me.butConfigPath.Text = "Config Path"
        Me.butConfigPath.UseVisualStyleBackColor = True
        '
        'frmDebug
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(988, 529)
        Me.Controls.Add(Me.butConfigPath)
        Me.Controls.Add(Me.ScreenLogListener1)
        Me.Controls.Add(Me.butStop)
        Me.Controls.Add(Me.butStart)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDebug"
        Me.Text = "LanlaTo Debug"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents butStart As System.Windows.Forms.Button
    Friend WithEvents butStop As System.Windows.Forms.Button
    Friend WithEvents ScreenLogListener1 As Valtatia.Logging.ScreenLogListener
    Friend WithEvents butConfigPath As System.Windows.Forms.Button
End Class
