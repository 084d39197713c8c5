' Finds devices by UDP broadcast, lists them in a grid, and sends commands that change a device's
' IP address and subnet mask. A worker thread binds a listener at port 56732 on each qualifying
' IPv4 address of every interface, starts a receive thread on it and broadcasts the search command
' to port 36. Each receive thread decodes one reply into a grid row through Invoke, then starts
' another on the same listener while matching replies keep arriving. The endpoint field ipe, set
' during the search, is the bind address of the outgoing socket, so a search must precede any
' setting command.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Net.NetworkInformation
Imports System.Text


''' <summary>
''' Holds the command buffers, sockets and thread references shared between the UI thread and the
''' send and receive worker threads; grid and label changes made from workers go through Invoke.
''' </summary>
Public Class Form1

    'Create test delegate
    Private Delegate Sub TestCallBack(ByVal inputData() As String)
    'Create call back delgate
    Private Delegate Sub addDVGRowsInCallBack(ByVal inputData_0 As String, ByVal inputData_1 As String, ByVal inputData_2 As String, ByVal inputData_3 As String)

    ''' <summary>
    ''' Delegate that lets addNICData re-run itself on the UI thread when it is called from the send
    ''' thread.
    ''' </summary>
    Private Delegate Sub addNICDataInCallBack(ByVal nic As System.Net.NetworkInformation.NetworkInterface, ByVal ipInfo As System.Net.NetworkInformation.IPAddressInformation)


    'IP serach command
    Dim IPSearchCommand(19) As Byte
    'IP setting command
    Dim IPSettingCommand(19) As Byte
    'Temporary buffer
    Dim buffer As Byte()
    'Udp Client
    Dim udpClient As UdpClient
    'Udp Server
    Dim udpServer As UdpClient
    'Is the thread waiting
    Dim waiting As Boolean = False
    'Is the thread running
    Dim running As Boolean = False
    'Port
    Dim ourPort As Integer = 56732
    'Listen to ip
    Dim myIp As IPAddress = IPAddress.Any
    'IP endpoint
    Dim ipe As IPEndPoint
    ''' <summary>
    ''' True means the next addNICData call replaces the label text instead of appending, so each
    ''' search rebuilds the interface list from scratch; udpSendDataThread sets it back to True at
    ''' the start of every search.
    ''' </summary>
    Dim LabelNICFlag As Boolean = True

    ''' <summary>
    ''' Hold the selected row's IP and mask, then are overwritten with the values typed into the
    ''' dialog before the setting commands are built from them.
    ''' </summary>
    Public ipForForm2 As String
    Public subnetForForm2 As String
    Public gatewayForForm2 As String


    ''' <summary>
    ''' Checked by Load and the refresh item so that a new search starts only when no send or
    ''' receive thread is still alive; ThreadReceive stays Nothing if no interface passed the
    ''' address filter.
    ''' </summary>
    Public ThreadReceive As Thread = Nothing
    Public ThreadSend As Thread = Nothing
    Public receivingUdpClient As UdpClient
    Public RemoteIpEndPoint As IPEndPoint = New IPEndPoint(IPAddress.Any, 0)

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'the user cannot modify the cell
        DataGridView1.ReadOnly = True

        'setup the columns
        DataGridView1.ColumnHeadersDefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False
        ' Column order matters: index 0 is the ID, 1 the IP, 2 the mask and 3 the MAC, and the
        ' rest of the form reads and compares cells by these indexes.
        DataGridView1.Columns.Add("Device ID", "Device ID")
        DataGridView1.ColumnHeadersDefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False
        DataGridView1.Columns.Add("IP Address", "IP Address")
        DataGridView1.ColumnHeadersDefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False
        DataGridView1.Columns.Add("Subnet Mask", "Subnet Mask")
        DataGridView1.ColumnHeadersDefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False
        DataGridView1.Columns.Add("MAC Address", "MAC Address")
        DataGridView1.ColumnHeadersDefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False

        '設定欄寬

        DataGridView1.Columns(0).Width = 60
        DataGridView1.Columns(1).Width = 130
        DataGridView1.Columns(2).Width = 130

        'setup the last column to fill the space
        DataGridView1.Columns(DataGridView1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        'setup ToolStripMenuItem shortcuts
        IPAddressToolStripMenuItem.ShortcutKeys = Keys.Enter Or Keys.Alt
        ' Ctrl+Enter opens the selected device's web page; the line above gives Alt+Enter to the
        ' IP address dialog.
        DeviceSettingsToolStripMenuItem.ShortcutKeys = Keys.Enter Or Keys.Control


        '==============================================
        '================Ethernet Block================
        '==============================================

        'Initialize serach command
        IPSearchCommand(0) = 67
        ' Bytes 0 to 2 are shared by every command; byte 3 selects the kind, 57 for search.
        ' Replies are accepted only when their first four bytes equal these same four values.
        IPSearchCommand(1) = 33
        IPSearchCommand(2) = 48
        IPSearchCommand(3) = 57

        ' Indexes 4 to 19 are zero, so the search datagram is always 20 bytes carrying only the
        ' header.
        For i As Integer = 4 To 19
            IPSearchCommand(i) = 0
        Next

        'Initialize setting command
        IPSettingCommand(0) = 67
        IPSettingCommand(1) = 33
        IPSettingCommand(2) = 48
        ' Byte 3 starts at 58 here; the IP menu item switches it to 58 for the address command and
        ' 59 for the mask command before each send.
        IPSettingCommand(3) = 58

        For i As Integer = 4 To 19
            IPSearchCommand(i) = 0
        Next


        ' On first load both thread fields are Nothing, so the grid is cleared and the search
        ' starts on its own thread, keeping the form responsive while sockets are set up.
        If ThreadSend Is Nothing And ThreadReceive Is Nothing Then
            DataGridView1.Rows.Clear()
            ThreadSend = New Thread(AddressOf udpSendDataThread)
            ThreadSend.Start()
        ElseIf (Not ThreadSend.IsAlive) And Not ThreadReceive.IsAlive Then
            DataGridView1.Rows.Clear()
            ThreadSend = New Thread(AddressOf udpSendDataThread)
            ThreadSend.Start()
        End If

    End Sub

    ''' <summary>
    ''' The grid leaves 400 px at the bottom, where the interface label sits 360 px above the bottom
    ''' edge; for a form 800 px tall the grid is 400 px high and the label starts at 440.
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize

        DataGridView1.Width = Me.Width - 40
        DataGridView1.Height = Me.Height - 400
        Label_NIC.Top = Me.Height - 360
        Label_NIC.Height = 310
        Label_NIC.Width = Me.Width - 40

    End Sub

    '======================================================================
    '=========================Ethernet=====================================
    '======================================================================

    'should be the same as IPSearchCommand(4) to IPSearchCommand(9)
    Public Sub updateIPSettingCommand(ByVal MAC As String, ByVal IP As String, ByVal SBM As String, ByVal GW As String)

        Dim startIndex As Integer = 20
        'copy IPSetting and MAC to IPSetteingCommand
        buffer = System.Text.Encoding.ASCII.GetBytes(MAC)

        For i As Integer = startIndex To buffer.Length - 1 + startIndex
            IPSettingCommand(i) = buffer(i)
        Next i

        startIndex = startIndex + buffer.Length


    End Sub

    Public Sub udpSendDataLater()
        ' Runs on ThreadSend, so the five-second pause before the repeat search does not block the
        ' UI.
        Threading.Thread.Sleep(5000)
        udpSendDataThread()
    End Sub


    'Ethernet IP serach start up
    Public Sub udpSendDataThread()

        ' Only the listener from the last interface of the previous search is held in udpServer,
        ' so that is the one closed here before new listeners are made.
        If udpServer Is Nothing Then

        Else
            udpServer.Close()

        End If

        ' Makes the first addNICData call of this search clear the label.
        LabelNICFlag = True

        For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            For Each ipInfo As System.Net.NetworkInformation.IPAddressInformation In nic.GetIPProperties.UnicastAddresses

                ' Keeps IPv4, non-loopback, DNS-eligible unicast addresses; each one that passes
                ' gets its own listener, receive thread and broadcast.
                If (Not System.Net.IPAddress.IsLoopback(ipInfo.Address)) AndAlso (ipInfo.Address.AddressFamily <> Sockets.AddressFamily.InterNetworkV6) AndAlso ipInfo.IsDnsEligible Then

                    ' Runs on the UI thread through Invoke and blocks this thread until the label
                    ' is updated.
                    addNICData(nic, ipInfo)


                    'Initialize udpServer
                    udpServer = New UdpClient

                    'enable port sharing

                    udpServer.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)


                    myIp = ipInfo.Address

                    ' ipe is a shared field: udpSendData binds its socket to it as well, so the
                    ' broadcast leaves from this interface's address and port 56732, the same
                    ' endpoint the listener is bound to.
                    ipe = New IPEndPoint(myIp, ourPort)
                    ' ReuseAddress is set before Bind so that the sending socket in udpSendData
                    ' can bind the same endpoint while this listener holds it.
                    udpServer.Client.Bind(ipe)
                    udpServer.Client.ReceiveBufferSize = 4096
                    ' After 100 ms with no datagram, Receive throws and the receive chain for this
                    ' listener ends in waitForReceive's Catch.
                    udpServer.Client.ReceiveTimeout = 100
                    ' The receive thread is started before the broadcast; its first Receive waits
                    ' only 100 ms, so only devices that answer within about that time are listed.
                    ipSerachServer(udpServer)
                    ' Sent to the limited broadcast address, so every device on this interface's
                    ' segment receives the search.
                    udpSendData("255.255.255.255", IPSearchCommand)
                    Console.WriteLine(ipInfo.Address.ToString())

                End If

            Next ipInfo
        Next nic

    End Sub

    'Ethernet send data: IP setting or IP searching
    Public Function udpSendData(ByVal ipString As String, ByVal command As Byte()) As Object
        ' The destination port is fixed at 36 for both search and setting commands.
        Dim port As Integer = 36

        ' A new socket per call, stored in the field and closed on both the success and the
        ' failure path.
        udpClient = New UdpClient

        'enable port sharing
        udpClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        udpClient.ExclusiveAddressUse = False
        ' Binds to ipe as left by the most recent pass of udpSendDataThread, so a setting command
        ' goes out from the last interface address that was searched.
        udpClient.Client.Bind(ipe)

        Try
            ' Connect on UDP only fixes the default remote endpoint, so the following Send needs
            ' no address.
            udpClient.Connect(ipString, port)
            Console.WriteLine("Sending")
            'send data
            udpClient.Send(command, command.Length)

            udpClient.Close()

            Console.WriteLine("Send ok")

        Catch ex As Exception
            ' Send failures are only logged to the console; the caller gets no sign of them, since
            ' the function always returns Nothing.
            Console.WriteLine(ex.ToString())
            Console.WriteLine()
            udpClient.Close()
        End Try
        Return Nothing
    End Function

    Private Sub EthernetRefreashToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EthernetRefreashToolStripMenuItem.Click


        ''Ethernet


        If ThreadSend Is Nothing And ThreadReceive Is Nothing Then
            DataGridView1.Rows.Clear()
            ThreadSend = New Thread(AddressOf udpSendDataThread)
            ThreadSend.Start()
        ElseIf (Not ThreadSend.IsAlive) AndAlso (ThreadReceive Is Nothing OrElse Not ThreadReceive.IsAlive) Then
            DataGridView1.Rows.Clear()
            ThreadSend = New Thread(AddressOf udpSendDataThread)
            ThreadSend.Start()
        End If

    End Sub

    ''' <summary>
    ''' Waits for one reply on the given listener, decodes it into a grid row, then starts the next wait
    ''' on the same listener.
    ''' </summary>
    Public Sub waitForReceive(ByVal listener As UdpClient)

        Try

            Console.WriteLine("Receiving")
            Dim receiveData() As Byte
            ' Scratch buffer of 33 bytes reused for each field; every Array.Copy below overwrites
            ' only the first few bytes.
            Dim checkIPSearchCommand(32) As Byte
            Dim NewDeviceFlag As Boolean
            ' Seven slots, of which only the first four are filled and passed on to the grid.
            Dim outputData(6) As String

            ' Receive blocks for at most the 100 ms set on the listener. The sender address it writes
            ' back goes into a temporary endpoint and is discarded. A reply shorter than 20 bytes
            ' makes an Array.Copy below throw, which lands in the Catch.
            receiveData = listener.Receive(New IPEndPoint(IPAddress.Broadcast, ourPort))

            ' Convert binary data to string and strip extract
            Dim stringData As String = Encoding.UTF8.GetString(receiveData)
            Console.WriteLine(stringData)

            Console.WriteLine("Receiving ok")

            'check the datagram starts with CA321290
            Array.Copy(receiveData, 0, checkIPSearchCommand, 0, 4)

            '=====================Debug===========================
            Console.WriteLine("" & checkIPSearchCommand(0).ToString() & " " & checkIPSearchCommand(1).ToString() & " " & checkIPSearchCommand(2).ToString() & " " & checkIPSearchCommand(3).ToString())
            '================End of Debug=========================

            NewDeviceFlag = True

            ' Replies carry the same four-byte header as the search command; any other datagram
            ' adds no row and starts no further receive on this listener.
            If Not (checkIPSearchCommand(0) = 67 And checkIPSearchCommand(1) = 33 And checkIPSearchCommand(2) = 48 And checkIPSearchCommand(3) = 57) Then
                NewDeviceFlag = False
            End If

            If NewDeviceFlag Then

                '取得device id
                Array.Copy(receiveData, 18, checkIPSearchCommand, 0, 2)
                ' Only reply byte 19 becomes the ID; byte 18 is copied but not used. Bytes 18 and
                ' 19 of 0 and 5 give "5".
                outputData(0) = checkIPSearchCommand(1).ToString()

                '取得IP
                Array.Copy(receiveData, 4, checkIPSearchCommand, 0, 4)
                outputData(1) = Convert.ToInt32(checkIPSearchCommand(0)) & "." & Convert.ToInt32(checkIPSearchCommand(1)) & "." & Convert.ToInt32(checkIPSearchCommand(2)) & "." & Convert.ToInt32(checkIPSearchCommand(3))

                '取得SubnetMask
                Array.Copy(receiveData, 8, checkIPSearchCommand, 0, 4)
                outputData(2) = Convert.ToInt32(checkIPSearchCommand(0)) & "." & Convert.ToInt32(checkIPSearchCommand(1)) & "." & Convert.ToInt32(checkIPSearchCommand(2)) & "." & Convert.ToInt32(checkIPSearchCommand(3))

                '取得MAC
                Array.Copy(receiveData, 12, checkIPSearchCommand, 0, 6)

                ' Each of the six MAC bytes, reply bytes 12 to 17, becomes two uppercase hex
                ' digits: the high nibble is byte \ 16 and the low nibble byte Mod 16, values
                ' under 10 are appended as numbers and 10 to 15 map to A to F through Asc("A") -
                ' 10. For 63, 63 \ 16 = 3 gives "3" and 63 Mod 16 = 15 gives Chr(70) = "F", so
                ' "3F".
                If (Convert.ToInt32(checkIPSearchCommand(0)) \ 16 < 10) Then
                    outputData(3) = Convert.ToInt32(checkIPSearchCommand(0)) \ 16
                Else
                    outputData(3) = Chr(Convert.ToInt32(checkIPSearchCommand(0)) \ 16 + Asc("A") - 10)
                End If

                If (Convert.ToInt32(checkIPSearchCommand(0)) Mod 16 < 10) Then
                    outputData(3) = outputData(3) & Convert.ToInt32(checkIPSearchCommand(0)) Mod 16

                Else
                    outputData(3) = outputData(3) & Chr(Convert.ToInt32(checkIPSearchCommand(0)) Mod 16 + Asc("A") - 10)
                End If

                ' Bytes are joined by single spaces, as in "00 1A 2B 3C 4D 5E"; the IP menu item
                ' splits on this space and addDVGRows compares this exact text.
                outputData(3) = outputData(3) & " "

                If (Convert.ToInt32(checkIPSearchCommand(1)) \ 16 < 10) Then
                    outputData(3) = outputData(3) & Convert.ToInt32(checkIPSearchCommand(1)) \ 16
                Else
                    outputData(3) = outputData(3) & Chr(Convert.ToInt32(checkIPSearchCommand(1)) \ 16 + Asc("A") - 10)
                End If

                If (Convert.ToInt32(checkIPSearchCommand(1)) Mod 16 < 10) Then
                    outputData(3) = outputData(3) & Convert.ToInt32(checkIPSearchCommand(1)) Mod 16
                Else
                    outputData(3) = outputData(3) & Chr(Convert.ToInt32(checkIPSearchCommand(1)) Mod 16 + Asc("A") - 10)
                End If

                outputData(3) = outputData(3) & " "

                If (Convert.ToInt32(checkIPSearchCommand(2)) \ 16 < 10) Then
                    outputData(3) = outputData(3) & Convert.ToInt32(checkIPSearchCommand(2)) \ 16
                Else
                    outputData(3) = outputData(3) & Chr(Convert.ToInt32(checkIPSearchCommand(2)) \ 16 + Asc("A") - 10)
                End If

                If (Convert.ToInt32(checkIPSearchCommand(2)) Mod 16 < 10) Then
                    outputData(3) = outputData(3) & Convert.ToInt32(checkIPSearchCommand(2)) Mod 16
                Else
                    outputData(3) = outputData(3) & Chr(Convert.ToInt32(checkIPSearchCommand(2)) Mod 16 + Asc("A") - 10)
                End If

                outputData(3) = outputData(3) & " "

                If (Convert.ToInt32(checkIPSearchCommand(3)) \ 16 < 10) Then
                    outputData(3) = outputData(3) & Convert.ToInt32(checkIPSearchCommand(3)) \ 16
                Else
                    outputData(3) = outputData(3) & Chr(Convert.ToInt32(checkIPSearchCommand(3)) \ 16 + Asc("A") - 10)
                End If

                If (Convert.ToInt32(checkIPSearchCommand(3)) Mod 16 < 10) Then
                    outputData(3) = outputData(3) & Convert.ToInt32(checkIPSearchCommand(3)) Mod 16
                Else
                    outputData(3) = outputData(3) & Chr(Convert.ToInt32(checkIPSearchCommand(3)) Mod 16 + Asc("A") - 10)
                End If

                outputData(3) = outputData(3) & " "

                If (Convert.ToInt32(checkIPSearchCommand(4)) \ 16 < 10) Then
                    outputData(3) = outputData(3) & Convert.ToInt32(checkIPSearchCommand(4)) \ 16
                Else
                    outputData(3) = outputData(3) & Chr(Convert.ToInt32(checkIPSearchCommand(4)) \ 16 + Asc("A") - 10)
                End If

                If (Convert.ToInt32(checkIPSearchCommand(4)) Mod 16 < 10) Then
                    outputData(3) = outputData(3) & Convert.ToInt32(checkIPSearchCommand(4)) Mod 16
                Else
                    outputData(3) = outputData(3) & Chr(Convert.ToInt32(checkIPSearchCommand(4)) Mod 16 + Asc("A") - 10)
                End If

                outputData(3) = outputData(3) & " "

                If (Convert.ToInt32(checkIPSearchCommand(5)) \ 16 < 10) Then
                    outputData(3) = outputData(3) & Convert.ToInt32(checkIPSearchCommand(5)) \ 16
                Else
                    outputData(3) = outputData(3) & Chr(Convert.ToInt32(checkIPSearchCommand(5)) \ 16 + Asc("A") - 10)
                End If

                If (Convert.ToInt32(checkIPSearchCommand(5)) Mod 16 < 10) Then
                    outputData(3) = outputData(3) & Convert.ToInt32(checkIPSearchCommand(5)) Mod 16
                Else
                    outputData(3) = outputData(3) & Chr(Convert.ToInt32(checkIPSearchCommand(5)) Mod 16 + Asc("A") - 10)
                End If

                ' Blocks this receive thread until the UI thread has checked for duplicates and
                ' added the row.
                addDVGRows(outputData(0), outputData(1), outputData(2), outputData(3))

                ' Each accepted reply starts a new receive thread for the next one. The chain ends
                ' when Receive gets no datagram within the 100 ms ReceiveTimeout, throws, and the
                ' Catch closes this listener.
                ipSerachServer(listener)
            End If

        Catch e As Exception
            Console.WriteLine(e.ToString())
            Console.WriteLine()
            listener.Close()
            Exit Sub


        End Try

    End Sub

    'Add DataGridViewRow to the DataGridView
    Private Sub addDVGRows(ByVal inputData_0 As String, ByVal inputData_1 As String, ByVal inputData_2 As String, ByVal inputData_3 As String)
        waiting = True
        ' Check to see if invoke is needed
        If Me.InvokeRequired Then
            ' Invoke is used to call the same thread
            Dim callBack As New addDVGRowsInCallBack(AddressOf addDVGRows)


            ' Invoke runs this same method on the UI thread, where the Else branch does the work,
            ' and returns only when it has finished.
            Me.Invoke(callBack, inputData_0, inputData_1, inputData_2, inputData_3)
        Else
            Dim NewDeviceFlag As Boolean = True
            ' Four values, one for each grid column in order.
            Dim outputData(3) As String

            ' Scans every row and compares the MAC text, so a device that answers on several
            ' interfaces or several times appears only once.
            For i As Integer = 0 To DataGridView1.Rows.Count - 1
                'Compare MAC address
                If inputData_3.Equals(DataGridView1.Rows(i).Cells(3).Value) Then
                    NewDeviceFlag = False

                End If

            Next i

            If NewDeviceFlag Then

                outputData(0) = inputData_0
                outputData(1) = inputData_1
                outputData(2) = inputData_2
                outputData(3) = inputData_3

                ' Add data from th array to a new row of the table.
                DataGridView1.Rows.Add(outputData)

            End If

        End If


        waiting = False
    End Sub

    Private Sub addNICData(ByVal nic As System.Net.NetworkInformation.NetworkInterface, ByVal ipInfo As System.Net.NetworkInformation.IPAddressInformation)

        If Me.InvokeRequired Then
            ' Invoke is used to call the same thread
            Dim callBack As New addNICDataInCallBack(AddressOf addNICData)

            Me.Invoke(callBack, nic, ipInfo)

        Else

            ' The first interface of a search replaces the old text; later ones are appended after
            ' a separator line.
            If LabelNICFlag Then
                Label_NIC.Text = ""
                LabelNICFlag = False
            Else
                Label_NIC.Text = Label_NIC.Text & "==============================" & vbNewLine
            End If

            ' GetPhysicalAddress().ToString() gives the hex digits with no separators, unlike the
            ' spaced form used in the grid.
            Label_NIC.Text = Label_NIC.Text & nic.Description & vbNewLine _
                        & "MAC: " & nic.GetPhysicalAddress.ToString & vbNewLine _
                        & "IP: " & ipInfo.Address.ToString & vbNewLine

        End If


    End Sub

    Private Sub TestSub(ByVal inputData() As String)
        ' Check to see if invoke is needed
        If Me.InvokeRequired Then
            ' Invoke is used to call the same thread
            Dim callBack As New TestCallBack(AddressOf TestSub)


            ' Invoke re-enters this method on the UI thread, where the Else branch shows the
            ' message box.
            Me.Invoke(callBack, inputData)
        Else

            MessageBox.Show("YA")

        End If
    End Sub


    'Ethernet IP serach server start up
    Public Sub ipSerachServer(ByVal listener As UdpClient)
        ' A new receive thread is created on each call, for the given listener. ThreadReceive holds
        ' only the latest one.
        ThreadReceive = New Thread(Sub() waitForReceive(listener))
        ThreadReceive.Start()

    End Sub

    '================================================

    Private Sub WifiRefreashToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''''''''''''''double click to open web page
    Private Sub DataGridView1_CellContentDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentDoubleClick

        ' Exits when nothing is selected or the selection is the empty new-row placeholder, which
        ' has no IP cell value.
        If DataGridView1.CurrentRow Is Nothing OrElse DataGridView1.CurrentRow.IsNewRow Then Exit Sub
        openWebPage("http://" & DataGridView1.Item(1, DataGridView1.CurrentRow.Index).Value.ToString())

    End Sub

    'open the url in the default browser; on Unix through xdg-open, since Process.Start(url) fails there
    Private Sub openWebPage(ByVal url As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", url)
        Else
            Process.Start(url)
        End If
    End Sub

    ''' <summary>
    ''' End stops the whole process at once, worker threads included, without raising the form's
    ''' closing events.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        End
    End Sub


    Private Sub IPAddressToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IPAddressToolStripMenuItem.Click


        ' The dialog is created before the selection check, so it is built even when the method
        ' then exits.
        Dim form2 As New Form2
        ' Reads the IP and mask from the current row; a row with no device has nothing to change.
        If DataGridView1.CurrentRow Is Nothing OrElse DataGridView1.CurrentRow.IsNewRow Then Exit Sub
        ' Column 1 holds the IP and column 2 the mask of the selected device.
        ipForForm2 = DataGridView1.Item(1, DataGridView1.CurrentRow.Index).Value.ToString()
        subnetForForm2 = DataGridView1.Item(2, DataGridView1.CurrentRow.Index).Value.ToString()

        'check whether the rows selected is the right equipment
        If ipForForm2 <> "" And subnetForForm2 <> "" Then

            ' The new address is read from TextBox1 and the new mask from TextBox2, but only when
            ' the dialog returns OK.
            If form2.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                ipForForm2 = form2.TextBox1.Text
                subnetForForm2 = form2.TextBox2.Text

                ' Each field must be four dot-separated numbers 0-255, as the command carries them.
                ' Anything else, an empty field too, sends nothing.
                If {ipForForm2, subnetForForm2}.All(Function(text) text.Split(".").Length = 4 AndAlso
                                                    text.Split(".").All(Function(part) Byte.TryParse(part, New Byte))) Then

                    Dim tempArray2() As String
                    ' The first command uses kind 58 and carries the new IP in bytes 4 to 7, with
                    ' bytes 8 to 11 zeroed and the target MAC in bytes 12 to 17.
                    IPSettingCommand(3) = 58
                    ' The MAC cell is split on single spaces into six hex strings, following the
                    ' format waitForReceive writes.
                    tempArray2 = DataGridView1.Item(3, DataGridView1.CurrentRow.Index).Value.ToString().Split(" ")

                    ' Each MAC piece is parsed as base 16, so "1A" becomes 26 in byte 13 of the
                    ' command.
                    IPSettingCommand(12) = Convert.ToInt32(tempArray2(0), 16)
                    IPSettingCommand(13) = Convert.ToInt32(tempArray2(1), 16)
                    IPSettingCommand(14) = Convert.ToInt32(tempArray2(2), 16)
                    IPSettingCommand(15) = Convert.ToInt32(tempArray2(3), 16)
                    IPSettingCommand(16) = Convert.ToInt32(tempArray2(4), 16)
                    IPSettingCommand(17) = Convert.ToInt32(tempArray2(5), 16)


                    Dim tempArray As String()
                    ' The text has four dot-separated parts, each 0-255, as checked above.
                    tempArray = ipForForm2.Split(".")
                    IPSettingCommand(4) = Convert.ToInt32(tempArray(0))
                    IPSettingCommand(5) = Convert.ToInt32(tempArray(1))
                    IPSettingCommand(6) = Convert.ToInt32(tempArray(2))
                    IPSettingCommand(7) = Convert.ToInt32(tempArray(3))

                    ' The mask bytes are zero in the address command; the mask goes in the second
                    ' command.
                    IPSettingCommand(8) = 0
                    IPSettingCommand(9) = 0
                    IPSettingCommand(10) = 0
                    IPSettingCommand(11) = 0

                    ' Sent from the ipe endpoint left by the last search.
                    udpSendData("255.255.255.255", IPSettingCommand)

                    ' The second command uses kind 59; bytes 4 to 7 still hold the new IP and
                    ' bytes 12 to 17 the MAC, while bytes 8 to 11 now carry the mask.
                    IPSettingCommand(3) = 59
                    tempArray = subnetForForm2.Split(".")
                    IPSettingCommand(8) = Convert.ToInt32(tempArray(0))
                    IPSettingCommand(9) = Convert.ToInt32(tempArray(1))
                    IPSettingCommand(10) = Convert.ToInt32(tempArray(2))
                    IPSettingCommand(11) = Convert.ToInt32(tempArray(3))

                    udpSendData("255.255.255.255", IPSettingCommand)

                    ' The old rows are cleared because the device's IP and mask have changed.
                    DataGridView1.Rows.Clear()

                    ' The repeat search runs after five seconds on a new ThreadSend, replacing the
                    ' reference without checking whether the previous thread is still alive.
                    ThreadSend = New Thread(AddressOf udpSendDataLater)
                    ThreadSend.Start()
                End If
            Else

            End If

        End If

    End Sub

    Private Sub DeviceSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeviceSettingsToolStripMenuItem.Click

        ' Same guard and same page as a double click on a cell: nothing happens without a real
        ' selected row.
        If DataGridView1.CurrentRow Is Nothing OrElse DataGridView1.CurrentRow.IsNewRow Then Exit Sub
        openWebPage("http://" & DataGridView1.Item(1, DataGridView1.CurrentRow.Index).Value.ToString())

    End Sub

End Class
