<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Support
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
        Me.TB_Support_Text = New System.Windows.Forms.TextBox()
        Me.B_Support_Zwischenablage = New System.Windows.Forms.Button()
        Me.B_Support_Exit = New System.Windows.Forms.Button()
        Me.B_Support_Refresh = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TB_Support_Text
        '
        Me.TB_Support_Text.AcceptsReturn = True
        Me.TB_Support_Text.AcceptsTab = True
        Me.TB_Support_Text.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TB_Support_Text.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TB_Support_Text.Location = New System.Drawing.Point(0, 0)
        Me.TB_Support_Text.Multiline = True
        Me.TB_Support_Text.Name = "TB_Support_Text"
        Me.TB_Support_Text.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TB_Support_Text.Size = New System.Drawing.Size(880, 330)
        Me.TB_Support_Text.TabIndex = 0
        '
        'B_Support_Zwischenablage
        '
        Me.B_Support_Zwischenablage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.B_Support_Zwischenablage.Location = New System.Drawing.Point(692, 336)
        Me.B_Support_Zwischenablage.Name = "B_Support_Zwischenablage"
        Me.B_Support_Zwischenablage.Size = New System.Drawing.Size(95, 23)
        Me.B_Support_Zwischenablage.TabIndex = 1
        Me.B_Support_Zwischenablage.Text = "Zwischenablage"
        Me.B_Support_Zwischenablage.UseVisualStyleBackColor = True
        '
        'B_Support_Exit
        '
        Me.B_Support_Exit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.B_Support_Exit.Location = New System.Drawing.Point(793, 336)
        Me.B_Support_Exit.Name = "B_Support_Exit"
        Me.B_Support_Exit.Size = New System.Drawing.Size(75, 23)
        Me.B_Support_Exit.TabIndex = 2
        Me.B_Support_Exit.Text = "Beenden"
        Me.B_Support_Exit.UseVisualStyleBackColor = True
        '
        'B_Support_Refresh
        '
        Me.B_Support_Refresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.B_Support_Refresh.Location = New System.Drawing.Point(591, 336)
        Me.B_Support_Refresh.Name = "B_Support_Refresh"
        Me.B_Support_Refresh.Size = New System.Drawing.Size(95, 23)
        Me.B_Support_Refresh.TabIndex = 3
        Me.B_Support_Refresh.Text = "Aktualisieren"
        Me.B_Support_Refresh.UseVisualStyleBackColor = True
        '
        'Support
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(880, 365)
        Me.Controls.Add(Me.B_Support_Refresh)
        Me.Controls.Add(Me.B_Support_Exit)
        Me.Controls.Add(Me.B_Support_Zwischenablage)
        Me.Controls.Add(Me.TB_Support_Text)
        Me.Name = "Support"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Support"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TB_Support_Text As System.Windows.Forms.TextBox
    Friend WithEvents B_Support_Zwischenablage As System.Windows.Forms.Button
    Friend WithEvents B_Support_Exit As System.Windows.Forms.Button
    Friend WithEvents B_Support_Refresh As System.Windows.Forms.Button
End Class
