<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program started through its own Sub Main on a thread of its own, as the start runs it,
''' and the chat server stand-in, started when a test first asks for its port.
''' </summary>
Public Class Started
    Implements IDisposable
    Public ReadOnly App As New Thread(AddressOf Program.Main)
    Public Server As Process
    Private ServerPort As String

    Public Sub New()
        Dim old = Окно10Окно10
        App.SetApartmentState(ApartmentState.STA)
        App.Start()
        Dim deadline = Date.Now.AddSeconds(30)
        Do Until Окно10Окно10 IsNot old AndAlso Окно10Окно10.IsHandleCreated AndAlso Not RunProj.isINITIALIZATED
            Assert.True(Date.Now < deadline, "Окно1 did not show")
            Thread.Sleep(50)
        Loop
    End Sub

    Public Function Port() As String
        If Server Is Nothing Then
            Server = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ChatServer.exe") & """ 0") With {
                .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
            ServerPort = Server.StandardOutput.ReadLine().Split(" "c).Last()
        End If
        Return ServerPort
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If App.IsAlive Then Ui(Sub() Окно10Окно10.Close())
        App.Join(10000)
        If Server IsNot Nothing Then Server.Kill()
    End Sub
End Class

Module Steps
    Function Obj(uniqName As String) As Object
        Return RunProj.GetObjFromUniqName(uniqName)
    End Function

    ''' <summary>Runs the step on the windows' thread.</summary>
    Sub Ui(stepOnUi As Action)
        Окно10Окно10.Invoke(stepOnUi)
    End Sub

    Function Read(value As Func(Of Object)) As Object
        Return Окно10Окно10.Invoke(value)
    End Function

    Sub Until(condition As Func(Of Object), what As String)
        Dim deadline = Date.Now.AddSeconds(15)
        Do Until Read(condition)
            Assert.True(Date.Now < deadline, "timed out waiting for " & what)
            Thread.Sleep(50)
        Loop
    End Sub

    Function ChatLog() As String
        Return Read(Function() Obj("Окно1.Текстовый документ1").Text)
    End Function

    ''' <summary>The colour of the chat log's character at index.</summary>
    Function ColourAt(index As Integer) As Integer
        Return Read(Function()
                        Dim log As RichTextBox = Obj("Окно1.Текстовый документ1")
                        log.Select(index, 1)
                        Return log.SelectionColor.ToArgb()
                    End Function)
    End Function
End Module
