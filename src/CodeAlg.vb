' Routes events from the program's windows, text boxes, rich-text box and client-server object to
' shared logic, reading each control's Props to decide what happens. The four windows share one
' closing scheme. A Disposed window whose MainForm passes DaOrNet sets proj.isCLOSING and calls
' Application.Exit. FormClosing then lets forms close instead of hiding them, unless CancelClose
' is set. Key presses in every text box go through TextBoxAllow. Client-server events are skipped
' while RunProj.isINITIALIZATED is True; otherwise each opens a PropertysSobyt, finds controls by
' unique name through RunProj.GetObjFromUniqName, updates them and calls Zavershit last.
Partial Module CodeAlg
    ''' <summary>
    ''' These fields are WithEvents, so the Handles clauses below attach to whatever instance is
    ''' assigned; assigning another object moves the handlers to it, and Nothing detaches them.
    ''' </summary>
    Public WithEvents Окно10Окно10 As runF
    Public WithEvents Окно20Окно20 As runF
    Public WithEvents Окно30Окно30 As runF
    Public WithEvents _Полезные_объекты0_Полезные_объекты0 As runF
    Public WithEvents Окно10КлиентСервер10 As runCS
    Public WithEvents Окно10Текстовый_документ10 As runRT
    Public WithEvents Окно10Текст10 As runT
    Public WithEvents Окно10Текст20 As runT
    Public WithEvents Окно10ТекстФайл0 As runT
    Public WithEvents Окно20Текст10 As runT
    Public WithEvents Окно30Текст10 As runT

    ''' <summary>
    ''' proj.isCLOSING is set before Application.Exit because Exit raises FormClosing on the other
    ''' open windows, and their handlers read the flag to let them close rather than cancel and
    ''' hide.
    ''' </summary>
    Sub Окно10Окно10_DisposedEnd(sender As Object, e As System.EventArgs) Handles Окно10Окно10.Disposed
        If DaOrNet(Окно10Окно10.Props.MainForm) = True Then
            proj.isCLOSING = True
            Application.Exit()
        End If
    End Sub
    ''' <summary>
    ''' Three outcomes, tested in order. CancelClose keeps the window open. A main window (MainForm
    ''' equal, ignoring case, to trans("Да", ...)) or a shutdown already under way hides it and
    ''' exits. Any other window has its close cancelled and is only hidden, so the instance stays
    ''' alive.
    ''' </summary>
    Sub Окно10Окно10_FormClosingNado(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Окно10Окно10.FormClosing
        ' Because CancelClose is checked first, it blocks closing even when proj.isCLOSING is True
        ' during Application.Exit.
        If DaOrNet(Окно10Окно10.Props.CancelClose) = True Then
            e.Cancel = True
        ElseIf UCase(Окно10Окно10.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
            Окно10Окно10.Hide()
            Application.Exit()
        Else
            e.Cancel = True
            Окно10Окно10.Hide()
        End If
    End Sub
    ''' <summary>
    ''' A clicked link is opened through GoInternetLink only when InternetLink passes DaOrNet;
    ''' otherwise the click does nothing.
    ''' </summary>
    Sub Окно10Текстовый_документ10_LinkClickedNado(sender As Object, e As System.Windows.Forms.LinkClickedEventArgs) Handles Окно10Текстовый_документ10.LinkClicked
        If DaOrNet(Окно10Текстовый_документ10.Props.InternetLink) = True Then
            Окно10Текстовый_документ10.Props.GoInternetLink(e.LinkText)
        End If
    End Sub

    ''' <summary>
    ''' Setting e.Handled to True stops the text box from taking the character, so TextBoxAllow
    ''' returning True rejects the key. The same rule is used for every text box below.
    ''' </summary>
    Sub Окно10Текст10_KeyPressNado(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Окно10Текст10.KeyPress
        e.Handled = TextBoxAllow(sender, e)
    End Sub
    Sub Окно10Текст20_KeyPressNado(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Окно10Текст20.KeyPress
        e.Handled = TextBoxAllow(sender, e)
    End Sub
    Sub Окно10ТекстСообщения0_KeyPressNado(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Окно10ТекстСообщения0.KeyPress
        e.Handled = TextBoxAllow(sender, e)
    End Sub
    Sub Окно10ТекстФайл0_KeyPressNado(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Окно10ТекстФайл0.KeyPress
        e.Handled = TextBoxAllow(sender, e)
    End Sub
    ''' <summary>
    ''' Same shutdown rule as Окно10Окно10_DisposedEnd, driven by Окно20Окно20's own MainForm.
    ''' </summary>
    Sub Окно20Окно20_DisposedEnd(sender As Object, e As System.EventArgs) Handles Окно20Окно20.Disposed
        If DaOrNet(Окно20Окно20.Props.MainForm) = True Then
            proj.isCLOSING = True
            Application.Exit()
        End If
    End Sub
    ''' <summary>
    ''' Same closing order as for Окно10Окно10, using Окно20Окно20's CancelClose and MainForm.
    ''' </summary>
    Sub Окно20Окно20_FormClosingNado(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Окно20Окно20.FormClosing
        If DaOrNet(Окно20Окно20.Props.CancelClose) = True Then
            e.Cancel = True
        ElseIf UCase(Окно20Окно20.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
            Окно20Окно20.Hide()
            Application.Exit()
        Else
            e.Cancel = True
            Окно20Окно20.Hide()
        End If
    End Sub
    Sub Окно20Текст10_KeyPressNado(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Окно20Текст10.KeyPress
        e.Handled = TextBoxAllow(sender, e)
    End Sub
    Sub Окно30Окно30_DisposedEnd(sender As Object, e As System.EventArgs) Handles Окно30Окно30.Disposed
        If DaOrNet(Окно30Окно30.Props.MainForm) = True Then
            proj.isCLOSING = True
            Application.Exit()
        End If
    End Sub
    ''' <summary>
    ''' Same three-way closing rule, read from Окно30Окно30's Props.
    ''' </summary>
    Sub Окно30Окно30_FormClosingNado(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Окно30Окно30.FormClosing
        If DaOrNet(Окно30Окно30.Props.CancelClose) = True Then
            e.Cancel = True
        ElseIf UCase(Окно30Окно30.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
            Окно30Окно30.Hide()
            Application.Exit()
        Else
            e.Cancel = True
            Окно30Окно30.Hide()
        End If
    End Sub
    Sub Окно30Текст10_KeyPressNado(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Окно30Текст10.KeyPress
        e.Handled = TextBoxAllow(sender, e)
    End Sub

    Sub _Полезные_объекты0_Полезные_объекты0_DisposedEnd(sender As Object, e As System.EventArgs) Handles _Полезные_объекты0_Полезные_объекты0.Disposed
        If DaOrNet(_Полезные_объекты0_Полезные_объекты0.Props.MainForm) = True Then
            proj.isCLOSING = True
            Application.Exit()
        End If
    End Sub
    ''' <summary>
    ''' Same closing rule again; hiding this window keeps its instance alive for later use.
    ''' </summary>
    Sub _Полезные_объекты0_Полезные_объекты0_FormClosingNado(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles _Полезные_объекты0_Полезные_объекты0.FormClosing
        If DaOrNet(_Полезные_объекты0_Полезные_объекты0.Props.CancelClose) = True Then
            e.Cancel = True
        ElseIf UCase(_Полезные_объекты0_Полезные_объекты0.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
            _Полезные_объекты0_Полезные_объекты0.Hide()
            Application.Exit()
        Else
            e.Cancel = True
            _Полезные_объекты0_Полезные_объекты0.Hide()
        End If
    End Sub

    Sub Окно10КлиентСервер10_Countchanged(sender As System.Object, e As WinsockCollectionCountChangedEventArgs) Handles Окно10КлиентСервер10.CountChanged
        ' The flag is checked before the PropertysSobyt is built, so no event record is created
        ' for skipped events.
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim sob As PropertysSobyt = New PropertysSobyt(Окно10КлиентСервер10.MyObj, e, Nothing, "Изменилось число клиентов")
        ' The whole Items list of Большой список1 is replaced with Clientsnames on every count
        ' change, so the list always mirrors the current clients.
        RunProj.GetObjFromUniqName("Окно1.Большой список1").Props.Items = RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Clientsnames
        sob.Zavershit()
    End Sub
    Sub Окно10КлиентСервер10_Connectedtoserver(sender As System.Object, e As WinsockConnectedEventArgs) Handles Окно10КлиентСервер10.ConnectedToServer
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim sob As PropertysSobyt = New PropertysSobyt(Окно10КлиентСервер10.MyObj, e, Nothing, "Присоединились к серверу")
        RunProj.GetObjFromUniqName("Окно1.КнопкаПодключиться").Props.Text = "Отключиться"

        ' The message fields are joined with " ~~ ". For example, name "A" and stored value "m"
        ' give "~~Пол ~~ A ~~ m".
        RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Sendtoserver("~~Пол ~~ " & RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Nameinnetwork & " ~~ " & RunProj.GetObjFromUniqName("Окно1.ПамятьПол").Props.Value)
        ' In each handler here the colour is assigned before the text to ПамятьНаписать.
        RunProj.GetObjFromUniqName("Окно1.ПамятьЦвет").Props.Value = "черный"
        RunProj.GetObjFromUniqName("Окно1.ПамятьНаписать").Props.Value = "Подключились к серверу!"
        sob.Zavershit()
    End Sub
    Sub Окно10КлиентСервер10_Disconnected(sender As System.Object, e As System.EventArgs) Handles Окно10КлиентСервер10.Disconnected
        If RunProj.isINITIALIZATED Then Exit Sub
        'объявление свойства для записи в список событий
        Dim sob As PropertysSobyt = New PropertysSobyt(Окно10КлиентСервер10.MyObj, e, Nothing, "Отключение")
        ' The button caption flips back to "Подключиться", undoing the change made on connection.
        RunProj.GetObjFromUniqName("Окно1.КнопкаПодключиться").Props.Text = "Подключиться"
        RunProj.GetObjFromUniqName("Окно1.ПамятьЦвет").Props.Value = "черный"
        RunProj.GetObjFromUniqName("Окно1.ПамятьНаписать").Props.Value = "Отключились!"

        sob.Zavershit()
    End Sub
    Sub Окно10КлиентСервер10_Commandreceived(sender As System.Object, e As System.EventArgs) Handles Окно10КлиентСервер10.CommandReceived
        If RunProj.isINITIALIZATED Then Exit Sub
        'объявление свойства для записи в список событий
        Dim sob As PropertysSobyt = New PropertysSobyt(Окно10КлиентСервер10.MyObj, e, Nothing, "Пришла команда")

        ' The result of _Текст's Split on " ~~ " with argument 1 is compared case-insensitively
        ' with "~~ИнформацияОб"; only a match stores the info text.
        If returnBoolean(UCase(RunProj.GetObjFromUniqName("_Полезные объекты._Текст").Props.Split(RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Receivedcommand, " ~~ ", 1)) = UCase("~~ИнформацияОб")) Then
            ' Substring is applied to the full received command, not to the split part, with start
            ' 19 and length 9999.
            RunProj.GetObjFromUniqName("Окно1.Память").Props.Value = RunProj.GetObjFromUniqName("_Полезные объекты._Текст").Props.Substring(RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Receivedcommand, 19, 9999)
            RunProj.GetObjFromUniqName("Окно1.ПамятьЦвет").Props.Value = "индиго"
            ' The leading vbLf puts the info text on a line of its own; the rich text keeps line
            ' feeds alone, so the colouring finds the value in it.
            RunProj.GetObjFromUniqName("Окно1.ПамятьНаписать").Props.Value = vbLf & RunProj.GetObjFromUniqName("Окно1.Память").Props.Value
        End If
        ' This test is independent of the one above and compares the whole command, ignoring case;
        ' a match closes the client connection.
        If returnBoolean(UCase(RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Receivedcommand) = UCase("~~Отключиться!")) Then
            RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Closeclient()
        End If
        sob.Zavershit()
    End Sub
    Sub Окно10КлиентСервер10_Textreceived(sender As System.Object, e As System.EventArgs) Handles Окно10КлиентСервер10.TextReceived
        If RunProj.isINITIALIZATED Then Exit Sub
        'объявление свойства для записи в список событий
        Dim sob As PropertysSobyt = New PropertysSobyt(Окно10КлиентСервер10.MyObj, e, Nothing, "Пришел текст")

        ' Plain text is shown in red, files in green and info in indigo, so the colour set here
        ' tells the three kinds apart.
        RunProj.GetObjFromUniqName("Окно1.ПамятьЦвет").Props.Value = "красный"
        RunProj.GetObjFromUniqName("Окно1.ПамятьНаписать").Props.Value = RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Receivedtext
        sob.Zavershit()
    End Sub
    Sub Окно10КлиентСервер10_Filereceived(sender As System.Object, e As System.EventArgs) Handles Окно10КлиентСервер10.FileReceived
        If RunProj.isINITIALIZATED Then Exit Sub
        'объявление свойства для записи в список событий
        Dim sob As PropertysSobyt = New PropertysSobyt(Окно10КлиентСервер10.MyObj, e, Nothing, "Пришел файл")

        RunProj.GetObjFromUniqName("Окно1.ПамятьЦвет").Props.Value = "зеленый"
        ' Receivedfile is written as the display text, in the same way Receivedtext is for text
        ' messages.
        RunProj.GetObjFromUniqName("Окно1.ПамятьНаписать").Props.Value = RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Receivedfile
        sob.Zavershit()
    End Sub

End Module
