Imports Microsoft.Win32

''' <summary>The WMI window and the main window's WMI list, brightness, through the WMI stand-in.</summary>
Public Class WMITests

    ''' <summary>
    ''' Runs before each test: clears the user settings and reseeds the machine values.
    ''' </summary>
    Public Sub New()
        UI.ClearSettings()
        UI.SeedRegistry()
    End Sub

    ''' <summary>The WMI window once it lists the namespaces, opened with the main window's button; Nothing until then.</summary>
    Private Shared Function ReadyWindow() As WMIQuery
        ' On the first tick the WMI window is not open yet, so this clicks the main window's WMI
        ' button and returns Nothing. Later ticks find the form and wait until it is ready.
        Dim Window As WMIQuery = UI.OpenForm(Of WMIQuery)()
        If Window Is Nothing Then
            UI.MainWindow().B_WMI.PerformClick()
            Return Nothing
        End If
        ' The window counts as ready once the query button is enabled and at least one namespace
        ' is listed. Until then callers get Nothing and try again on the next tick.
        If Not Window.B_WMIQuery.Enabled OrElse Window.CB_WMIQuery_Namescape.Items.Count = 0 Then Return Nothing
        Return Window
    End Function

    ''' <summary>
    ''' In the ready WMI window, queries the class, picks the property and selects the cells (row,
    ''' column) that Pick names; then clicks Test, whose message box the poll answers. Returns
    ''' Nothing until the window is ready.
    ''' </summary>
    Private Shared Function Query(ByVal Namespace_ As String, ByVal ClassName As String, ByVal Propertie As String, ByVal Pick As Func(Of DataGridView, IEnumerable(Of DataGridViewCell))) As WMIQuery
        Dim Window As WMIQuery = ReadyWindow()
        If Window Is Nothing Then Return Nothing
        ' The namespace is set before the class, because the class list follows the namespace. The
        ' test below shows root\SECURITY leaving it empty.
        Window.CB_WMIQuery_Namescape.SelectedItem = Namespace_
        Window.CB_WMIQuery_Classes.SelectedItem = ClassName
        ' Runs the query at once, so the property list and the grid are filled before the next
        ' lines use them.
        Window.B_WMIQuery.PerformClick()
        Window.CB_WMIQuery_Propertie.SelectedItem = Propertie
        ' Clears the grid's own selection, so only the cells that Pick names end up selected.
        Window.DGV_WMI_Query.ClearSelection()
        ' ToList takes all of Pick's cells before any is selected. A lazy Pick is then not re-run
        ' while the selection changes.
        For Each Cell As DataGridViewCell In Pick(Window.DGV_WMI_Query).ToList
            Cell.Selected = True
        Next
        ' Queued rather than clicked directly. Test opens a modal box, and a direct click would
        ' block this poll inside the box's loop. Later ticks answer the box through X.
        Window.BeginInvoke(New MethodInvoker(Sub() Window.B_WMITest.PerformClick()))
        Return Window
    End Function

    <Fact>
    Public Sub QueryWindow_AddsARow_WhoseReadingReachesFHEMOnceItIsOn()
        ' The reading name comes from the program's own function, so the test does not depend on
        ' how that function forms it.
        Dim Reading As String = Funktionen.Get_FHEM_ReadingName(Environment.MachineName)
        ' Substring(12) drops the 12 characters of "PRETTY_NAME=", and the quotes are trimmed.
        ' PRETTY_NAME="X Linux 1" gives X Linux 1.
        Dim Caption As String = IO.File.ReadAllLines("/etc/os-release").First(Function(L) L.StartsWith("PRETTY_NAME=")).Substring(12).Trim(""""c)
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Dim List As DataGridView = UI.MainWindow().DGV_WMI
                    Select Case Stage
                        Case 0
                            ' The selected CSName cell of row 0 becomes the WHERE filter that the
                            ' registry assert checks at the end.
                            If FHEM.Ready() AndAlso Query("root\CIMV2", "Win32_OperatingSystem", "Caption", Function(G) {G.Rows(0).Cells("CSName")}) IsNot Nothing Then Stage = 1
                        Case 1
                            ' Answering Yes on the result box adds the row to the main window's
                            ' list.
                            If UI.ClickWindow("^Yes$", 1) Then Stage = 2
                        Case 2
                            If List.Rows.Count = 1 Then
                                ' The user ticks the row's "on" box.
                                Dim Box As Drawing.Rectangle = List.GetCellDisplayRectangle(List.Columns("C_Aktiv").Index, 0, False)
                                Dim Where As Drawing.Point = List.PointToScreen(New Drawing.Point(Box.X + Box.Width \ 2, Box.Y + Box.Height \ 2))
                                UI.Xdotool("mousemove " & Where.X & " " & Where.Y & " click 1")
                                Stage = 3
                            End If
                        Case 3
                            ' Both FHEM's reading and the row's result column must show the
                            ' caption.
                            Return FHEM.Reading("wmi_" & Reading) = Caption AndAlso List.Rows(0).Cells("C_Ergebnis").Value = Caption
                    End Select
                    Return False
                End Function, 40000))
        End Using
        ' The stored value is active;namespace;reading;property;class WHERE column='value'.
        Assert.Equal("True;root\CIMV2;" & Reading & ";Caption;Win32_OperatingSystem WHERE CSName='" & Environment.MachineName & "'",
                     Funktionen.RegistryUserReadValue(Funktionen.WinControl_Const_RegistryPath, "WMI_" & Reading))
    End Sub

    <Fact>
    Public Sub Test_EscapesQuotesAndBackslashesInTheWhere()
        ' A program named a'b\c (Mono's file calls would take the backslash for a folder).
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath, "wmi-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(Folder)
        ' The script copies sleep under the name a'b\c and runs it for 60 s. Inside sh double
        ' quotes the ' and the \ before c stay literal.
        IO.File.WriteAllText(IO.Path.Combine(Folder, "run.sh"), "cp /bin/sleep ""a'b\c"" && exec ""./a'b\c"" 60")
        Using Sleeping As Process = Process.Start(New ProcessStartInfo("/bin/sh", "run.sh") With {.WorkingDirectory = Folder, .UseShellExecute = False}), FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Select Case Stage
                        Case 0
                            ' Picks the Name cell of each row whose name ends in a'b\c. That cell
                            ' becomes the query's WHERE value.
                            If FHEM.Ready() AndAlso Query("root\CIMV2", "Win32_Process", "ProcessId", Function(G) G.Rows.Cast(Of DataGridViewRow).Where(Function(R) CStr(R.Cells("Name").Value).EndsWith("a'b\c")).Select(Function(R) R.Cells("Name"))) IsNot Nothing Then Stage = 1
                        Case 1
                            ' One process matches: the value is offered.
                            If UI.WaitForWindow("^WMI Ergebnis$", 1) <> "" AndAlso UI.ClickWindow("^Yes$", 1) Then Stage = 2
                            ' An OK box instead of the result means no single process matched. The
                            ' exception ends Run, which rethrows it.
                            If UI.ClickWindow("^OK$", 1) Then Throw New Exception("the query did not find the one process")
                        ' In the stored WHERE, ' is written as \' and \ as \\, so a'b\c appears as
                        ' a\'b\\c. The * in the Like pattern covers the path before the name.
                        Case 2
                            ' Mono names the process by its path here.
                            Return UI.MainWindow().DGV_WMI.Rows.Count = 1 AndAlso UI.MainWindow().DGV_WMI.Rows(0).Cells("C_Query").Value Like "Win32_Process WHERE Name='*a\'b\\c'"
                    End Select
                    Return False
                End Function, 40000))
            ' Ends the sleeping process before the folder's test is over.
            UI.Stop(Sleeping)
        End Using
    End Sub

    <Fact>
    Public Sub Test_RefusesCellsOfTwoRows()
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Select Case Stage
                        Case 0
                            ' Two cells in the same column but on rows 0 and 1.
                            If FHEM.Ready() AndAlso Query("root\CIMV2", "Win32_Process", "Name", Function(G) {G.Rows(0).Cells("ProcessId"), G.Rows(1).Cells("ProcessId")}) IsNot Nothing Then Stage = 1
                        Case 1
                            ' The "Zellen Auswahl" box is the refusal. Clicking its OK closes it.
                            If UI.WaitForWindow("^Zellen Auswahl$", 1) <> "" AndAlso UI.ClickWindow("^OK$", 1) Then Stage = 2
                        Case 2
                            ' After the refusal, the box is gone, the WMI window is still open and
                            ' no row was added.
                            Return UI.WaitForWindow("^Zellen Auswahl$", 1) = "" AndAlso UI.OpenForm(Of WMIQuery)() IsNot Nothing AndAlso UI.MainWindow().DGV_WMI.Rows.Count = 0
                    End Select
                    Return False
                End Function, 40000))
        End Using
    End Sub

    <Fact>
    Public Sub QueryWindow_StaysUsable_AfterANamespaceOrClassThatFails_AndAClassWithoutInstances()
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' Read on every tick. It is Nothing until ReadyWindow has opened the window.
                    Dim Window As WMIQuery = UI.OpenForm(Of WMIQuery)()
                    Select Case Stage
                        Case 0
                            If Not FHEM.Ready() OrElse ReadyWindow() Is Nothing Then Return False
                            ' A namespace that this user may not open lists no class to query.
                            Window.CB_WMIQuery_Namescape.SelectedItem = "root\SECURITY"
                            ' Selecting the namespace refills the class list at once, so it can be
                            ' checked straight away.
                            Assert.Equal(0, Window.CB_WMIQuery_Classes.Items.Count)
                            Assert.False(Window.B_WMIQuery.Enabled)
                            ' A class whose provider fails: its error is shown.
                            Window.CB_WMIQuery_Namescape.SelectedItem = "root\WMI"
                            Window.CB_WMIQuery_Classes.SelectedItem = "MSAcpi_ThermalZoneTemperature"
                            ' Queued, because the error box is modal and would block this poll.
                            Window.BeginInvoke(New MethodInvoker(Sub() Window.B_WMIQuery.PerformClick()))
                            Stage = 1
                        Case 1
                            If UI.WaitForWindow("^ERROR$", 1) <> "" AndAlso UI.ClickWindow("^OK$", 1) Then Stage = 2
                        Case 2
                            ' After the error the poll waits until the query button and both lists
                            ' are enabled again.
                            If Not (Window.B_WMIQuery.Enabled AndAlso Window.CB_WMIQuery_Namescape.Enabled AndAlso Window.CB_WMIQuery_Classes.Enabled) Then Return False
                            ' A class without instances has no property to test.
                            Window.CB_WMIQuery_Namescape.SelectedItem = "root\CIMV2"
                            Window.CB_WMIQuery_Classes.SelectedItem = "Win32_Battery"
                            ' A direct click, because no box is expected for a class without
                            ' instances.
                            Window.B_WMIQuery.PerformClick()
                            ' A disabled Test button is the success condition.
                            Return Not Window.B_WMITest.Enabled
                    End Select
                    Return False
                End Function, 40000))
        End Using
    End Sub

    <Fact>
    Public Sub OnlyRowsThatAreOn_AreSent_AndADeletedRowLeavesTheRegistry()
        ' Two stored rows in the registry layout: "an" is on and reads Version, "aus" is off and
        ' reads CSName.
        Dim Key As RegistryKey = Registry.CurrentUser.CreateSubKey(Funktionen.WinControl_Const_RegistryPath)
        Key.SetValue("WMI_an", "True;root\CIMV2;an;Version;Win32_OperatingSystem")
        Key.SetValue("WMI_aus", "False;root\CIMV2;aus;CSName;Win32_OperatingSystem")
        Key.Close()
        Using FHEM As New FHEMStandIn
            ' Since marks the tick on which the "an" reading first arrived. While it is MaxValue,
            ' Date.Now minus Since is negative, so the check below returns False.
            Dim Since As Date = Date.MaxValue
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Dim List As DataGridView = UI.MainWindow().DGV_WMI
                    If Since = Date.MaxValue AndAlso FHEM.Reading("wmi_an") IsNot Nothing Then Since = Date.Now
                    ' Waits 5 s after the first reading, so an "aus" reading would have had time
                    ' to arrive.
                    If (Date.Now - Since).TotalSeconds < 5 Then Return False
                    Assert.Equal(Environment.OSVersion.Version.ToString, FHEM.Reading("wmi_an"))
                    Assert.Null(FHEM.Reading("wmi_aus"))
                    ' Ordering by reading name puts "an" before "aus", so the on flags read True,
                    ' then False.
                    Assert.Equal({True, False}, List.Rows.Cast(Of DataGridViewRow).OrderBy(Function(R) R.Cells("C_ReadingName").Value).Select(Function(R) CBool(R.Cells("C_Aktiv").Value)))
                    ' Removing the row from the grid, as a user's delete would.
                    List.Rows.Remove(List.Rows.Cast(Of DataGridViewRow).First(Function(R) R.Cells("C_ReadingName").Value = "an"))
                    Return True
                End Function, 40000))
        End Using
        Key = Registry.CurrentUser.OpenSubKey(Funktionen.WinControl_Const_RegistryPath)
        ' Only the off row's value is left, so removing the "an" row also removed WMI_an from the
        ' registry.
        Assert.Equal({"WMI_aus"}, Key.GetValueNames.Where(Function(N) N.StartsWith("WMI_")))
    End Sub

    <Fact>
    Public Sub SetBrightness_ChangesTheBrightnessReading()
        Using FHEM As New FHEMStandIn
            Dim Sent As Boolean = False
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' Waits until a brightness reading exists, so a change to 30 can be told apart
                    ' from the first report.
                    If Not Sent AndAlso FHEM.Ready() AndAlso FHEM.Reading("brightness") IsNot Nothing Then
                        UI.Send("/fhem/setBrightness=30")
                        Sent = True
                    End If
                    Return Sent AndAlso FHEM.Reading("brightness") = "30"
                End Function))
        End Using
    End Sub

End Class
