''' <summary>
''' Holds three parallel arrays: split strings, texts and indexes. Each constructor fills a
''' different subset; any array a constructor does not assign stays Nothing.
''' </summary>
Public Structure MySplitStruct
    Public splity() As String
    Public texty() As String
    Public indexy() As Integer

    Public Sub New(ByVal splits() As String, ByVal texts() As String)
        splity = splits
        texty = texts
    End Sub

    Public Sub New(ByVal nennuzhnaya_peremennaya As Boolean, ByVal ParamArray texts() As String)
        texty = texts
        ReDim indexy(0)
        indexy(0) = 0
    End Sub

    Public Sub New(ByVal splits() As String, ByVal texts() As String, ByVal indexs() As Integer)
        splity = splits
        texty = texts
        indexy = indexs
    End Sub

    Public Sub New(ByVal texts As String)
        ReDim splity(0)
        ' Integer 0 is stored into a String element, which becomes "0" by implicit conversion.
        splity(0) = 0
        ReDim texty(0)
        texty(0) = texts
        ReDim indexy(0)
        indexy(0) = 0
    End Sub


End Structure
