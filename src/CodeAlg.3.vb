' Event handlers for buttons, a menu item and window visibility changes. Each handler does nothing
' while RunProj.isINITIALIZATED is true. Otherwise it creates a PropertysSobyt for the event, does
' its steps, and calls Zavershit on that object at the end. Controls are looked up at run time by
' "window.object" names through RunProj.GetObjFromUniqName, and handlers share state only through
' those objects. For example, the Окно2 OK button writes Окно1.ПамятьПол, and the Окно2 visibility
' handler reads it back. Numbered labels joined by GoTo form the if/else branches.
Partial Module CodeAlg
    Public WithEvents Окно10КнопкаНастройки0 As runB
    Sub Окно10КнопкаНастройки0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно10КнопкаНастройки0.Click
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim sob = New PropertysSobyt(Окно10КнопкаНастройки0.MyObj, e, Nothing, "Клик")
L1:
        RunProj.GetObjFromUniqName("Окно2.Окно2").Props.Show()
L10:
        ' Every path through each handler reaches a Zavershit call, because each GoTo target in a
        ' handler falls through to its final label.
        sob.Zavershit()
    End Sub
    Public WithEvents Окно10КнопкаЛоги0 As runB
    Sub Окно10КнопкаЛоги0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно10КнопкаЛоги0.Click
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim sob = New PropertysSobyt(Окно10КнопкаЛоги0.MyObj, e, Nothing, "Клик")
L1:
        RunProj.GetObjFromUniqName("Окно3.Окно3").Props.Show()
L10:
        sob.Zavershit()
    End Sub
    Public WithEvents Окно10ПунктИнформация0 As runMMs
    Sub Окно10ПунктИнформация0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно10ПунктИнформация0.Click
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim sob = New PropertysSobyt(Окно10ПунктИнформация0.MyObj, e, Nothing, "Клик")
L1:
        ' The request is built from "~~"-separated parts. With selected item "Ann" and own name
        ' "Bob", it is "~~ДайИнформациюОб ~~ Ann ~~ Bob".
        RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Sendtoserver("~~ДайИнформациюОб ~~ " & RunProj.GetObjFromUniqName("Окно1.Большой список1").Props.Selecteditem & " ~~ " & RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Nameinnetwork)
L10:
        sob.Zavershit()
    End Sub
    Public WithEvents Окно10КнопкаФайл0 As runB
    Sub Окно10КнопкаФайл0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно10КнопкаФайл0.Click
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim sob = New PropertysSobyt(Окно10КнопкаФайл0.MyObj, e, Nothing, "Клик")
L1:
        ' The path in ТекстФайл goes to the items selected in the list. The two lines below run
        ' after the send and store values in the memory objects.
        RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Sendfiletoclient(RunProj.GetObjFromUniqName("Окно1.Большой список1").Props.Selecteditems, RunProj.GetObjFromUniqName("Окно1.ТекстФайл").Props.Text)
L9:
        RunProj.GetObjFromUniqName("Окно1.ПамятьЦвет").Props.Value = ("0;60;60;")
L12:
        ' Joins own network name and the file text with ": ". For example, "Bob" and "a.txt" give
        ' "Bob: a.txt".
        RunProj.GetObjFromUniqName("Окно1.ПамятьНаписать").Props.Value = RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Nameinnetwork & ": " & RunProj.GetObjFromUniqName("Окно1.ТекстФайл").Props.Text
L13:
        sob.Zavershit()
    End Sub
    Public WithEvents Окно10КнопкаОбзор0 As runB
    Sub Окно10КнопкаОбзор0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно10КнопкаОбзор0.Click
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim sob = New PropertysSobyt(Окно10КнопкаОбзор0.MyObj, e, Nothing, "Клик")
L4:
        RunProj.GetObjFromUniqName("Окно1.Окно открытия1").Props.Showdialog()
L9:
        ' UCase on both sides makes the test case-insensitive. Only a Wascancel of "Нет" copies
        ' Filename into ТекстФайл; any other value skips to the end.
        If returnBoolean((UCase(RunProj.GetObjFromUniqName("Окно1.Окно открытия1").Props.Wascancel) = UCase("Нет"))) = True Then GoTo L10
        GoTo L13
L10:
        RunProj.GetObjFromUniqName("Окно1.ТекстФайл").Props.Text = RunProj.GetObjFromUniqName("Окно1.Окно открытия1").Props.Filename
L11:
L13:
        sob.Zavershit()
    End Sub
    Sub Окно20Окно20_Visiblechanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно20Окно20.VisibleChanged
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim sob = New PropertysSobyt(Окно20Окно20.MyObj, e, Nothing, "Изменилась видимость")
L1:
        RunProj.GetObjFromUniqName("Окно2.Текст1").Props.Text = RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Nameinnetwork
L4:
        ' Only "М", in either case, checks ТочкаМуж. Any other stored value, including an empty
        ' one, checks ТочкаЖен.
        If returnBoolean((UCase(RunProj.GetObjFromUniqName("Окно1.ПамятьПол").Props.Value) = UCase("М"))) = True Then GoTo L5
        GoTo L7
L5:
        RunProj.GetObjFromUniqName("Окно2.ТочкаМуж").Props.Checked = "Да"
L6:
        GoTo L9
L7:
        RunProj.GetObjFromUniqName("Окно2.ТочкаЖен").Props.Checked = "Да"
L8:
L9:
        sob.Zavershit()
    End Sub
    Public WithEvents Окно20КнопкаОк0 As runB
    Sub Окно20КнопкаОк0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно20КнопкаОк0.Click
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim sob = New PropertysSobyt(Окно20КнопкаОк0.MyObj, e, Nothing, "Клик")
L1:
        ' If ТочкаМуж is not checked, "Ж" is stored.
        If returnBoolean(RunProj.GetObjFromUniqName("Окно2.ТочкаМуж").Props.Checked) = True Then GoTo L2
        GoTo L4
L2:
        RunProj.GetObjFromUniqName("Окно1.ПамятьПол").Props.Value = ("М")
L3:
        GoTo L6
L4:
        RunProj.GetObjFromUniqName("Окно1.ПамятьПол").Props.Value = ("Ж")
L5:
L6:
        ' This runs before the rename further down, so the message carries the name in use before
        ' this click.
        RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Sendtoserver("~~Пол ~~ " & RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Nameinnetwork & " ~~ " & RunProj.GetObjFromUniqName("Окно1.ПамятьПол").Props.Value)
L8:
        ' An empty Текст1 skips the rename and goes straight to hiding the window.
        If returnBoolean(RunProj.GetObjFromUniqName("Окно2.Текст1").Props.Text <> "") = True Then GoTo L9
        GoTo L11
L9:
        ' The commas around both stop a name matching as the start or the tail of a longer one:
        ' ",Ann," and ",nna," are not found in ",Anna,Bob,".
        If returnBoolean(UCase(RunProj.GetObjFromUniqName("_Полезные объекты._Текст").Props.Indexofignorecase("," & RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Clientsnames & ",", "," & RunProj.GetObjFromUniqName("Окно2.Текст1").Props.Text & ",", 1)) = UCase(0)) = True Then GoTo L10
        GoTo L11
L10:
        RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Nameinnetwork = RunProj.GetObjFromUniqName("Окно2.Текст1").Props.Text
L11:
        RunProj.GetObjFromUniqName("Окно2.Окно2").Props.Hide()
L13:
        sob.Zavershit()
    End Sub
    Sub Окно30Окно30_Visiblechanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Окно30Окно30.VisibleChanged
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim sob = New PropertysSobyt(Окно30Окно30.MyObj, e, Nothing, "Изменилась видимость")
L1:
        RunProj.GetObjFromUniqName("Окно3.Текст1").Props.Text = RunProj.GetObjFromUniqName("Окно1.КлиентСервер1").Props.Textboxlog
L4:
        ' The selection start is set to Charslength's value for the log text just assigned, so it
        ' is computed after the log is copied.
        RunProj.GetObjFromUniqName("Окно3.Текст1").Props.Selectionstart = RunProj.GetObjFromUniqName("_Полезные объекты._Текст").Props.Charslength(RunProj.GetObjFromUniqName("Окно3.Текст1").Props.Text)
L6:
        sob.Zavershit()
    End Sub
End Module
