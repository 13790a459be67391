''' <summary>
''' The chat client's connection to its server (Окно1.КлиентСервер1). A frame on the wire is a
''' kind, two strings and a block of bytes, as BinaryWriter writes them. The events are raised on
''' the thread that made the object, the windows' thread.
''' </summary>
Public Class runCS
    Public MyObj As String, Remotehost As String, Remoteport As String
    Public ReadOnly Property Props As Object = Me
    Public Clientsnames As String = "", Receivedcommand As String = "", Receivedtext As String = "", Receivedfile As String = ""
    Public Event CountChanged(sender As Object, e As WinsockCollectionCountChangedEventArgs)
    Public Event ConnectedToServer(sender As Object, e As WinsockConnectedEventArgs)
    Public Event Disconnected(sender As Object, e As EventArgs)
    Public Event CommandReceived(sender As Object, e As EventArgs)
    Public Event TextReceived(sender As Object, e As EventArgs)
    Public Event FileReceived(sender As Object, e As EventArgs)
    Private ReadOnly Log As New Text.StringBuilder, Ui As New Control
    Private Client As TcpClient, Writer As BinaryWriter, Name As String = Environment.UserName

    Public Sub New()
        Dim made = Ui.Handle ' made on this thread, the windows', where Ui.BeginInvoke runs the events
    End Sub

    ''' <summary>The connection's log, a line with the time for each thing that happened.</summary>
    Public ReadOnly Property Textboxlog As String
        Get
            Return Log.ToString()
        End Get
    End Property

    ''' <summary>Set while connected, the new name goes to the server, which renames this client.</summary>
    Public Property Nameinnetwork As String
        Get
            Return Name
        End Get
        Set(value As String)
            Name = value
            If Client IsNot Nothing Then Send("N", value, "", {}, "имя " & value)
        End Set
    End Property

    Public Sub Connecttoserver()
        Dim host = Remotehost, port = Remoteport
        Dim reader As New Thread(Sub() Listen(host, port)) With {.IsBackground = True}
        reader.Start()
    End Sub

    Public Sub Closeclient()
        If Client IsNot Nothing Then Client.Close() : Client = Nothing
    End Sub

    Public Sub Sendtoserver(command As String)
        Send("C", command, "", {}, command)
    End Sub

    Public Sub Sendtoclient(names As String, text As String)
        Send("T", names, text, {}, names & " <- " & text)
    End Sub

    ''' <summary>Sends the file's bytes and its own name; the receiver saves them.</summary>
    Public Sub Sendfiletoclient(names As String, filePath As String)
        Try
            Send("F", names, Path.GetFileName(filePath), File.ReadAllBytes(filePath), names & " <- " & filePath)
        Catch ex As IOException
            Note("Файл не отправлен: " & ex.Message)
        End Try
    End Sub

    ''' <summary>Connects, then reads frames until the connection ends; runs on a thread of its own.</summary>
    Private Sub Listen(host As String, port As String)
        Dim connection As New TcpClient
        Try
            connection.Connect(host, CInt(port))
        Catch ex As Exception
            Ui.BeginInvoke(New Action(Sub() Note("Не удалось подключиться к " & host & ":" & port & ": " & ex.Message)))
            Return
        End Try
        Ui.BeginInvoke(New Action(Sub()
                    Client = connection
                    Writer = New BinaryWriter(connection.GetStream())
                    Note("Подключились к " & host & ":" & port)
                    Send("N", Name, "", {}, "имя " & Name)
                    RaiseEvent ConnectedToServer(Me, New WinsockConnectedEventArgs(host, port))
                End Sub))
        Try
            Dim reader As New BinaryReader(connection.GetStream())
            Do
                Dim kind = reader.ReadString(), text = reader.ReadString(), more = reader.ReadString(), data = reader.ReadBytes(reader.ReadInt32())
                Ui.BeginInvoke(New Action(Sub() Receive(kind, text, data)))
            Loop
        Catch ex As Exception
            ' The server closed the connection, it was lost, or Closeclient closed it.
        End Try
        Ui.BeginInvoke(New Action(Sub()
                    If Client Is connection Then Client = Nothing
                    connection.Close()
                    Note("Отключились")
                    RaiseEvent Disconnected(Me, EventArgs.Empty)
                End Sub))
    End Sub

    Private Sub Receive(kind As String, text As String, data As Byte())
        Select Case kind
            Case "L"
                Note("Клиенты: " & text)
                Clientsnames = text
                RaiseEvent CountChanged(Me, New WinsockCollectionCountChangedEventArgs())
            Case "C"
                Note("Пришла команда: " & text)
                Receivedcommand = text
                RaiseEvent CommandReceived(Me, EventArgs.Empty)
            Case "T"
                Note("Пришел текст: " & text)
                Receivedtext = text
                RaiseEvent TextReceived(Me, EventArgs.Empty)
            Case "F"
                Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Security")
                Directory.CreateDirectory(folder)
                Receivedfile = Path.Combine(folder, Path.GetFileName(text))
                File.WriteAllBytes(Receivedfile, data)
                Note("Пришел файл: " & Receivedfile)
                RaiseEvent FileReceived(Me, EventArgs.Empty)
        End Select
    End Sub

    ''' <summary>Sends one frame; while not connected it sends nothing and says so in the log.</summary>
    Private Sub Send(kind As String, text As String, more As String, data As Byte(), what As String)
        If Client Is Nothing Then
            Note("Нет подключения, не отправлено: " & what)
            Return
        End If
        Try
            Writer.Write(kind)
            Writer.Write(text)
            Writer.Write(more)
            Writer.Write(data.Length)
            Writer.Write(data)
            Writer.Flush()
            Note("Отправлено: " & what)
        Catch ex As IOException
            Note("Ошибка отправки: " & ex.Message)
        End Try
    End Sub

    Private Sub Note(text As String)
        Log.AppendLine("[" & Format(Date.Now, "HH:mm:ss") & "] " & text)
    End Sub
End Class
