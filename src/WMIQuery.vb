' A WinForms dialog for browsing WMI and turning one chosen value into a row of Form1.DGV_WMI. On
' show it fills the namespace list by walking "root" recursively. Picking a namespace loads its
' non-system class names, and the query button lists every instance of the chosen class in the
' grid. The test button builds a WQL SELECT of one property, filtered by the selected cells of one
' grid row, and offers to add the query only when it matches exactly one object. Each step enables
' the next control, and the shared functions report progress through the default instance's
' TSP_Query bar and TSSL_Query label.
Imports System.Management
Public Class WMIQuery

    Private Sub WMIQuery_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The dialog takes its window icon from Form1's default instance.
        Me.Icon = Form1.Icon
    End Sub

    Private Sub WMIQuery_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub

    Private Sub WMIQuery_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' Only this top-level call passes False, so only it drives the progress bar; setting
        ' DataSource selects the first namespace, whose change handler then loads that namespace's
        ' classes.
        CB_WMIQuery_Namescape.DataSource = GetWmiNamespaces("root", False)
        CB_WMIQuery_Namescape.Enabled = True
        CB_WMIQuery_Classes.Enabled = True
        CB_WMIQuery_Propertie.Enabled = False
        B_WMITest.Enabled = False
        Application.DoEvents()
        ' The query button is enabled only when the loaded namespace has at least one class.
        B_WMIQuery.Enabled = CB_WMIQuery_Classes.Items.Count > 0

    End Sub

    ''' <summary>
    ''' Grid columns and property names belong to the previous class, so they are cleared, and
    ''' testing stays off until a new query fills them.
    ''' </summary>
    Private Sub CB_WMIQuery_Classe_SelectedValueChanged(sender As Object, e As EventArgs) Handles CB_WMIQuery_Classes.SelectedValueChanged
        CB_WMIQuery_Propertie.Items.Clear()
        DGV_WMI_Query.Rows.Clear()
        DGV_WMI_Query.Columns.Clear()
        B_WMIQuery.Enabled = True
        B_WMITest.Enabled = False
    End Sub

    Private Sub CB_WMIQuery_Namescape_SelectedValueChanged(sender As Object, e As EventArgs) Handles CB_WMIQuery_Namescape.SelectedValueChanged
        ' All dependent controls stay disabled while the class list loads, because the loader
        ' pumps messages through Application.DoEvents.
        CB_WMIQuery_Classes.Enabled = False
        B_WMIQuery.Enabled = False
        CB_WMIQuery_Propertie.Enabled = False
        B_WMITest.Enabled = False
        CB_WMIQuery_Classes.DataSource = (GetClassNamesWithinWmiNamespace(CB_WMIQuery_Namescape.SelectedValue))
        CB_WMIQuery_Propertie.Items.Clear()
        DGV_WMI_Query.Rows.Clear()
        DGV_WMI_Query.Columns.Clear()
        CB_WMIQuery_Classes.Enabled = True
        B_WMIQuery.Enabled = CB_WMIQuery_Classes.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Recursion passes True so nested calls leave the progress bar alone; the bar therefore counts
    ''' only direct children of the top namespace. For example, if root has children CIMV2 and WMI,
    ''' Maximum is 2, and root\CIMV2\ms_409 joins the list without moving the bar.
    ''' </summary>
    Private Shared Function GetWmiNamespaces(ByVal root As String, ByVal IsSupNamespace As Boolean) As List(Of String)
        'Returns a list of all namespaces on the local machine.
        If IsSupNamespace = False Then
            WMIQuery.TSP_Query.Value = 0
            WMIQuery.TSP_Query.Maximum = 0
            WMIQuery.TSSL_Query.Text = "0/0"
        End If

        Dim namespaceList As New List(Of String)()
        Try
            ' Instances of the __namespace class in a scope are its direct child namespaces.
            Dim systemProperties As New ManagementClass(New ManagementScope(root), New ManagementPath("__namespace"), Nothing)
            Dim systemPropertiesCollection As ManagementObjectCollection = systemProperties.GetInstances()
            If IsSupNamespace = False Then
                WMIQuery.TSP_Query.Maximum = systemPropertiesCollection.Count
            End If
            For Each systemProperty As ManagementObject In systemPropertiesCollection
                ' The full path is built by concatenation, for example "root" and "CIMV2" give
                ' "root\CIMV2".
                Dim sNamespace As String = root & "\" & systemProperty("Name").ToString()
                namespaceList.Add(sNamespace)
                ' Children follow their parent before the next sibling; the final OrderBy re-sorts
                ' the whole list anyway.
                namespaceList.AddRange(GetWmiNamespaces(sNamespace, True))
                If IsSupNamespace = False Then
                    WMIQuery.TSP_Query.Value += 1
                    WMIQuery.TSSL_Query.Text = WMIQuery.TSP_Query.Value & "/" & WMIQuery.TSP_Query.Maximum
                    Application.DoEvents()
                End If

            Next
            systemProperties.Dispose()
            systemPropertiesCollection.Dispose()
        Catch ex As ManagementException
            'Do nothing.
        End Try

        ' A ManagementException ends the walk of that scope, so a namespace that cannot be opened
        ' contributes only what was gathered before the error, possibly nothing.
        Return namespaceList.OrderBy(Function(s As String) s).ToList()

    End Function

    ''' <summary>
    ''' Resets and advances the shared progress bar once per class returned, whether or not the
    ''' class is kept.
    ''' </summary>
    Private Shared Function GetClassNamesWithinWmiNamespace(ByVal wmiNamespaceName As String) As List(Of String)
        'This Function returns a sorted list of all classes within the given namespace.
        WMIQuery.TSP_Query.Value = 0
        WMIQuery.TSP_Query.Maximum = 0
        WMIQuery.TSSL_Query.Text = "0/0"

        'Store the class names in a List object.
        Dim classesGeneric As New List(Of String)()

        'Create a searcher object for the requested Namespace.
        Dim searcher As New ManagementObjectSearcher(New ManagementScope(wmiNamespaceName), New WqlObjectQuery("SELECT * FROM meta_class"))

        'Query the namespace for all of the classes that it defines.
        Try
            Dim classesCollection As ManagementObjectCollection = searcher.Get()
            WMIQuery.TSP_Query.Maximum = classesCollection.Count
            ' Each meta_class result is a class definition, hence the ManagementClass loop type.
            For Each wmiClass As ManagementClass In classesCollection

                ' The class path is split at ':' and the part after the first colon taken, e.g.
                ' "\\PC\root\cimv2:Win32_Process" gives "Win32_Process".
                Dim sClassName As String = wmiClass.ToString().Split(":".ToCharArray()).GetValue(1)

                ' System classes beginning "__" (exact) or "CIM_" or "MSFT_" (any case) are
                ' dropped; Strings.Left returns the whole name when it is shorter than the count.
                If (Strings.Left(sClassName, 2) = "__") Or (Strings.Left(sClassName, 4).ToUpper = "CIM_") Or (Strings.Left(sClassName, 5).ToUpper = "MSFT_") Then ' System Class

                Else
                    classesGeneric.Add(sClassName)
                End If

                WMIQuery.TSP_Query.Value += 1
                WMIQuery.TSSL_Query.Text = WMIQuery.TSP_Query.Value & "/" & WMIQuery.TSP_Query.Maximum
                Application.DoEvents()

            Next
            classesCollection.Dispose()
        Catch ex As ManagementException
            ' A namespace that this user may not open, or whose provider fails, lists no classes.
        End Try
        searcher.Dispose()

        Return classesGeneric.OrderBy(Function(s As String) s).ToList()

    End Function


    Private Sub B_WMIQuery_Click(sender As Object, e As EventArgs) Handles B_WMIQuery.Click

        CB_WMIQuery_Namescape.Enabled = False
        B_WMIQuery.Enabled = False
        CB_WMIQuery_Propertie.Enabled = False
        CB_WMIQuery_Classes.Enabled = False

        TSP_Query.Value = 0
        TSP_Query.Maximum = 0
        TSSL_Query.Text = "0/0"

        ' The WQL text comes straight from the selected class name, e.g. "SELECT * FROM
        ' Win32_Process" in scope root\CIMV2.
        Dim WMI_Query As New ManagementObjectSearcher(CB_WMIQuery_Namescape.SelectedValue.ToString, "SELECT * FROM " & CB_WMIQuery_Classes.SelectedValue.ToString)
        Dim WMI_Query_Results As ManagementObjectCollection

        Try
            WMI_Query_Results = WMI_Query.Get
            ' Reading Count walks the results, so provider errors surface here inside the Try.
            TSP_Query.Maximum = WMI_Query_Results.Count
        Catch ex As ManagementException
            ' A class whose provider refuses its instances: the error is shown and the choice is free again.
            WMI_Query.Dispose()
            MsgBox("Bei der Anfrage ist ein Fehler aufgetreten. " & vbNewLine & vbNewLine &
                    "Error = " & ex.Message, MsgBoxStyle.Critical, "ERROR")
            CB_WMIQuery_Namescape.Enabled = True
            CB_WMIQuery_Classes.Enabled = True
            B_WMIQuery.Enabled = True
            Exit Sub
        End Try

        'Wmi Class füllen

        Try

            ' Columns and property names come from the first instance only; Exit For stops after
            ' it.
            For Each obj As ManagementObject In WMI_Query_Results

                Dim objProps As PropertyDataCollection = obj.Properties

                For Each prop As PropertyData In objProps

                    CB_WMIQuery_Propertie.Items.Add(prop.Name)
                    DGV_WMI_Query.Columns.Add(prop.Name, prop.Name)

                Next

                Exit For

            Next

            ' With no instances Items(0) throws, the empty Catch swallows it, and the property
            ' list stays empty.
            CB_WMIQuery_Propertie.SelectedItem = CB_WMIQuery_Propertie.Items(0)

        Catch ex As Exception
        End Try

        ' Daten Füllen

        Try


            ' The same result collection is walked a second time to fill one grid row per
            ' instance.
            For Each obj As ManagementObject In WMI_Query_Results

                DGV_WMI_Query.Rows.Add()
                Dim objProps As PropertyDataCollection = obj.Properties

                For Each prop As PropertyData In objProps

                    ' Each value goes into the newly added last row, in the column named after its
                    ' property.
                    DGV_WMI_Query.Rows.Item(DGV_WMI_Query.Rows.Count - 1).Cells(prop.Name).Value = prop.Value

                Next

                TSP_Query.Value += 1
                TSSL_Query.Text = TSP_Query.Value & "/" & TSP_Query.Maximum

            Next

            CB_WMIQuery_Propertie.SelectedItem = CB_WMIQuery_Propertie.Items(0)

        Catch ex As Exception
        End Try

        ' Spaltenbreite anpassen

        For Each item As DataGridViewColumn In DGV_WMI_Query.Columns
            ' Column widths fit only the cells currently on screen, not every row.
            item.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Next

        WMI_Query.Dispose()
        WMI_Query_Results.Dispose()

        CB_WMIQuery_Namescape.Enabled = True
        CB_WMIQuery_Propertie.Enabled = True
        CB_WMIQuery_Classes.Enabled = True
        ' Without instances there is no property to test.
        B_WMITest.Enabled = CB_WMIQuery_Propertie.Items.Count > 0

    End Sub

    Private Sub B_WMITest_Click(sender As Object, e As EventArgs) Handles B_WMITest.Click
        Dim ManagementScope As String = CB_WMIQuery_Namescape.SelectedItem.ToString
        Dim Propertie As String = CB_WMIQuery_Propertie.SelectedItem.ToString
        Dim Classe As String = If(CB_WMIQuery_Classes.SelectedItem.ToString, "")

        Dim Selektet As DataGridViewCell
        Dim RowIndex As Integer = -1
        Dim WhereQuery As String = ""
        Dim ReadingQuery As String = ""

        ' All selected cells must lie in the row of the first one enumerated; any other row aborts
        ' with a message.
        For Each Selektet In DGV_WMI_Query.SelectedCells

            If (RowIndex = -1) Then
                RowIndex = Selektet.RowIndex
            End If

            If (RowIndex <> Selektet.RowIndex) Then

                MsgBox("Bitte nur Zellen einer Reihe auswählen!", MsgBoxStyle.Critical, "Zellen Auswahl")
                Exit Sub

            End If

            Try

                ' Empty values are skipped; a cell with no value throws on ToString, and the empty
                ' Catch skips that cell too.
                If Not (Selektet.Value.ToString = "") Then

                    If (WhereQuery = "") Then
                        ' Backslashes are doubled before quotes are escaped so the added escape
                        ' characters are not doubled themselves, e.g. C:\Temp becomes 'C:\\Temp'.
                        WhereQuery = " WHERE " & DGV_WMI_Query.Columns(Selektet.ColumnIndex).HeaderText & "='" & Selektet.Value.ToString.Replace("\", "\\").Replace("'", "\'") & "'"
                        ' The reading name is built from the non-empty selected values, passed
                        ' through Get_FHEM_ReadingName and joined with "_".
                        ReadingQuery = Get_FHEM_ReadingName(Selektet.Value)
                    Else
                        WhereQuery &= " AND " & DGV_WMI_Query.Columns(Selektet.ColumnIndex).HeaderText & "='" & Selektet.Value.ToString.Replace("\", "\\").Replace("'", "\'") & "'"
                        ReadingQuery &= "_" & Get_FHEM_ReadingName(Selektet.Value.ToString)
                    End If

                End If

            Catch ex As Exception
            End Try

        Next

        ' For example, property Name, class Win32_Process and one cell ProcessId=4 give "SELECT
        ' Name FROM Win32_Process WHERE ProcessId='4'".
        Dim WmiQueryText = "SELECT " & Propertie & " FROM " & Classe & WhereQuery

        Try
            Dim WMI_Query As New ManagementObjectSearcher(ManagementScope, WmiQueryText)
            Dim WMI_Query_Results = WMI_Query.Get

            ' Only a query that matches exactly one object may be added; zero or several results
            ' ask the user to change the selection.
            Select Case WMI_Query_Results.Count

                Case 0
                    MsgBox("Die WMI Anfrage " & vbNewLine & vbNewLine &
                            """" & WmiQueryText & """" & vbNewLine & vbNewLine &
                            " ergibt keinen Wert! Bitte die Auswahl abändern.", MsgBoxStyle.Critical, "Keine Wert vorhanden!")
                Case 1

                    If (MsgBox("Die WMI Abfrage " & vbNewLine & vbNewLine &
                                """" & WmiQueryText & """" & vbNewLine & vbNewLine &
                                " liefert folgenden Wert zurück" & vbNewLine & vbNewLine &
                                WMI_Get_Value(ManagementScope, Propertie, Classe & WhereQuery) & vbNewLine & vbNewLine &
                                "Soll diese Anfrage hinzugefügt werden?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "WMI Ergebnis") = vbYes) Then

                        ' The new row holds False, an empty string, the scope, the reading name,
                        ' the property, and the class with its WHERE clause, in that order.
                        Form1.DGV_WMI.Rows.Add({False, "", ManagementScope, ReadingQuery, Propertie, Classe & WhereQuery})
                        Me.Close()

                    End If

                Case Else

                    MsgBox("Die WMI Anfrage " & vbNewLine & vbNewLine &
                            """" & WmiQueryText & """" & vbNewLine & vbNewLine &
                            " ergibt zuviele Werte! Bitte die Auswahl abändern.", MsgBoxStyle.Critical, "Zuviele Wert vorhanden!")

            End Select

            WMI_Query.Dispose()
            WMI_Query_Results.Dispose()

        Catch ex As ManagementException

            MsgBox("Bei der Anfrage ist ein Fehler aufgetreten. " & vbNewLine & vbNewLine &
                    WmiQueryText & vbNewLine & vbNewLine &
                    "Error = " & ex.Message, MsgBoxStyle.Critical, "ERROR")

        End Try

    End Sub
End Class
