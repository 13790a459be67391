''' <summary>
''' The start: builds the four windows with every object that the scripts name, registers each
''' under "Window.Object", and runs the message loop with Окно1 as the main window.
''' </summary>
Public Module Program
    Public Sub Main()
        proj = New RunProj
        ' Reg joins each object to its handlers as soon as it is registered, so the flag must
        ' cover the whole build and be cleared only just before the message loop starts.
        RunProj.isINITIALIZATED = True
        ' Window registers the form as "Окно1.Окно1", so Reg hands it to the field Окно10Окно10:
        ' each dot becomes 0 and a 0 is appended.
        Dim w1 = Window("Окно1", "Security", 590, 440, "Да")
        Place(w1, "Текст1", New runT With {.Text = "localhost"}, 10, 10, 150)
        ' Allowedchars limits Текст2, the port box, to digits; TextBoxAllow still lets control
        ' keys such as Backspace through.
        Place(w1, "Текст2", New runT With {.Text = "5000", .Allowedchars = "0123456789"}, 170, 10, 60)
        Place(w1, "КнопкаПодключиться", New runB With {.Text = "Подключиться"}, 240, 8, 120)
        Place(w1, "КнопкаНастройки", New runB With {.Text = "Настройки"}, 370, 8, 100)
        Place(w1, "КнопкаЛоги", New runB With {.Text = "Логи"}, 480, 8, 100)
        Place(w1, "Текстовый документ1", New runRT With {.ReadOnly = True}, 10, 40, 420, 320)
        Dim list As New runL With {.SelectionMode = SelectionMode.MultiExtended, .ContextMenuStrip = New ContextMenuStrip}
        Place(w1, "Большой список1", list, 440, 40, 140, 290)
        Dim info As New runMMs With {.Text = "Информация"}
        list.ContextMenuStrip.Items.Add(info)
        ' A menu item is not a Control, so it is registered directly rather than through Place.
        RunProj.Reg("Окно1.ПунктИнформация", info)
        Place(w1, "КнопкаВыбратьВсех", New runB With {.Text = "Выбрать всех"}, 440, 335, 140)
        Place(w1, "ТекстСообщения", New runT, 10, 372, 420)
        Place(w1, "КнопкаОтправить", New runB With {.Text = "Отправить"}, 440, 370, 140)
        Place(w1, "ТекстФайл", New runT, 10, 405, 320)
        Place(w1, "КнопкаОбзор", New runB With {.Text = "Обзор..."}, 340, 403, 90)
        Place(w1, "КнопкаФайл", New runB With {.Text = "Отправить файл"}, 440, 403, 140)
        RunProj.Reg("Окно1.Окно открытия1", New runOD)
        ' Memories and the file dialog are not controls, so they are only registered; for example,
        ' "Окно1.ПамятьПол" goes to the field Окно10ПамятьПол0.
        For Each memory In {"Память", "ПамятьЦвет", "ПамятьНаписать", "ПамятьПол"}
            RunProj.Reg("Окно1." & memory, New runM)
        Next
        ' runCS raises its events on the thread that constructs it, so it must be made here, on
        ' the thread that then runs the message loop.
        RunProj.Reg("Окно1.КлиентСервер1", New runCS)

        Dim w2 = Window("Окно2", "Настройки", 240, 110, "Нет")
        Place(w2, "Текст1", New runT, 10, 10, 220)
        Place(w2, "ТочкаМуж", New runRB With {.Text = "Мужской"}, 10, 40, 100)
        Place(w2, "ТочкаЖен", New runRB With {.Text = "Женский"}, 120, 40, 100)
        Place(w2, "КнопкаОк", New runB With {.Text = "ОК"}, 10, 75, 100)

        Dim w3 = Window("Окно3", "Логи", 500, 400, "Нет")
        Place(w3, "Текст1", New runT With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}, 0, 0, 0)

        ' This window is never shown; it only holds the helper objects. Reg turns the space into
        ' "_", so "_Полезные объекты._Текст" reaches the field _Полезные_объекты0_Текст0.
        Window("_Полезные объекты", "_Полезные объекты", 100, 100, "Нет")
        RunProj.Reg("_Полезные объекты._Текст", New runText)
        RunProj.Reg("_Полезные объекты._Дата", New runDate)
        RunProj.isINITIALIZATED = False
        Application.Run(w1)
    End Sub

    Private Function Window(name As String, caption As String, width As Integer, height As Integer, mainForm As String) As runF
        Dim w As New runF With {.Name = name, .Text = caption, .ClientSize = New Size(width, height), .MainForm = mainForm}
        RunProj.Reg(name & "." & name, w)
        Return w
    End Function

    Private Sub Place(w As runF, name As String, item As Control, x As Integer, y As Integer, width As Integer, Optional height As Integer = 0)
        item.Location = New Point(x, y)
        item.Width = width
        If height > 0 Then item.Height = height
        w.Controls.Add(item)
        ' w.Name must be set before this call, because it is the prefix of every name registered
        ' here.
        RunProj.Reg(w.Name & "." & name, item)
    End Sub
End Module
