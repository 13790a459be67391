' Stand-in for the chat server that Security connects to, which is another program: a console
' program on loopback that does that server's work. Its argument is the port (0 takes a free
' one), and its first line says the port it listens on. A client's name typed on its console
' tells that client to disconnect. Frames are runCS's: a kind, two strings and a block of bytes.
Module Server
    Class Client
        Public Name As String = "", Gender As String = "", Address As String, Since As Date, Writer As BinaryWriter
    End Class

    ReadOnly Clients As New List(Of Client)

    Sub Main(args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Сервер слушает порт " & CType(listener.LocalEndpoint, IPEndPoint).Port)
        Dim consoleReader As New Thread(AddressOf ReadConsole) With {.IsBackground = True}
        consoleReader.Start()
        Do
            Dim connection = listener.AcceptTcpClient()
            Dim serving As New Thread(Sub() Serve(connection)) With {.IsBackground = True}
            serving.Start()
        Loop
    End Sub

    Sub ReadConsole()
        Dim line = Console.ReadLine()
        Do While line IsNot Nothing
            SyncLock Clients
                For Each c In Clients.Where(Function(x) x.Name = line.Trim())
                    Send(c, "C", "~~Отключиться!")
                Next
            End SyncLock
            line = Console.ReadLine()
        Loop
    End Sub

    Sub Serve(connection As TcpClient)
        Dim c As New Client With {.Address = connection.Client.RemoteEndPoint.ToString(), .Since = Date.Now, .Writer = New BinaryWriter(connection.GetStream())}
        Dim reader As New BinaryReader(connection.GetStream())
        SyncLock Clients
            Clients.Add(c)
        End SyncLock
        Try
            Do
                Dim kind = reader.ReadString(), text = reader.ReadString(), more = reader.ReadString(), data = reader.ReadBytes(reader.ReadInt32())
                SyncLock Clients
                    Select Case kind
                        Case "N"
                            c.Name = text
                            SendNames()
                        Case "C"
                            Command(c, text)
                        Case Else
                            ' "T" and "F": text holds the names, more the text or the file's name.
                            For Each x In Clients.Where(Function(y) text.Split(","c).Contains(y.Name))
                                Send(x, kind, more, data)
                            Next
                    End Select
                End SyncLock
            Loop
        Catch ex As IOException
            ' The client went.
        End Try
        SyncLock Clients
            Clients.Remove(c)
            SendNames()
        End SyncLock
        connection.Close()
    End Sub

    ''' <summary>"~~Пол ~~ name ~~ gender" and "~~ДайИнформациюОб ~~ user ~~ asker".</summary>
    Sub Command(c As Client, text As String)
        Dim fields = Split(text, " ~~ ")
        If fields(0) = "~~Пол" AndAlso fields.Length > 2 Then c.Gender = fields(2)
        If fields(0) = "~~ДайИнформациюОб" AndAlso fields.Length > 1 Then
            Dim u = Clients.FirstOrDefault(Function(x) x.Name = fields(1))
            Send(c, "C", "~~ИнформацияОб ~~ " & If(u Is Nothing, "Пользователя " & fields(1) & " нет",
                 "Имя: " & u.Name & ", пол: " & u.Gender & ", адрес: " & u.Address & ", подключен с " & Format(u.Since, "HH:mm:ss")))
        End If
    End Sub

    Sub SendNames()
        Dim names = String.Join(",", Clients.Where(Function(x) x.Name <> "").Select(Function(x) x.Name))
        For Each c In Clients
            Send(c, "L", names)
        Next
    End Sub

    Sub Send(c As Client, kind As String, text As String, Optional data As Byte() = Nothing)
        If data Is Nothing Then data = {}
        Try
            c.Writer.Write(kind)
            c.Writer.Write(text)
            c.Writer.Write("")
            c.Writer.Write(data.Length)
            c.Writer.Write(data)
            c.Writer.Flush()
        Catch ex As IOException
            ' That client is going; its own thread removes it.
        End Try
    End Sub
End Module
