<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Kamera
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button_Camera_Exit = New System.Windows.Forms.Button()
        Me.PB_Kamera_Video = New System.Windows.Forms.PictureBox()
        CType(Me.PB_Kamera_Video, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button_Camera_Exit
        '
        Me.Button_Camera_Exit.BackColor = System.Drawing.Color.Transparent
        Me.Button_Camera_Exit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Camera_Exit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_Camera_Exit.Location = New System.Drawing.Point(12, 12)
        Me.Button_Camera_Exit.Name = "Button_Camera_Exit"
        Me.Button_Camera_Exit.Size = New System.Drawing.Size(80, 23)
        Me.Button_Camera_Exit.TabIndex = 0
        Me.Button_Camera_Exit.Text = "Beenden"
        Me.Button_Camera_Exit.UseVisualStyleBackColor = False
        '
        'PB_Kamera_Video
        '
        Me.PB_Kamera_Video.BackColor = System.Drawing.Color.Transparent
        Me.PB_Kamera_Video.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PB_Kamera_Video.Location = New System.Drawing.Point(0, 0)
        Me.PB_Kamera_Video.Name = "PB_Kamera_Video"
        Me.PB_Kamera_Video.Size = New System.Drawing.Size(284, 261)
        Me.PB_Kamera_Video.TabIndex = 1
        Me.PB_Kamera_Video.TabStop = False
        '
        'Kamera
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.ControlBox = False
        Me.Controls.Add(Me.Button_Camera_Exit)
        Me.Controls.Add(Me.PB_Kamera_Video)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Kamera"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "WinConnect - Kamera Vollbild"
        Me.TopMost = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.PB_Kamera_Video, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button_Camera_Exit As System.Windows.Forms.Button
    Friend WithEvents PB_Kamera_Video As System.Windows.Forms.PictureBox
End Class
