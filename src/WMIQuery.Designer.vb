<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WMIQuery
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.B_WMITest = New System.Windows.Forms.Button()
        Me.DGV_WMI_Query = New System.Windows.Forms.DataGridView()
        Me.B_WMIQuery = New System.Windows.Forms.Button()
        Me.CB_WMIQuery_Propertie = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.CB_WMIQuery_Namescape = New System.Windows.Forms.ComboBox()
        Me.CB_WMIQuery_Classes = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TSP_Query = New System.Windows.Forms.ToolStripProgressBar()
        Me.TSSL_Query = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TableLayoutPanel8.SuspendLayout()
        CType(Me.DGV_WMI_Query, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.ColumnCount = 5
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel8.Controls.Add(Me.B_WMITest, 4, 3)
        Me.TableLayoutPanel8.Controls.Add(Me.DGV_WMI_Query, 2, 4)
        Me.TableLayoutPanel8.Controls.Add(Me.B_WMIQuery, 4, 2)
        Me.TableLayoutPanel8.Controls.Add(Me.CB_WMIQuery_Propertie, 2, 3)
        Me.TableLayoutPanel8.Controls.Add(Me.Label18, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.Label7, 0, 1)
        Me.TableLayoutPanel8.Controls.Add(Me.Label55, 0, 2)
        Me.TableLayoutPanel8.Controls.Add(Me.CB_WMIQuery_Namescape, 2, 1)
        Me.TableLayoutPanel8.Controls.Add(Me.CB_WMIQuery_Classes, 2, 2)
        Me.TableLayoutPanel8.Controls.Add(Me.Label1, 0, 3)
        Me.TableLayoutPanel8.Controls.Add(Me.Panel1, 0, 4)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 5
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(1095, 401)
        Me.TableLayoutPanel8.TabIndex = 1
        '
        'B_WMITest
        '
        Me.B_WMITest.Enabled = False
        Me.B_WMITest.Location = New System.Drawing.Point(1020, 70)
        Me.B_WMITest.Margin = New System.Windows.Forms.Padding(0)
        Me.B_WMITest.Name = "B_WMITest"
        Me.B_WMITest.Size = New System.Drawing.Size(75, 24)
        Me.B_WMITest.TabIndex = 5
        Me.B_WMITest.Text = "Test"
        Me.B_WMITest.UseVisualStyleBackColor = True
        '
        'DGV_WMI_Query
        '
        Me.DGV_WMI_Query.AllowUserToAddRows = False
        Me.DGV_WMI_Query.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_WMI_Query.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DGV_WMI_Query.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_WMI_Query.DefaultCellStyle = DataGridViewCellStyle2
        Me.DGV_WMI_Query.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_WMI_Query.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV_WMI_Query.Location = New System.Drawing.Point(153, 98)
        Me.DGV_WMI_Query.Name = "DGV_WMI_Query"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_WMI_Query.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DGV_WMI_Query.ShowEditingIcon = False
        Me.DGV_WMI_Query.Size = New System.Drawing.Size(854, 300)
        Me.DGV_WMI_Query.TabIndex = 2
        '
        'B_WMIQuery
        '
        Me.B_WMIQuery.Enabled = False
        Me.B_WMIQuery.Location = New System.Drawing.Point(1020, 45)
        Me.B_WMIQuery.Margin = New System.Windows.Forms.Padding(0)
        Me.B_WMIQuery.Name = "B_WMIQuery"
        Me.B_WMIQuery.Size = New System.Drawing.Size(75, 24)
        Me.B_WMIQuery.TabIndex = 4
        Me.B_WMIQuery.Text = "Query"
        Me.B_WMIQuery.UseVisualStyleBackColor = True
        '
        'CB_WMIQuery_Propertie
        '
        Me.CB_WMIQuery_Propertie.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CB_WMIQuery_Propertie.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_WMIQuery_Propertie.Enabled = False
        Me.CB_WMIQuery_Propertie.FormattingEnabled = True
        Me.CB_WMIQuery_Propertie.Location = New System.Drawing.Point(153, 73)
        Me.CB_WMIQuery_Propertie.Name = "CB_WMIQuery_Propertie"
        Me.CB_WMIQuery_Propertie.Size = New System.Drawing.Size(854, 21)
        Me.CB_WMIQuery_Propertie.TabIndex = 19
        '
        'Label18
        '
        Me.Label18.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(3, 2)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(101, 16)
        Me.Label18.TabIndex = 10
        Me.Label18.Text = "Informationen"
        '
        'Label7
        '
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(3, 26)
        Me.Label7.Name = "Label7"
        Me.Label7.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.Label7.Size = New System.Drawing.Size(74, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Namespace"
        '
        'Label55
        '
        Me.Label55.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label55.AutoSize = True
        Me.Label55.Location = New System.Drawing.Point(3, 51)
        Me.Label55.Name = "Label55"
        Me.Label55.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.Label55.Size = New System.Drawing.Size(53, 13)
        Me.Label55.TabIndex = 14
        Me.Label55.Text = "Classes"
        '
        'CB_WMIQuery_Namescape
        '
        Me.CB_WMIQuery_Namescape.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CB_WMIQuery_Namescape.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_WMIQuery_Namescape.Enabled = False
        Me.CB_WMIQuery_Namescape.FormattingEnabled = True
        Me.CB_WMIQuery_Namescape.Location = New System.Drawing.Point(153, 23)
        Me.CB_WMIQuery_Namescape.Name = "CB_WMIQuery_Namescape"
        Me.CB_WMIQuery_Namescape.Size = New System.Drawing.Size(854, 21)
        Me.CB_WMIQuery_Namescape.TabIndex = 16
        '
        'CB_WMIQuery_Classes
        '
        Me.CB_WMIQuery_Classes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CB_WMIQuery_Classes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_WMIQuery_Classes.Enabled = False
        Me.CB_WMIQuery_Classes.FormattingEnabled = True
        Me.CB_WMIQuery_Classes.Location = New System.Drawing.Point(153, 48)
        Me.CB_WMIQuery_Classes.Name = "CB_WMIQuery_Classes"
        Me.CB_WMIQuery_Classes.Size = New System.Drawing.Size(854, 21)
        Me.CB_WMIQuery_Classes.TabIndex = 17
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 76)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.Label1.Size = New System.Drawing.Size(66, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "WMI-Wert"
        '
        'Panel1
        '
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 98)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(134, 300)
        Me.Panel1.TabIndex = 20
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSP_Query, Me.TSSL_Query})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 401)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1095, 22)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TSP_Query
        '
        Me.TSP_Query.Name = "TSP_Query"
        Me.TSP_Query.Size = New System.Drawing.Size(600, 16)
        '
        'TSSL_Query
        '
        Me.TSSL_Query.Name = "TSSL_Query"
        Me.TSSL_Query.Size = New System.Drawing.Size(16, 17)
        Me.TSSL_Query.Text = "..."
        '
        'WMIQuery
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1095, 423)
        Me.Controls.Add(Me.TableLayoutPanel8)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "WMIQuery"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WMIQuery"
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        CType(Me.DGV_WMI_Query, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel8 As TableLayoutPanel
    Friend WithEvents Label18 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label55 As Label
    Friend WithEvents CB_WMIQuery_Namescape As ComboBox
    Friend WithEvents CB_WMIQuery_Classes As ComboBox
    Friend WithEvents DGV_WMI_Query As DataGridView
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents TSP_Query As ToolStripProgressBar
    Friend WithEvents TSSL_Query As ToolStripStatusLabel
    Friend WithEvents B_WMIQuery As Button
    Friend WithEvents CB_WMIQuery_Propertie As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents B_WMITest As Button
End Class
