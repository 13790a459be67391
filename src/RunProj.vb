''' <summary>
''' The running project: every object of the windows under its unique name "Window.Object".
''' </summary>
Public Class RunProj
    ''' <summary>True while the start builds the windows, so the handlers return at once.</summary>
    Public Shared isINITIALIZATED As Boolean
    ''' <summary>Set once the main window is gone, so the other windows close instead of hiding.</summary>
    Public isCLOSING As Boolean
    ''' <summary>The events whose handlers are running, the newest last.</summary>
    Public Shared ReadOnly Sobytiya As New List(Of PropertysSobyt)
    Private Shared ReadOnly Objs As New Dictionary(Of String, Object)

    Public Shared Function GetObjFromUniqName(uniqName As String) As Object
        Return Objs(uniqName)
    End Function

    ''' <summary>
    ''' Registers obj under its unique name and hands it to CodeAlg's WithEvents field of that
    ''' name ("Окно1.Текст1" to Окно10Текст10), which joins the object to its handlers.
    ''' </summary>
    Public Shared Sub Reg(uniqName As String, obj As Object)
        Objs(uniqName) = obj
        obj.MyObj = uniqName
        Dim field = GetType(CodeAlg).GetProperty(uniqName.Replace(".", "0").Replace(" ", "_") & "0")
        If field IsNot Nothing Then field.SetValue(Nothing, obj)
    End Sub
End Class

''' <summary>
''' One event while its handler runs: the object's unique name, the event's name and its
''' parameters. Zavershit ends it.
''' </summary>
Public Class PropertysSobyt
    Public ReadOnly Obj As String, Name As String
    Private ReadOnly Paramy As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(obj As String, e As EventArgs, Optional params As Dictionary(Of String, String) = Nothing, Optional name As String = "")
        Me.Obj = obj
        Me.Name = name
        If params IsNot Nothing Then Paramy = New Dictionary(Of String, String)(params, StringComparer.OrdinalIgnoreCase)
        Dim key = TryCast(e, KeyEventArgs)
        If key IsNot Nothing Then Paramy(MyZnak & "НАЖАТАЯ КЛАВИША") = If(key.KeyCode = Keys.Enter, "Enter", key.KeyCode.ToString())
        RunProj.Sobytiya.Add(Me)
    End Sub

    ''' <summary>The parameter of that name, whatever its case; "" when the event has none.</summary>
    Public Function ParamyUp(name As String) As String
        Return If(Paramy.ContainsKey(name), Paramy(name), "")
    End Function

    Public Sub Zavershit()
        RunProj.Sobytiya.Remove(Me)
    End Sub
End Class

''' <summary>The helper functions that the window scripts call.</summary>
Public Module RunFunctions
    ''' <summary>Marks the parameters that PropertysSobyt fills in itself.</summary>
    Public Const MyZnak As String = "#"
    Public proj As RunProj

    ''' <summary>"Да" in any case is True; "Нет", an empty value and anything else are False.</summary>
    Public Function DaOrNet(value As String) As Boolean
        Return UCase(value) = "ДА"
    End Function

    Public Function returnBoolean(value As Object) As Boolean
        If TypeOf value Is Boolean Then Return value
        Return DaOrNet(value)
    End Function

    ''' <summary>The program speaks Russian only, so every word is already in its language.</summary>
    Public Function trans(word As String, ParamArray flags() As Boolean) As String
        Return word
    End Function

    ''' <summary>True, so the key is swallowed, when the box has allowed characters and this is not one.</summary>
    Public Function TextBoxAllow(sender As runT, e As KeyPressEventArgs) As Boolean
        Return Not Char.IsControl(e.KeyChar) AndAlso sender.Allowedchars <> "" AndAlso Not sender.Allowedchars.Contains(e.KeyChar)
    End Function
End Module
