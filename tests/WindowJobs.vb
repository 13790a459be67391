''' <summary>The jobs of the windows, through CodeAlg's handlers on the objects the start built.</summary>
Partial Public Class Jobs
    Implements IClassFixture(Of Started)
    ''' <summary>
    ''' xUnit builds one Started for the whole class and hands it to the constructor, so every test
    ''' here drives the same running program, and windows and objects keep whatever state earlier
    ''' tests left.
    ''' </summary>
    Private ReadOnly Started As Started

    Public Sub New(started As Started)
        Me.Started = started
    End Sub

    <Fact>
    Sub Starts_and_shows_Окно1_with_its_objects()
        ' Each listed object of Окно1 must be visible and must sit on Окно1 itself, not on Окно2
        ' or Окно3.
        For Each name In {"Текст1", "Текст2", "КнопкаПодключиться", "КнопкаНастройки", "КнопкаЛоги", "Текстовый документ1", "Большой список1",
                          "КнопкаВыбратьВсех", "ТекстСообщения", "КнопкаОтправить", "ТекстФайл", "КнопкаОбзор", "КнопкаФайл"}
            ' Controls are read through Read so that they are touched only on the thread that
            ' created them.
            Assert.True(Read(Function() Obj("Окно1." & name).Visible AndAlso Obj("Окно1." & name).FindForm() Is Окно10Окно10), name)
        Next
        Assert.Equal("Подключиться", Read(Function() Obj("Окно1.КнопкаПодключиться").Text))
    End Sub

    <Fact>
    Sub A_written_message_is_logged_with_its_time_in_its_colour_and_again_when_repeated()
        ' The colour memory is set before each write, once as the name "синий" and once as an
        ' "R;G;B;" string, so the two lines come out Blue and (0,60,60).
        Ui(Sub()
               Obj("Окно1.ПамятьЦвет").Value = "синий"
               Obj("Окно1.ПамятьНаписать").Value = "повтор"
               Obj("Окно1.ПамятьЦвет").Value = "0;60;60;"
               Obj("Окно1.ПамятьНаписать").Value = "повтор"
           End Sub)
        ' last is the start of the second "повтор". Searching backward from last - 1 finds the
        ' first one.
        Dim log = ChatLog(), last = log.LastIndexOf("повтор")
        ' The $ anchor requires both timestamped lines to be the last text in the log.
        Assert.Matches("\[\d\d:\d\d:\d\d\] повтор\r?\n\[\d\d:\d\d:\d\d\] повтор\r?\n$", log)
        ' The third colour is read at the last "[", the second line's timestamp. Black there means
        ' only the message text takes the colour.
        Assert.Equal({Color.Blue.ToArgb(), Color.FromArgb(0, 60, 60).ToArgb(), Color.Black.ToArgb()},
                     {ColourAt(log.LastIndexOf("повтор", last - 1)), ColourAt(last), ColourAt(log.LastIndexOf("["))})
    End Sub

    <Fact>
    Sub КнопкаВыбратьВсех_selects_every_name()
        Ui(Sub()
               Obj("Окно1.Большой список1").Items = "Анна,Борис,Вера"
               Окно10КнопкаВыбратьВсех0.PerformClick()
           End Sub)
        Assert.Equal("Анна,Борис,Вера", Read(Function() Obj("Окно1.Большой список1").Selecteditems))
    End Sub

    <Fact>
    Sub КнопкаОбзор_puts_the_chosen_file_into_ТекстФайл_and_Cancel_keeps_the_old_one()
        ' GetTempFileName creates a real file, so the dialog can accept it.
        Dim chosen = Path.GetTempFileName()
        Ui(Sub() Obj("Окно1.ТекстФайл").Text = "старый")
        ' Cancel is tried first, so ТекстФайл must still hold "старый" afterwards.
        Browse(chosen, False)
        Assert.Equal("старый", Read(Function() Obj("Окно1.ТекстФайл").Text))
        Browse(chosen, True)
        Assert.Equal(chosen, Read(Function() Obj("Окно1.ТекстФайл").Text))
    End Sub

    ''' <summary>Clicks КнопкаОбзор with the file offered; a timer answers the dialog it opens.</summary>
    Private Sub Browse(file As String, ok As Boolean)
        ' Inside Ui the click opens a modal dialog and blocks. The timer ticks in the dialog's own
        ' message loop on this same thread, which is how it gets answered.
        Ui(Sub()
               Obj("Окно1.Окно открытия1").Filename = file
               Dim answer As New System.Windows.Forms.Timer With {.Interval = 300, .Enabled = True}
               AddHandler answer.Tick, Sub()
                                           ' The timer is disposed at once so it answers only one
                                           ' dialog.
                                           answer.Dispose()
                                           ' The newest open form is taken to be the dialog.
                                           Dim dialog = Application.OpenForms.OfType(Of Form).Last()
                                           If ok Then dialog.AcceptButton.PerformClick() Else dialog.CancelButton.PerformClick()
                                       End Sub
               Окно10КнопкаОбзор0.PerformClick()
           End Sub)
    End Sub

    <Fact>
    Sub The_port_box_swallows_letters_and_takes_digits_and_control_keys_while_the_host_box_takes_letters()
        ' The event args are created outside Ui so their Handled flags can be read afterwards.
        ' True means the key was swallowed.
        Dim portLetter As New KeyPressEventArgs("a"c), portDigit As New KeyPressEventArgs("7"c), portBack As New KeyPressEventArgs(ControlChars.Back), hostLetter As New KeyPressEventArgs("a"c)
        Ui(Sub()
               Окно10Текст20_KeyPressNado(Окно10Текст20, portLetter)
               Окно10Текст20_KeyPressNado(Окно10Текст20, portDigit)
               Окно10Текст20_KeyPressNado(Окно10Текст20, portBack)
               Окно10Текст10_KeyPressNado(Окно10Текст10, hostLetter)
           End Sub)
        ' Only the letter typed into the port box is swallowed.
        Assert.Equal({True, False, False, False}, {portLetter.Handled, portDigit.Handled, portBack.Handled, hostLetter.Handled})
    End Sub

    <Fact>
    Sub Closing_Окно2_or_Окно3_hides_it_and_it_shows_again()
        ' Each pair is a button of Окно1 and the window that button opens.
        For Each opening In {(Окно10КнопкаНастройки0, Окно20Окно20), (Окно10КнопкаЛоги0, Окно30Окно30)}
            Ui(Sub() opening.Item1.PerformClick())
            Assert.True(Read(Function() opening.Item2.Visible))
            Ui(Sub() opening.Item2.Close())
            ' Close must only hide the window. A disposed window could not be shown by the second
            ' click.
            Assert.False(Read(Function() opening.Item2.Visible OrElse opening.Item2.IsDisposed))
            Ui(Sub() opening.Item1.PerformClick())
            Assert.True(Read(Function() opening.Item2.Visible))
            ' Hide leaves the window closed for later tests.
            Ui(Sub() opening.Item2.Hide())
        Next
    End Sub

    <Fact>
    Sub A_link_in_the_chat_log_opens_only_when_InternetLink_is_Да()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Dim opened = Path.Combine(folder, "opened")
        ' This script, put first on PATH, appends each argument it receives to opened, so the
        ' links handed to it can be checked.
        File.WriteAllText(Path.Combine(folder, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> " & opened & vbLf)
        Process.Start("chmod", "+x " & folder & "/xdg-open").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", folder & ":" & Environment.GetEnvironmentVariable("PATH"))
        Ui(Sub()
               Obj("Окно1.Текстовый документ1").InternetLink = "Нет"
               Окно10Текстовый_документ10_LinkClickedNado(Окно10Текстовый_документ10, New LinkClickedEventArgs("http://no.example/"))
               Obj("Окно1.Текстовый документ1").InternetLink = "Да"
               Окно10Текстовый_документ10_LinkClickedNado(Окно10Текстовый_документ10, New LinkClickedEventArgs("http://yes.example/"))
           End Sub)
        ' The script runs as a separate process, so the file is polled for up to 15 seconds.
        Until(Function() File.Exists(opened) AndAlso File.ReadAllText(opened).Contains("yes"), "the link to open")
        ' Exact equality also proves the "no" link, clicked while InternetLink was "Нет", never
        ' got through.
        Assert.Equal("http://yes.example/" & vbLf, File.ReadAllText(opened))
    End Sub

    <Fact>
    Sub The_text_functions_count_from_1_and_cut_at_the_end()
        Dim text As Object = Obj("_Полезные объекты._Текст")
        ' Worked values: piece 2 of "а ~~ б" is "б", and piece 3 does not exist, giving "".
        ' Substring from position 3 with length 9999 stops at the end and gives "вгд". Starting
        ' past the end gives "".
        Assert.Equal({"б", "", "вгд", "", "5", "0", "0"},
                     {text.Split("а ~~ б", " ~~ ", 2), text.Split("а ~~ б", " ~~ ", 3), text.Substring("абвгд", 3, 9999), text.Substring("аб", 5, 1),
                      CStr(text.Indexofignorecase("Ann,Ann,", "ANN,", 2)), CStr(text.Indexofignorecase("Anna,", "Ann,", 1)), CStr(text.Lastindexofignorecase("xaxa", "xa", 1))})
        ' "да" is accepted in lowercase.
        Assert.True(returnBoolean("да") AndAlso returnBoolean(True) AndAlso Not returnBoolean("Нет") AndAlso Not DaOrNet(""))
    End Sub
End Class

''' <summary>
''' This test sits outside Jobs because closing Окно1 ends the program, and the shared fixture must
''' stay alive.
''' </summary>
Public Class Closing
    <Fact>
    Sub Closing_Окно1_ends_the_program()
        ' A fresh Started runs Main again and waits for a new Окно1.
        Using started As New Started
            Ui(Sub() Окно10Окно10.Close())
            ' Join returns True only if Main returned within 10 seconds. Dispose then finds the
            ' thread dead and skips closing the window.
            Assert.True(started.App.Join(10000))
        End Using
    End Sub
End Class
