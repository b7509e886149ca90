<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox_FHEM = New System.Windows.Forms.GroupBox()
        Me.L_FHEM_State = New System.Windows.Forms.Label()
        Me.L_FHEM_Benutzername = New System.Windows.Forms.Label()
        Me.TextBox_FHEM_Benutzername = New System.Windows.Forms.TextBox()
        Me.L_FHEM_Benutzerkennwort = New System.Windows.Forms.Label()
        Me.TextBox_FHEM_Benutzerkennwort = New System.Windows.Forms.TextBox()
        Me.B_FHEM_Speichern = New System.Windows.Forms.Button()
        Me.B_Support = New System.Windows.Forms.Button()
        Me.B_Exit = New System.Windows.Forms.Button()
        Me.B_WMI = New System.Windows.Forms.Button()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Timer_FHEM = New System.Windows.Forms.Timer(Me.components)
        Me.TextBox_Log = New System.Windows.Forms.TextBox()
        Me.GroupBox_CoreTemp = New System.Windows.Forms.GroupBox()
        Me.L_System_CT_State = New System.Windows.Forms.Label()
        Me.L_System_CT_Model = New System.Windows.Forms.Label()
        Me.L_System_CT_AnzahlKerne = New System.Windows.Forms.Label()
        Me.L_System_CT_Speed = New System.Windows.Forms.Label()
        Me.L_System_CT_Temperatur = New System.Windows.Forms.Label()
        Me.CheckBox_Motion_Autodetect = New System.Windows.Forms.CheckBox()
        Me.DGV_WMI = New System.Windows.Forms.DataGridView()
        Me.C_Aktiv = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.C_Ergebnis = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C_Namespace = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C_ReadingName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C_Property = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C_Query = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.B_InstallWinControlSerivce = New System.Windows.Forms.Button()
        Me.B_DEInstallWinControlSerivce = New System.Windows.Forms.Button()
        Me.GroupBox_FHEM.SuspendLayout()
        Me.GroupBox_CoreTemp.SuspendLayout()
        CType(Me.DGV_WMI, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox_FHEM
        '
        Me.GroupBox_FHEM.Controls.Add(Me.L_FHEM_State)
        Me.GroupBox_FHEM.Controls.Add(Me.L_FHEM_Benutzername)
        Me.GroupBox_FHEM.Controls.Add(Me.TextBox_FHEM_Benutzername)
        Me.GroupBox_FHEM.Controls.Add(Me.L_FHEM_Benutzerkennwort)
        Me.GroupBox_FHEM.Controls.Add(Me.TextBox_FHEM_Benutzerkennwort)
        Me.GroupBox_FHEM.Controls.Add(Me.B_FHEM_Speichern)
        Me.GroupBox_FHEM.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox_FHEM.Name = "GroupBox_FHEM"
        Me.GroupBox_FHEM.Size = New System.Drawing.Size(300, 110)
        Me.GroupBox_FHEM.TabIndex = 6
        Me.GroupBox_FHEM.TabStop = False
        Me.GroupBox_FHEM.Text = "FHEM"
        '
        'L_FHEM_State
        '
        Me.L_FHEM_State.AutoSize = True
        Me.L_FHEM_State.Location = New System.Drawing.Point(8, 20)
        Me.L_FHEM_State.Name = "L_FHEM_State"
        Me.L_FHEM_State.Text = "nicht verbunden"
        '
        'L_FHEM_Benutzername
        '
        Me.L_FHEM_Benutzername.AutoSize = True
        Me.L_FHEM_Benutzername.Location = New System.Drawing.Point(8, 44)
        Me.L_FHEM_Benutzername.Name = "L_FHEM_Benutzername"
        Me.L_FHEM_Benutzername.Text = "Benutzer"
        '
        'TextBox_FHEM_Benutzername
        '
        Me.TextBox_FHEM_Benutzername.Location = New System.Drawing.Point(80, 41)
        Me.TextBox_FHEM_Benutzername.Name = "TextBox_FHEM_Benutzername"
        Me.TextBox_FHEM_Benutzername.Size = New System.Drawing.Size(130, 20)
        Me.TextBox_FHEM_Benutzername.TabIndex = 0
        '
        'L_FHEM_Benutzerkennwort
        '
        Me.L_FHEM_Benutzerkennwort.AutoSize = True
        Me.L_FHEM_Benutzerkennwort.Location = New System.Drawing.Point(8, 72)
        Me.L_FHEM_Benutzerkennwort.Name = "L_FHEM_Benutzerkennwort"
        Me.L_FHEM_Benutzerkennwort.Text = "Kennwort"
        '
        'TextBox_FHEM_Benutzerkennwort
        '
        Me.TextBox_FHEM_Benutzerkennwort.Location = New System.Drawing.Point(80, 69)
        Me.TextBox_FHEM_Benutzerkennwort.Name = "TextBox_FHEM_Benutzerkennwort"
        Me.TextBox_FHEM_Benutzerkennwort.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox_FHEM_Benutzerkennwort.Size = New System.Drawing.Size(130, 20)
        Me.TextBox_FHEM_Benutzerkennwort.TabIndex = 1
        '
        'B_FHEM_Speichern
        '
        Me.B_FHEM_Speichern.Location = New System.Drawing.Point(216, 67)
        Me.B_FHEM_Speichern.Name = "B_FHEM_Speichern"
        Me.B_FHEM_Speichern.Size = New System.Drawing.Size(75, 23)
        Me.B_FHEM_Speichern.TabIndex = 2
        Me.B_FHEM_Speichern.Text = "Speichern"
        Me.B_FHEM_Speichern.UseVisualStyleBackColor = True
        '
        'B_Support
        '
        Me.B_Support.Location = New System.Drawing.Point(592, 250)
        Me.B_Support.Name = "B_Support"
        Me.B_Support.Size = New System.Drawing.Size(100, 23)
        Me.B_Support.TabIndex = 7
        Me.B_Support.Text = "Support"
        Me.B_Support.UseVisualStyleBackColor = True
        '
        'B_WMI
        '
        Me.B_WMI.Location = New System.Drawing.Point(698, 250)
        Me.B_WMI.Name = "B_WMI"
        Me.B_WMI.Size = New System.Drawing.Size(75, 23)
        Me.B_WMI.TabIndex = 9
        Me.B_WMI.Text = "WMI"
        Me.B_WMI.UseVisualStyleBackColor = True
        '
        'B_Exit
        '
        Me.B_Exit.Location = New System.Drawing.Point(797, 250)
        Me.B_Exit.Name = "B_Exit"
        Me.B_Exit.Size = New System.Drawing.Size(75, 23)
        Me.B_Exit.TabIndex = 8
        Me.B_Exit.Text = "Beenden"
        Me.B_Exit.UseVisualStyleBackColor = True
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "FHEM WinConnect"
        Me.NotifyIcon1.Visible = True
        '
        'Timer_FHEM
        '
        Me.Timer_FHEM.Interval = 1000
        '
        'TextBox_Log
        '
        Me.TextBox_Log.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox_Log.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Log.Location = New System.Drawing.Point(12, 282)
        Me.TextBox_Log.Multiline = True
        Me.TextBox_Log.Name = "TextBox_Log"
        Me.TextBox_Log.ReadOnly = True
        Me.TextBox_Log.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox_Log.Size = New System.Drawing.Size(860, 238)
        Me.TextBox_Log.TabIndex = 0
        Me.TextBox_Log.WordWrap = False
        '
        'GroupBox_CoreTemp
        '
        Me.GroupBox_CoreTemp.Controls.Add(Me.L_System_CT_State)
        Me.GroupBox_CoreTemp.Controls.Add(Me.L_System_CT_Model)
        Me.GroupBox_CoreTemp.Controls.Add(Me.L_System_CT_AnzahlKerne)
        Me.GroupBox_CoreTemp.Controls.Add(Me.L_System_CT_Speed)
        Me.GroupBox_CoreTemp.Controls.Add(Me.L_System_CT_Temperatur)
        Me.GroupBox_CoreTemp.Location = New System.Drawing.Point(12, 128)
        Me.GroupBox_CoreTemp.Name = "GroupBox_CoreTemp"
        Me.GroupBox_CoreTemp.Size = New System.Drawing.Size(300, 120)
        Me.GroupBox_CoreTemp.TabIndex = 1
        Me.GroupBox_CoreTemp.TabStop = False
        Me.GroupBox_CoreTemp.Text = "Core Temp"
        '
        'L_System_CT_State
        '
        Me.L_System_CT_State.AutoSize = True
        Me.L_System_CT_State.Location = New System.Drawing.Point(8, 20)
        Me.L_System_CT_State.Name = "L_System_CT_State"
        Me.L_System_CT_State.Text = "..."
        '
        'L_System_CT_Model
        '
        Me.L_System_CT_Model.AutoSize = True
        Me.L_System_CT_Model.Location = New System.Drawing.Point(8, 40)
        Me.L_System_CT_Model.Name = "L_System_CT_Model"
        Me.L_System_CT_Model.Text = "..."
        '
        'L_System_CT_AnzahlKerne
        '
        Me.L_System_CT_AnzahlKerne.AutoSize = True
        Me.L_System_CT_AnzahlKerne.Location = New System.Drawing.Point(8, 60)
        Me.L_System_CT_AnzahlKerne.Name = "L_System_CT_AnzahlKerne"
        Me.L_System_CT_AnzahlKerne.Text = "..."
        '
        'L_System_CT_Speed
        '
        Me.L_System_CT_Speed.AutoSize = True
        Me.L_System_CT_Speed.Location = New System.Drawing.Point(8, 80)
        Me.L_System_CT_Speed.Name = "L_System_CT_Speed"
        Me.L_System_CT_Speed.Text = "..."
        '
        'L_System_CT_Temperatur
        '
        Me.L_System_CT_Temperatur.AutoSize = True
        Me.L_System_CT_Temperatur.Location = New System.Drawing.Point(8, 100)
        Me.L_System_CT_Temperatur.Name = "L_System_CT_Temperatur"
        Me.L_System_CT_Temperatur.Text = "..."
        '
        'CheckBox_Motion_Autodetect
        '
        Me.CheckBox_Motion_Autodetect.AutoSize = True
        Me.CheckBox_Motion_Autodetect.Location = New System.Drawing.Point(12, 254)
        Me.CheckBox_Motion_Autodetect.Name = "CheckBox_Motion_Autodetect"
        Me.CheckBox_Motion_Autodetect.TabIndex = 2
        Me.CheckBox_Motion_Autodetect.Text = "Bewegungserkennung"
        Me.CheckBox_Motion_Autodetect.UseVisualStyleBackColor = True
        '
        'DGV_WMI
        '
        Me.DGV_WMI.AllowUserToAddRows = False
        Me.DGV_WMI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_WMI.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_WMI.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.C_Aktiv, Me.C_Ergebnis, Me.C_Namespace, Me.C_ReadingName, Me.C_Property, Me.C_Query})
        Me.DGV_WMI.Location = New System.Drawing.Point(320, 18)
        Me.DGV_WMI.Name = "DGV_WMI"
        Me.DGV_WMI.Size = New System.Drawing.Size(552, 224)
        Me.DGV_WMI.TabIndex = 3
        '
        'C_Aktiv
        '
        Me.C_Aktiv.HeaderText = "Aktiv"
        Me.C_Aktiv.Name = "C_Aktiv"
        Me.C_Aktiv.Width = 40
        '
        'C_Ergebnis
        '
        Me.C_Ergebnis.HeaderText = "Ergebnis"
        Me.C_Ergebnis.Name = "C_Ergebnis"
        Me.C_Ergebnis.ReadOnly = True
        '
        'C_Namespace
        '
        Me.C_Namespace.HeaderText = "Namespace"
        Me.C_Namespace.Name = "C_Namespace"
        Me.C_Namespace.ReadOnly = True
        '
        'C_ReadingName
        '
        Me.C_ReadingName.HeaderText = "Reading"
        Me.C_ReadingName.Name = "C_ReadingName"
        Me.C_ReadingName.ReadOnly = True
        '
        'C_Property
        '
        Me.C_Property.HeaderText = "Wert"
        Me.C_Property.Name = "C_Property"
        Me.C_Property.ReadOnly = True
        '
        'C_Query
        '
        Me.C_Query.HeaderText = "Abfrage"
        Me.C_Query.Name = "C_Query"
        Me.C_Query.ReadOnly = True
        '
        'B_InstallWinControlSerivce
        '
        Me.B_InstallWinControlSerivce.Location = New System.Drawing.Point(320, 250)
        Me.B_InstallWinControlSerivce.Name = "B_InstallWinControlSerivce"
        Me.B_InstallWinControlSerivce.Size = New System.Drawing.Size(130, 23)
        Me.B_InstallWinControlSerivce.TabIndex = 4
        Me.B_InstallWinControlSerivce.Text = "Dienst installieren"
        Me.B_InstallWinControlSerivce.UseVisualStyleBackColor = True
        '
        'B_DEInstallWinControlSerivce
        '
        Me.B_DEInstallWinControlSerivce.Location = New System.Drawing.Point(456, 250)
        Me.B_DEInstallWinControlSerivce.Name = "B_DEInstallWinControlSerivce"
        Me.B_DEInstallWinControlSerivce.Size = New System.Drawing.Size(130, 23)
        Me.B_DEInstallWinControlSerivce.TabIndex = 5
        Me.B_DEInstallWinControlSerivce.Text = "Dienst deinstallieren"
        Me.B_DEInstallWinControlSerivce.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 532)
        Me.Controls.Add(Me.TextBox_Log)
        Me.Controls.Add(Me.GroupBox_CoreTemp)
        Me.Controls.Add(Me.CheckBox_Motion_Autodetect)
        Me.Controls.Add(Me.DGV_WMI)
        Me.Controls.Add(Me.B_InstallWinControlSerivce)
        Me.Controls.Add(Me.B_DEInstallWinControlSerivce)
        Me.Controls.Add(Me.GroupBox_FHEM)
        Me.Controls.Add(Me.B_Support)
        Me.Controls.Add(Me.B_WMI)
        Me.Controls.Add(Me.B_Exit)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FHEM WinConnect"
        Me.GroupBox_FHEM.ResumeLayout(False)
        Me.GroupBox_FHEM.PerformLayout()
        Me.GroupBox_CoreTemp.ResumeLayout(False)
        Me.GroupBox_CoreTemp.PerformLayout()
        CType(Me.DGV_WMI, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TextBox_Log As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox_CoreTemp As System.Windows.Forms.GroupBox
    Friend WithEvents L_System_CT_State As System.Windows.Forms.Label
    Friend WithEvents L_System_CT_Model As System.Windows.Forms.Label
    Friend WithEvents L_System_CT_AnzahlKerne As System.Windows.Forms.Label
    Friend WithEvents L_System_CT_Speed As System.Windows.Forms.Label
    Friend WithEvents L_System_CT_Temperatur As System.Windows.Forms.Label
    Friend WithEvents CheckBox_Motion_Autodetect As System.Windows.Forms.CheckBox
    Friend WithEvents DGV_WMI As System.Windows.Forms.DataGridView
    Friend WithEvents C_Aktiv As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents C_Ergebnis As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C_Namespace As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C_ReadingName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C_Property As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C_Query As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents B_InstallWinControlSerivce As System.Windows.Forms.Button
    Friend WithEvents B_DEInstallWinControlSerivce As System.Windows.Forms.Button
    Friend WithEvents GroupBox_FHEM As System.Windows.Forms.GroupBox
    Friend WithEvents L_FHEM_State As System.Windows.Forms.Label
    Friend WithEvents L_FHEM_Benutzername As System.Windows.Forms.Label
    Friend WithEvents TextBox_FHEM_Benutzername As System.Windows.Forms.TextBox
    Friend WithEvents L_FHEM_Benutzerkennwort As System.Windows.Forms.Label
    Friend WithEvents TextBox_FHEM_Benutzerkennwort As System.Windows.Forms.TextBox
    Friend WithEvents B_FHEM_Speichern As System.Windows.Forms.Button
    Friend WithEvents B_Support As System.Windows.Forms.Button
    Friend WithEvents B_WMI As System.Windows.Forms.Button
    Friend WithEvents B_Exit As System.Windows.Forms.Button
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents Timer_FHEM As System.Windows.Forms.Timer
End Class
