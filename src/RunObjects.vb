' The objects of the windows. Props is the object itself, so the scripts reach its properties
' late-bound; MyObj is its unique name, which PropertysSobyt records.

''' <summary>A window. MainForm "Да" ends the program when it closes; CancelClose "Да" keeps it open.</summary>
Public Class runF
    Inherits Form
    Public MyObj As String, MainForm As String = "Нет", CancelClose As String = "Нет"
    Public ReadOnly Property Props As Object = Me
    Private InClosing As Boolean

    ''' <summary>
    ''' Mono's Application.Exit raises FormClosing again on the window whose FormClosing called it;
    ''' that second one is passed over, as it is under .NET.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If InClosing Then Return
        InClosing = True
        Try
            MyBase.OnFormClosing(e)
        Finally
            InClosing = False
        End Try
    End Sub
End Class

Public Class runB
    Inherits Button
    Public MyObj As String
    Public ReadOnly Property Props As Object = Me
End Class

''' <summary>A text box; where Allowedchars is set, it takes only those characters.</summary>
Public Class runT
    Inherits TextBox
    Public MyObj As String, Allowedchars As String
    Public ReadOnly Property Props As Object = Me
End Class

Public Class runMMs
    Inherits ToolStripMenuItem
    Public MyObj As String
    Public ReadOnly Property Props As Object = Me
End Class

''' <summary>An option button whose Checked is "Да" or "Нет".</summary>
Public Class runRB
    Inherits RadioButton
    Public MyObj As String
    Public ReadOnly Property Props As Object = Me

    Public Shadows Property Checked As String
        Get
            Return If(MyBase.Checked, "Да", "Нет")
        End Get
        Set(value As String)
            MyBase.Checked = DaOrNet(value)
        End Set
    End Property
End Class

''' <summary>The chat log. Links in it open when InternetLink is "Да".</summary>
Public Class runRT
    Inherits RichTextBox
    Public MyObj As String, InternetLink As String = "Да"
    Public ReadOnly Property Props As Object = Me
    Private Shared ReadOnly Colours As New Dictionary(Of String, Color)(StringComparer.OrdinalIgnoreCase) From {
        {"черный", Color.Black}, {"синий", Color.Blue}, {"красный", Color.Red}, {"зеленый", Color.Green}, {"индиго", Color.Indigo}}

    ''' <summary>A colour by its Russian name, or by its parts as "R;G;B;".</summary>
    Public Shadows WriteOnly Property Selectioncolor As String
        Set(value As String)
            Dim parts = value.Split(";"c)
            MyBase.SelectionColor = If(parts.Length > 2, Color.FromArgb(parts(0), parts(1), parts(2)), Colours(value))
        End Set
    End Property

    ''' <summary>Opens the link with the system's handler; under Mono on Linux that is xdg-open.</summary>
    Public Sub GoInternetLink(link As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", """" & link & """") Else Process.Start(link)
    End Sub
End Class

''' <summary>A memory: ChangedValue follows every assignment, also of the same value again.</summary>
Public Class runM
    Public MyObj As String
    Public ReadOnly Property Props As Object = Me
    Public Event ChangedValue(sender As Object, e As EventArgs)
    Private Stored As String = ""

    Public Property Value As String
        Get
            Return Stored
        End Get
        Set(value As String)
            Stored = value
            RaiseEvent ChangedValue(Me, EventArgs.Empty)
        End Set
    End Property
End Class

''' <summary>A multi-select list whose items are set, and whose selection is read, as names joined with ",".</summary>
Public Class runL
    Inherits ListBox
    Public MyObj As String
    Public ReadOnly Property Props As Object = Me

    Public Shadows WriteOnly Property Items As String
        Set(value As String)
            MyBase.Items.Clear()
            MyBase.Items.AddRange(value.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))
        End Set
    End Property

    Public Shadows ReadOnly Property Selecteditems As String
        Get
            Return String.Join(",", MyBase.SelectedItems.Cast(Of String))
        End Get
    End Property

    Public Sub SelectAll()
        For i = 0 To MyBase.Items.Count - 1
            SetSelected(i, True)
        Next
    End Sub
End Class

''' <summary>An open-file dialog; Wascancel is "Да" when it was closed without a file.</summary>
Public Class runOD
    Public MyObj As String, Wascancel As String = "Нет"
    Public ReadOnly Property Props As Object = Me
    Private ReadOnly Dialog As New OpenFileDialog

    Public Sub Showdialog()
        Wascancel = If(Dialog.ShowDialog() = DialogResult.OK, "Нет", "Да")
    End Sub

    ''' <summary>The file chosen; set before Showdialog, the name the dialog offers.</summary>
    Public Property Filename As String
        Get
            Return Dialog.FileName
        End Get
        Set(value As String)
            Dialog.FileName = value
        End Set
    End Property
End Class

''' <summary>"_Полезные объекты._Текст": text functions; positions count from 1 unless said.</summary>
Public Class runText
    Public MyObj As String
    Public ReadOnly Property Props As Object = Me

    ''' <summary>The n-th field of text between separators; "" past the last.</summary>
    Public Function Split(text As String, separator As String, n As Integer) As String
        Dim fields = Strings.Split(text, separator)
        Return If(n >= 1 AndAlso n <= fields.Length, fields(n - 1), "")
    End Function

    Public Function Substring(text As String, start As Integer, length As Integer) As String
        Return Mid(text, start, length)
    End Function

    Public Function Charslength(text As String) As Integer
        Return Len(text)
    End Function

    ''' <summary>Where find first stands at or after start; 0 when it is absent.</summary>
    Public Function Indexofignorecase(text As String, find As String, start As Integer) As Integer
        Return InStr(start, text, find, CompareMethod.Text)
    End Function

    ''' <summary>The index from 0 of the last find that begins at or before start; -1 when there is none.</summary>
    Public Function Lastindexofignorecase(text As String, find As String, start As Integer) As Integer
        Return text.LastIndexOf(find, Math.Min(start + find.Length - 1, text.Length - 1), StringComparison.OrdinalIgnoreCase)
    End Function
End Class

''' <summary>"_Полезные объекты._Дата": the clock.</summary>
Public Class runDate
    Public MyObj As String
    Public ReadOnly Property Props As Object = Me

    Public ReadOnly Property Now As Date
        Get
            Return Date.Now
        End Get
    End Property

    Public Function Time(moment As Date) As String
        Return Format(moment, "HH:mm:ss")
    End Function
End Class
