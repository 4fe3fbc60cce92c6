' Stand-in for the gas volume correctors that the program talks to over its Network connection
' type. No meter is at hand, so this console program plays one on a TCP port of 127.0.0.1:
'     MeterStandIn <vds3000|846|845> <port> [datafile]
' Port 0 picks a free port; the line "listening on 127.0.0.1:<port>" tells which. The meter's
' state is read from the data file (default: <kind>.txt beside the program) and kept in memory.
Module Program

    Private Const USAGE As String = "usage: MeterStandIn <vds3000|846|845> <port> [datafile]"

    Sub Main(args As String())
        Dim kind As String = If(args.Length > 0, args(0).ToLowerInvariant(), "")
        Dim port As Integer
        If args.Length < 2 OrElse args.Length > 3 OrElse Not Integer.TryParse(args(1), port) OrElse
           port < 0 OrElse port > 65535 OrElse Array.IndexOf({"vds3000", "846", "845"}, kind) < 0 Then
            Console.Error.WriteLine(USAGE)
            Environment.Exit(1)
        End If
        Dim dataFile As String = If(args.Length > 2, args(2), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, kind & ".txt"))
        If Not File.Exists(dataFile) Then
            Console.Error.WriteLine("data file not found: " & dataFile)
            Environment.Exit(1)
        End If

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port)
        Console.Out.Flush()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(kind, client, dataFile))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    Private Sub Serve(kind As String, client As TcpClient, dataFile As String)
        Select Case kind
            Case "vds3000" : Vds3000Meter.Serve(client, dataFile)
            Case "846" : Inline846Meter.Serve(client, dataFile)
            Case "845" : Inline845Meter.Serve(client, dataFile)
        End Select
    End Sub

    ''' <summary>Takes one whole request from the bytes received, if they hold one, and gives its reply (Nothing for none).</summary>
    Public Delegate Function TakeRequestHandler(ByVal received As List(Of Byte), ByRef reply() As Byte) As Boolean

    ''' <summary>
    ''' Serves one connection of a meter that answers framed requests until the client closes it;
    ''' the meter's lock keeps each request to itself.
    ''' </summary>
    Public Sub ServeFrames(ByVal client As TcpClient, ByVal meterLock As Object, ByVal takeRequest As TakeRequestHandler)
        Dim stream As NetworkStream = client.GetStream()
        Dim received As New List(Of Byte)
        Dim chunk(1023) As Byte
        Dim count As Integer
        Dim reply() As Byte = Nothing

        Try
            Do
                count = stream.Read(chunk, 0, chunk.Length)
                If count <= 0 Then Exit Do
                For i As Integer = 0 To count - 1
                    received.Add(chunk(i))
                Next
                SyncLock meterLock
                    Do While takeRequest(received, reply)
                        If reply IsNot Nothing Then stream.Write(reply, 0, reply.Length)
                    Loop
                End SyncLock
            Loop
        Catch ex As IO.IOException
            ' The client dropped the connection.
        Finally
            client.Close()
        End Try
    End Sub

End Module
