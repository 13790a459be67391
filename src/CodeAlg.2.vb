' Event handlers for a network chat window: a connect/disconnect button, a message box, a
' select-all button, a send button, and a memory object whose change appends a line to a rich text
' log. Pressing Enter in the message box calls the send handler directly. The send handler sends
' the message to the selected list entries, then writes a color and the message into two memory
' objects. The ChangedValue handler reads both of those values to append and color the log line.
' Each handler returns early while RunProj.isINITIALIZATED is set, and wraps its work between
' creating a PropertysSobyt and calling Zavershit.
Partial Module CodeAlg

    Public WithEvents Окно10КнопкаПодключиться0 As runB
    Public Sub Окно10КнопкаПодключиться0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно10КнопкаПодключиться0.Click
        If RunProj.isINITIALIZATED Then Return
        Dim MyEvent As New PropertysSobyt(Окно10КнопкаПодключиться0.MyObj, e, , "Клик")

        ' The button caption serves as the connection state. A caption equal to "Подключиться",
        ' ignoring case, connects using the host from Текст1 and the port from Текст2; any other
        ' caption closes the client.
        If returnBoolean(UCase(RunProj.GetObjFromUniqName("Окно1.КнопкаПодключиться").Props.Text) = UCase("Подключиться")) Then
            RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Remotehost = RunProj.GetObjFromUniqName("Окно1.Текст1").Props.Text
            RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Remoteport = RunProj.GetObjFromUniqName("Окно1.Текст2").Props.Text
            RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Connecttoserver()
        Else
            RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Closeclient()
        End If

        ' Both branches reach this call, so the event object opened above is always finished.
        MyEvent.Zavershit()
    End Sub
    Public WithEvents Окно10ТекстСообщения0 As runT
    Public Sub Окно10ТекстСообщения0_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Окно10ТекстСообщения0.KeyDown
        If RunProj.isINITIALIZATED Then Return
        Dim MyEvent As New PropertysSobyt(Окно10ТекстСообщения0.MyObj, e, , "Нажатие вниз кнопки")

        ' The key name comes from the event parameters. Enter reuses the send handler with Nothing
        ' as its event args, so sending from the keyboard behaves like clicking the button.
        If returnBoolean(UCase(MyEvent.ParamyUp(MyZnak & "НАЖАТАЯ КЛАВИША")) = UCase("enter")) Then
            Окно10КнопкаОтправить0_Click(Окно10КнопкаОтправить0, Nothing)
        End If

        MyEvent.Zavershit()
    End Sub
    Public WithEvents Окно10КнопкаВыбратьВсех0 As runB
    Public Sub Окно10КнопкаВыбратьВсех0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно10КнопкаВыбратьВсех0.Click
        If RunProj.isINITIALIZATED Then Return
        Dim MyEvent As New PropertysSobyt(Окно10КнопкаВыбратьВсех0.MyObj, e, , "Клик")

        RunProj.GetObjFromUniqName("Окно1.Большой список1").Props.SelectAll()

        MyEvent.Zavershit()
    End Sub
    Public WithEvents Окно10КнопкаОтправить0 As runB
    Public Sub Окно10КнопкаОтправить0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно10КнопкаОтправить0.Click
        If RunProj.isINITIALIZATED Then Return
        Dim MyEvent As New PropertysSobyt(Окно10КнопкаОтправить0.MyObj, e, , "Клик")

        ' The message goes to the entries selected in Большой список1. It is prefixed with this
        ' client's network name and ": ".
        RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Sendtoclient(RunProj.GetObjFromUniqName("Окно1.Большой список1").Props.Selecteditems, _
            RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Nameinnetwork & ": " & RunProj.GetObjFromUniqName("Окно1.ТекстСообщения").Props.Text)

        ' The color is stored before the text, because the log handler reads ПамятьЦвет when it
        ' handles a change of ПамятьНаписать.
        RunProj.GetObjFromUniqName("Окно1.ПамятьЦвет").Props.Value = "синий"
        RunProj.GetObjFromUniqName("Окно1.ПамятьНаписать").Props.Value = RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Nameinnetwork & ": " & RunProj.GetObjFromUniqName("Окно1.ТекстСообщения").Props.Text
        ' The message box is cleared only after its text has been copied into the sent message and
        ' into ПамятьНаписать.
        RunProj.GetObjFromUniqName("Окно1.ТекстСообщения").Props.Text = ""
        RunProj.GetObjFromUniqName("Окно1.ТекстСообщения").Props.Focus()

        MyEvent.Zavershit()
    End Sub
    Public WithEvents Окно10ПамятьНаписать0 As runM
    Public Sub Окно10ПамятьНаписать0_Changedvalue(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно10ПамятьНаписать0.ChangedValue
        If RunProj.isINITIALIZATED Then Return
        Dim MyEvent As New PropertysSobyt(Окно10ПамятьНаписать0.MyObj, e, , "Изменилось значение")

        ' Putting the caret at the end with a zero-length selection makes the Selectedtext
        ' assignment append instead of replace. For example, log text "ab" gives start 2.
        RunProj.GetObjFromUniqName("Окно1.Текстовый документ1").Props.Selectionstart = RunProj.GetObjFromUniqName("_Полезные объекты._Текст").Props.Charslength(RunProj.GetObjFromUniqName("Окно1.Текстовый документ1").Props.Text)

        RunProj.GetObjFromUniqName("Окно1.Текстовый документ1").Props.Selectionlength = 0

        ' The appended line has the form "[time] name: text" followed by a newline.
        RunProj.GetObjFromUniqName("Окно1.Текстовый документ1").Props.Selectedtext = "[" & RunProj.GetObjFromUniqName("_Полезные объекты._Дата").Props.Time(RunProj.GetObjFromUniqName("_Полезные объекты._Дата").Props.Now) & _
            "] " & RunProj.GetObjFromUniqName("Окно1.ПамятьНаписать").Props.Value & "" & _
            ControlChars.NewLine & ""

        ' This selects the last occurrence of the stored message, which is the copy just appended.
        ' Its length then limits the selection to the message, so the bracketed time keeps the
        ' default color.
        RunProj.GetObjFromUniqName("Окно1.Текстовый документ1").Props.Selectionstart = _
            RunProj.GetObjFromUniqName("_Полезные объекты._Текст").Props.Lastindexofignorecase(RunProj.GetObjFromUniqName("Окно1.Текстовый документ1").Props.Text, _
            RunProj.GetObjFromUniqName("Окно1.ПамятьНаписать").Props.Value, 9999999)

        RunProj.GetObjFromUniqName("Окно1.Текстовый документ1").Props.Selectionlength = _
            RunProj.GetObjFromUniqName("_Полезные объекты._Текст").Props.Charslength(RunProj.GetObjFromUniqName("Окно1.ПамятьНаписать").Props.Value)

        RunProj.GetObjFromUniqName("Окно1.Текстовый документ1").Props.Selectioncolor = RunProj.GetObjFromUniqName("Окно1.ПамятьЦвет").Props.Value

        ' Moving the caret back to the end and setting the color to black keeps later text from
        ' inheriting the message color.
        RunProj.GetObjFromUniqName("Окно1.Текстовый документ1").Props.Selectionstart = RunProj.GetObjFromUniqName("_Полезные объекты._Текст").Props.Charslength(RunProj.GetObjFromUniqName("Окно1.Текстовый документ1").Props.Text)

        RunProj.GetObjFromUniqName("Окно1.Текстовый документ1").Props.Selectioncolor = "черный"

        MyEvent.Zavershit()
    End Sub
End Module
