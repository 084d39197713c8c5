Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports IPScanner
Imports Xunit

''' <summary>
''' Tests of Form1 as the program shows it. They run inside the program's network
''' namespace made by stubs/netns.sh, where the device stand-in plays devices 7 at 198.51.100.2
''' and 9 at 198.51.100.3 (heard twice), and on its Xvfb screen.
''' </summary>
Public Class Form1Tests

    ' Pumps the form's messages until the condition holds or the deadline passes.
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            If DateTime.Now > deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    ' Waits until the send thread and the last receive thread have ended.
    Private Shared Sub WaitForScan(ByVal form As Form1, ByVal seconds As Integer)
        Assert.True(WaitFor(Function() form.ThreadSend IsNot Nothing AndAlso form.ThreadReceive IsNot Nothing AndAlso
                                Not form.ThreadSend.IsAlive AndAlso Not form.ThreadReceive.IsAlive, seconds), "the scan did not end")
    End Sub

    ' The grid's rows as "ID|IP|mask|MAC", without the new-row line.
    Private Shared Function Rows(ByVal form As Form1) As String()
        Return (From row As DataGridViewRow In form.DataGridView1.Rows Where Not row.IsNewRow
                Select String.Join("|", row.Cells(0).Value, row.Cells(1).Value, row.Cells(2).Value, row.Cells(3).Value)).ToArray()
    End Function

    ' Runs ip(8) in the tests' namespace; the tests run as root.
    Private Shared Sub Ip(ByVal arguments As String)
        Using command As Process = Process.Start("ip", arguments)
            command.WaitForExit()
        End Using
    End Sub

    ' Shows a Form1 and waits for the scan it starts by itself.
    Private Shared Function StartForm() As Form1
        Dim form As New Form1
        form.Show()
        WaitForScan(form, 5)
        Return form
    End Function

    ' Chooses IP Address on the row; once Form2 is open, fills it and presses OK or Cancel.
    ' Returns what Form2 showed when it opened.
    Private Shared Function ChangeIP(ByVal form As Form1, ByVal row As Integer, ByVal ip As String, ByVal mask As String, ByVal ok As Boolean) As String
        Dim shown As String = Nothing
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    Dim dialog As Form2 = Application.OpenForms.OfType(Of Form2)().FirstOrDefault()
                    If dialog Is Nothing OrElse Not dialog.Visible Then Return
                    timer.Stop()
                    shown = dialog.TextBox1.Text & "|" & dialog.TextBox2.Text
                    dialog.TextBox1.Text = ip
                    dialog.TextBox2.Text = mask
                    If ok Then dialog.Button1.PerformClick() Else dialog.Button2.PerformClick()
                End Sub
            timer.Start()
            form.DataGridView1.CurrentCell = form.DataGridView1.Rows(row).Cells(0)
            form.IPAddressToolStripMenuItem.PerformClick()
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub StartShowsTheColumnsAdapterAndEachDeviceOnce()
        Using form As Form1 = StartForm()
            Assert.Equal({"Device ID", "IP Address", "Subnet Mask", "MAC Address"},
                         From column As DataGridViewColumn In form.DataGridView1.Columns Select column.HeaderText)
            Assert.Equal({"7|198.51.100.2|255.255.255.0|00 1A 2B 3C 4D 5E", "9|198.51.100.3|255.255.255.0|0A BC DE F0 12 34"}, Rows(form))
            Assert.Contains("IP: 198.51.100.1", form.Label_NIC.Text)
        End Using
    End Sub

    <Fact>
    Public Sub RefreshClearsTheGridAndScansAgain()
        Using form As Form1 = StartForm()
            form.EthernetRefreashToolStripMenuItem.PerformClick()
            Assert.Empty(Rows(form))
            WaitForScan(form, 5)
            Assert.Equal(2, Rows(form).Length)
        End Using

        ' A second adapter, listed after the devices' one and with no devices on it: each adapter
        ' keeps its own listener, so both devices are heard at the start and after Refresh.
        Ip("link add vb index 99999 type veth peer name vc")
        Try
            Ip("addr add 198.51.101.1/24 dev vb")
            Ip("link set vb up")
            Ip("link set vc up")
            Using form As New Form1
                form.Show()
                Assert.True(WaitFor(Function() Rows(form).Length = 2, 5), "a device was not heard at the start")
                WaitForScan(form, 5)
                form.EthernetRefreashToolStripMenuItem.PerformClick()
                Assert.Empty(Rows(form))
                Assert.True(WaitFor(Function() Rows(form).Length = 2, 5), "a device was not heard after Refresh")
            End Using
        Finally
            Ip("link del vb")
        End Try

        ' No adapter with an IPv4 address, so no listener starts: Refresh still scans again.
        Dim nic As String = (From adapter In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                             Where adapter.Name.StartsWith("va") Select adapter.Name).First()
        Ip("addr del 198.51.100.1/24 dev " & nic)
        Try
            Using form As New Form1
                form.Show()
                Assert.True(WaitFor(Function() Not form.ThreadSend.IsAlive, 5), "the scan did not end")
                Dim thread As Threading.Thread = form.ThreadSend
                form.EthernetRefreashToolStripMenuItem.PerformClick()
                Assert.NotSame(thread, form.ThreadSend)
            End Using
        Finally
            Ip("addr add 198.51.100.1/24 dev " & nic)
        End Try
    End Sub

    <Fact>
    Public Sub IPChangeGivesTheDeviceItsNewIPAndMask()
        Using form As Form1 = StartForm()
            Assert.Equal("198.51.100.2|255.255.255.0", ChangeIP(form, 0, "198.51.100.77", "255.255.0.0", True))
            Assert.Empty(Rows(form))
            WaitForScan(form, 10)
            Assert.Equal("7|198.51.100.77|255.255.0.0|00 1A 2B 3C 4D 5E", Rows(form)(0))

            ' The old values go back for the other tests.
            ChangeIP(form, 0, "198.51.100.2", "255.255.255.0", True)
            WaitForScan(form, 10)
            Assert.Equal("7|198.51.100.2|255.255.255.0|00 1A 2B 3C 4D 5E", Rows(form)(0))
        End Using
    End Sub

    <Fact>
    Public Sub IPChangeSendsNothingWithAnEmptyOrShortFieldOrOnCancel()
        Using form As Form1 = StartForm()
            Dim thread As Threading.Thread = form.ThreadSend
            ChangeIP(form, 0, "", "255.255.0.0", True)
            ChangeIP(form, 0, "198.51.100.77", "255.255.0", True)
            ChangeIP(form, 0, "198.51.100.77", "255.255.0.0", False)
            ' The empty line below the devices holds none: no dialog opens.
            form.DataGridView1.CurrentCell = form.DataGridView1.Rows(2).Cells(0)
            form.IPAddressToolStripMenuItem.PerformClick()
            Assert.Empty(Application.OpenForms.OfType(Of Form2)())
            Assert.Equal(2, Rows(form).Length)
            Assert.Same(thread, form.ThreadSend)
        End Using
    End Sub

    <Fact>
    Public Sub DeviceSettingsOpensTheRowsPage()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim browser As String = Path.Combine(folder, "browser")
        Dim url As String = Path.Combine(folder, "url")
        File.WriteAllText(browser, "#!/bin/sh" & vbLf & "echo ""$1"" > " & url & vbLf)
        Process.Start("chmod", "+x " & browser).WaitForExit()
        Environment.SetEnvironmentVariable("BROWSER", browser)

        Using form As Form1 = StartForm()
            ' The empty line below the devices holds none: it opens nothing.
            form.DataGridView1.CurrentCell = form.DataGridView1.Rows(2).Cells(0)
            form.DeviceSettingsToolStripMenuItem.PerformClick()
            form.DataGridView1.CurrentCell = form.DataGridView1.Rows(1).Cells(0)
            form.DeviceSettingsToolStripMenuItem.PerformClick()
            Assert.True(WaitFor(Function() File.Exists(url) AndAlso File.ReadAllText(url) = "http://198.51.100.3" & vbLf, 10), "the browser was not asked")
        End Using
    End Sub

    <Fact>
    Public Sub ResizeFitsTheGridAndAdapterBoxToTheWindow()
        Using form As Form1 = StartForm()
            form.Size = New Size(800, 600)
            Assert.Equal(New Size(760, 200), form.DataGridView1.Size)
            Assert.Equal(New Rectangle(form.Label_NIC.Left, 240, 760, 310), form.Label_NIC.Bounds)
        End Using
    End Sub

    <Fact>
    Public Sub AltF4EndsTheProgram()
        Dim title As String
        Using form As New Form1
            title = form.Text
        End Using
        Using program As Process = Process.Start("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IPScanner.exe") & """"),
              xdotool As Process = Process.Start("xdotool", "search --sync --onlyvisible --name ""^" & title & "$"" windowfocus key alt+F4")
            Try
                xdotool.WaitForExit(10000)
                Assert.True(program.WaitForExit(10000), "the program did not end")
                Assert.Equal(0, program.ExitCode)
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

End Class
