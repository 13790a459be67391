''' <summary>The network's jobs, against the chat server stand-in; a second peer is a second runCS.</summary>
Partial Public Class Jobs
    Private Sub Click(button As runB)
        Ui(Sub() button.PerformClick())
    End Sub

    Private Sub Connect(Optional gender As String = "")
        ' A connection left by an earlier test is ended first, so each test sends its gender and
        ' port through a fresh connect; the button reads "Отключиться" only while connected.
        If Read(Function() Obj("Окно1.КнопкаПодключиться").Text) = "Отключиться" Then Click(Окно10КнопкаПодключиться0)
        Until(Function() Obj("Окно1.КнопкаПодключиться").Text = "Подключиться", "disconnected")
        Ui(Sub()
               ' This is set before connecting: the information test expects the server to report
               ' this value as the client's gender.
               Obj("Окно1.ПамятьПол").Value = gender
               Obj("Окно1.Текст2").Text = Started.Port()
           End Sub)
        Click(Окно10КнопкаПодключиться0)
        Until(Function() Obj("Окно1.КнопкаПодключиться").Text = "Отключиться", "connected")
    End Sub

    Private Function Names() As String
        ' The trailing comma ends every name, the last one too, so a check for "A," cannot match
        ' inside a longer name: items "Ab" and "C" give "Ab,C,".
        Return Read(Function() String.Join(",", DirectCast(Obj("Окно1.Большой список1"), ListBox).Items.Cast(Of String)) & ",")
    End Function

    Private Function Peer(name As String) As Object
        ' The name is set while the peer has no connection, so it is only stored, and it reaches
        ' the server in the first frame after connecting.
        Dim other = Read(Function() New runCS With {.Remotehost = "localhost", .Remoteport = Started.Port(), .Nameinnetwork = name})
        Ui(Sub() other.Connecttoserver())
        Until(Function() Names().Contains(name & ","), name & " in the list")
        Return other
    End Function

    ''' <summary>Selects only that name in Большой список1; returns this client's own name.</summary>
    Private Function SelectOnly(name As String) As String
        Ui(Sub()
               Dim list As ListBox = Obj("Окно1.Большой список1")
               list.ClearSelected()
               ' FindStringExact gives -1 when the name is absent, which SetSelected does not
               ' accept, so the name must already be listed, as Peer makes sure.
               list.SetSelected(list.FindStringExact(name), True)
           End Sub)
        Return Read(Function() Obj("Окно1.КлиентСервер1").Nameinnetwork)
    End Function

    <Fact>
    Sub КнопкаПодключиться_connects_and_disconnects_and_a_refused_connect_or_a_send_offline_is_logged()
        Connect()
        Assert.Contains("Подключились к серверу!", ChatLog())
        Click(Окно10КнопкаПодключиться0)
        Until(Function() Obj("Окно1.КнопкаПодключиться").Text = "Подключиться", "disconnected")
        Assert.Contains("Отключились!", ChatLog())
        ' A listener on port 0 takes a free loopback port; once it is stopped nothing listens
        ' there, so the next connect is refused and Listen logs the failure.
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        free.Stop()
        Ui(Sub() Obj("Окно1.Текст2").Text = CType(free.LocalEndpoint, Net.IPEndPoint).Port)
        Click(Окно10КнопкаПодключиться0)
        Until(Function() Obj("Окно1.КлиентСервер1").Textboxlog.Contains("Не удалось подключиться"), "the refusal in the log")
        ' The client is still unconnected, so Send logs "Нет подключения" instead of writing, and
        ' ConnectedToServer never ran to change the button's text.
        Click(Окно10КнопкаОтправить0)
        Assert.Contains("Нет подключения", Read(Function() Obj("Окно1.КлиентСервер1").Textboxlog))
        Assert.Equal("Подключиться", Read(Function() Obj("Окно1.КнопкаПодключиться").Text))
    End Sub

    <Fact>
    Sub Большой_список1_follows_joins_renames_and_leaves()
        Connect()
        Dim other = Peer("Пётр")
        ' While connected, the new name is sent at once; the server renames the client and sends
        ' one list with the new name in place of the old one.
        Ui(Sub() other.Nameinnetwork = "Павел")
        Until(Function() Names().Contains("Павел,") AndAlso Not Names().Contains("Пётр,"), "the rename")
        ' Closing the socket ends the server's read of that client, so the server removes it and
        ' sends the shorter list.
        Ui(Sub() other.Closeclient())
        Until(Function() Not Names().Contains("Павел,"), "the leave")
    End Sub

    <Fact>
    Sub Text_goes_to_the_selected_name_by_button_or_Enter_in_blue_and_comes_back_in_red()
        Connect()
        Dim other = Peer("Ольга"), mine = SelectOnly("Ольга")
        Ui(Sub() Obj("Окно1.ТекстСообщения").Text = "привет")
        Click(Окно10КнопкаОтправить0)
        Until(Function() other.Receivedtext = mine & ": привет", "the text")
        Assert.Equal("", Read(Function() Obj("Окно1.ТекстСообщения").Text))
        Assert.Equal(Color.Blue.ToArgb(), ColourAt(ChatLog().LastIndexOf(mine & ": привет")))
        ' The key handler is called directly with an Enter KeyEventArgs rather than through a real
        ' key press.
        Ui(Sub()
               Obj("Окно1.ТекстСообщения").Text = "ещё"
               Окно10ТекстСообщения0_Keydown(Окно10ТекстСообщения0, New KeyEventArgs(Keys.Enter))
           End Sub)
        Until(Function() other.Receivedtext = mine & ": ещё", "the text sent by Enter")
        ' The server routes a "T" frame to every client whose name is among the comma-separated
        ' names.
        Ui(Sub() other.Sendtoclient(mine, "Ольга: здравствуй"))
        Until(Function() ChatLog().Contains("Ольга: здравствуй"), "the answer")
        Assert.Equal(Color.Red.ToArgb(), ColourAt(ChatLog().LastIndexOf("Ольга: здравствуй")))
        Ui(Sub() other.Closeclient())
    End Sub

    <Fact>
    Sub A_file_goes_to_the_selected_name_as_bytes_and_comes_back_saved_in_green()
        Connect()
        Dim other = Peer("Ирина"), mine = SelectOnly("Ирина"), source = Path.GetTempFileName(), answer = Path.GetTempFileName()
        ' Bytes 0 and 255 show that the data is carried raw; the receiver saves it under the
        ' source's file name, so only the file names are compared.
        File.WriteAllBytes(source, {0, 1, 255})
        File.WriteAllBytes(answer, {7})
        Ui(Sub() Obj("Окно1.ТекстФайл").Text = source)
        Click(Окно10КнопкаФайл0)
        Until(Function() other.Receivedfile <> "", "the file")
        Assert.Equal(Path.GetFileName(source), Path.GetFileName(other.Receivedfile))
        Assert.Equal(New Byte() {0, 1, 255}, File.ReadAllBytes(other.Receivedfile))
        Assert.Contains(mine & ": " & source, ChatLog())
        Ui(Sub() other.Sendfiletoclient(mine, answer))
        Until(Function() ChatLog().Contains(Path.GetFileName(answer)), "the answer")
        Dim saved As String = Read(Function() Obj("Окно1.КлиентСервер1").Receivedfile)
        Assert.Equal(New Byte() {7}, File.ReadAllBytes(saved))
        Assert.Equal(Color.Green.ToArgb(), ColourAt(ChatLog().LastIndexOf(saved)))
        Ui(Sub() other.Closeclient())
    End Sub

    <Fact>
    Sub ПунктИнформация_logs_what_the_server_knows_in_indigo_on_a_line_of_its_own()
        Connect("Ж")
        Dim mine = SelectOnly(Read(Function() Obj("Окно1.КлиентСервер1").Nameinnetwork))
        Ui(Sub() Окно10ПунктИнформация0.PerformClick())
        Until(Function() ChatLog().Contains("Имя: " & mine & ", пол: Ж"), "the answer")
        Assert.Matches("\] \r?\nИмя: " & mine & ", пол: Ж, адрес: 127.0.0.1:", ChatLog())
        Assert.Equal(Color.Indigo.ToArgb(), ColourAt(ChatLog().LastIndexOf("Имя: " & mine)))
    End Sub

    <Fact>
    Sub A_name_typed_on_the_server_console_disconnects_that_client()
        Connect()
        ' The check below reads only the log after the last "Подключились к", so a list from an
        ' earlier connection cannot satisfy it; the pattern takes the name as a whole item,
        ' whether first, middle or last.
        Dim mine As String = Read(Function() Obj("Окно1.КлиентСервер1").Nameinnetwork)
        ' The console is read on another thread of the server than this connection: wait until the server has the name.
        Until(Function() Text.RegularExpressions.Regex.IsMatch(CStr(Obj("Окно1.КлиентСервер1").Textboxlog).Split({"Подключились к"}, StringSplitOptions.None).Last(),
                                                              "Клиенты: (.*,)?" & mine & "(,|\r?$)", Text.RegularExpressions.RegexOptions.Multiline), "the name at the server")
        ' The server sends "~~Отключиться!" as a command to each client with that name.
        Started.Server.StandardInput.WriteLine(mine)
        Until(Function() Obj("Окно1.КнопкаПодключиться").Text = "Подключиться", "the disconnect")
    End Sub

    <Fact>
    Sub КнопкаОк_stores_the_gender_and_renames_only_to_a_free_name()
        Connect()
        Dim other = Peer("Занято"), mine = SelectOnly("Занято")
        ' Each tuple gives the name typed, whether Мужской is checked, the name expected after OK,
        ' and the gender stored. An empty name and a taken name both keep the old name.
        For Each attempt In {("", "Да", mine, "М"), ("Занято", "Нет", mine, "Ж"), ("Новое", "Да", "Новое", "М")}
            Click(Окно10КнопкаНастройки0)
            ' Окно2 shows the current name each time it opens, and the refused attempts leave that
            ' name unchanged.
            Assert.Equal(mine, Read(Function() Obj("Окно2.Текст1").Text))
            Ui(Sub()
                   Obj("Окно2.Текст1").Text = attempt.Item1
                   Obj("Окно2.ТочкаМуж").Checked = attempt.Item2
                   Obj("Окно2.ТочкаЖен").Checked = If(attempt.Item2 = "Да", "Нет", "Да")
               End Sub)
            Click(Окно20КнопкаОк0)
            Assert.Equal({attempt.Item3, attempt.Item4, "False"}, Read(Function() {Obj("Окно1.КлиентСервер1").Nameinnetwork, Obj("Окно1.ПамятьПол").Value, CStr(Окно20Окно20.Visible)}))
        Next
        Until(Function() other.Clientsnames.Contains("Новое"), "the rename at the server")
        Ui(Sub()
               Obj("Окно1.КлиентСервер1").Nameinnetwork = mine
               other.Closeclient()
           End Sub)
    End Sub

    <Fact>
    Sub КнопкаЛоги_shows_the_connection_log_with_the_caret_at_its_end()
        Connect()
        Click(Окно10КнопкаЛоги0)
        Dim box As TextBox = Obj("Окно3.Текст1")
        Assert.Equal(Read(Function() Obj("Окно1.КлиентСервер1").Textboxlog), Read(Function() box.Text))
        Assert.Equal(Read(Function() box.TextLength), Read(Function() box.SelectionStart))
        Ui(Sub() Окно30Окно30.Hide())
    End Sub
End Class
