Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

''' <summary>
''' Stand-in for the network device, which is hardware on the user's network. It plays each device
''' given on its command line as ID,IP,MASK,MAC (MAC as 00-1A-2B-3C-4D-5E) and listens on UDP port 36.
''' A search command (67 33 48 57) gets one 20-byte reply per device: the header, IP, mask, MAC and
''' ID. A set command (67 33 48, then 58 or 59) whose bytes 12-17 hold a device's MAC gives that device
''' bytes 4-7 as its IP (58) or bytes 8-11 as its mask (59). Other datagrams are ignored.
''' </summary>
Module DeviceStandIn

    Sub Main(ByVal args() As String)

        ' Each device is kept as the reply it gives to a search.
        Dim devices As New List(Of Byte())
        For Each arg As String In args
            Dim parts() As String = arg.Split(","c)
            Dim reply(19) As Byte
            reply(0) = 67 : reply(1) = 33 : reply(2) = 48 : reply(3) = 57
            IPAddress.Parse(parts(1)).GetAddressBytes().CopyTo(reply, 4)
            IPAddress.Parse(parts(2)).GetAddressBytes().CopyTo(reply, 8)
            PhysicalAddress.Parse(parts(3)).GetAddressBytes().CopyTo(reply, 12)
            reply(18) = CByte(CInt(parts(0)) \ 256)
            reply(19) = CByte(CInt(parts(0)) Mod 256)
            devices.Add(reply)
        Next

        Dim server As New UdpClient(New IPEndPoint(IPAddress.Any, 36))
        Console.WriteLine("device stand-in: " & devices.Count & " devices on UDP port 36")

        Do
            Dim sender As New IPEndPoint(IPAddress.Any, 0)
            Dim data() As Byte = server.Receive(sender)
            Dim done As String = "ignored"

            If data.Length >= 4 AndAlso data(0) = 67 AndAlso data(1) = 33 AndAlso data(2) = 48 AndAlso data(3) = 57 Then
                For Each reply As Byte() In devices
                    server.Send(reply, reply.Length, sender)
                Next
                done = "search, " & devices.Count & " replies sent"
            ElseIf data.Length >= 18 AndAlso data(0) = 67 AndAlso data(1) = 33 AndAlso data(2) = 48 AndAlso (data(3) = 58 Or data(3) = 59) Then
                Dim mac As String = BitConverter.ToString(data, 12, 6)
                done = "set command for " & mac & ", no such device"
                For Each reply As Byte() In devices
                    If BitConverter.ToString(reply, 12, 6) = mac Then
                        ' 58 sets the IP from bytes 4-7, 59 the mask from bytes 8-11.
                        Dim start As Integer = If(data(3) = 58, 4, 8)
                        Array.Copy(data, start, reply, start, 4)
                        done = "set " & If(data(3) = 58, "IP", "mask") & " of " & mac & " to " & New IPAddress(BitConverter.ToUInt32(data, start)).ToString()
                    End If
                Next
            End If

            Console.WriteLine(sender.ToString() & ", " & data.Length & " bytes: " & done)
        Loop

    End Sub

End Module
