' The one short example host: a form with the wcWarrant control docked, set up from App.config. It
' forwards Space and Esc to the control, passes each line of standard input to DataIn, and writes
' each event the control raises to standard output.
Public Class frmExample
    Inherits Form

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to its events. It is created by the
    ''' field initializer, so it exists before the constructor body adds it to Controls.
    ''' </summary>
    Private WithEvents oWarrant As New prjWarrantMultiPage.wcWarrant

    Public Shared Sub Main()
        Application.Run(New frmExample)
    End Sub

    Public Sub New()
        Text = "wcWarrant example"
        Size = New Size(1000, 760)
        ' With KeyPreview on, the form's KeyDown sees keys before the focused child, so Space and
        ' Esc reach the control's handlers even while its combo box has focus.
        KeyPreview = True
        oWarrant.Dock = DockStyle.Fill
        Controls.Add(oWarrant)
    End Sub

    Private Sub frmExample_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' A missing key reads as Nothing, so the Split calls below need Symbols and SymbolList to
        ' be present.
        Dim oSettings As Specialized.NameValueCollection = ConfigurationManager.AppSettings
        oWarrant.URL = oSettings("ServiceUrl")
        oWarrant.Keyauth = oSettings("Keyauth")
        oWarrant.Combobox.AutoCompleteCustomSource.AddRange(oSettings("Symbols").Split(";"c))
        oWarrant.CurrentDate = Date.Today.ToString("yyyy-MM-dd")
        ' The page count is the number of semicolon-separated entries, so "A;B;C" gives 3, and it
        ' is passed before LoadSymbolList runs.
        oWarrant.InnitialPages(1, oSettings("SymbolList").Split(";"c).Length)
        oWarrant.LoadSymbolList(oSettings("SymbolList"), oSettings("Trading"), oSettings("Dividend"), oSettings("RiskFreeRate"), 0)
        oWarrant.LoadControl()
        ' The reader starts only after LoadControl, so no feed line is posted before setup ends.
        ' IsBackground keeps a thread blocked in ReadLine from holding the process open after the
        ' form closes.
        Dim oReader As New Threading.Thread(AddressOf ReadFeed)
        oReader.IsBackground = True
        oReader.Start()
    End Sub

    ' Each line of standard input is one feed line, handed to the control on the UI thread.
    Private Sub ReadFeed()
        ' ReadLine returns Nothing at the end of standard input, which ends the loop and the
        ' thread.
        Dim strLine As String = Console.ReadLine()
        Do While strLine IsNot Nothing
            ' Each pass gets its own copy, so each posted lambda keeps its own line rather than a
            ' variable that the next ReadLine overwrites.
            Dim strFeed As String = strLine
            ' BeginInvoke queues the call on the UI thread without waiting, and lines are
            ' delivered in the order they were read.
            BeginInvoke(New Action(Sub() oWarrant.DataIn(strFeed)))
            strLine = Console.ReadLine()
        Loop
    End Sub

    Private Sub frmExample_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Space Then
            oWarrant.OnSpaceBar()
            ' Suppressing the key press keeps the Space from also reaching the focused control as
            ' typed input. Esc is not suppressed.
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Escape Then
            oWarrant.OnEsc()
        End If
    End Sub

    Private Sub Report(ByVal ParamArray arrText() As Object)
        ' String.Join calls ToString on each argument, so numbers and Booleans print in the
        ' current culture's form.
        Console.WriteLine(String.Join(" ", arrText))
    End Sub

    Private Sub oWarrant_Activated() Handles oWarrant.Activated
        Report("Activated")
    End Sub
    Private Sub oWarrant_Drag(ByVal Symbol As String, ByVal Color As Color) Handles oWarrant.Drag
        Report("Drag", Symbol, Color.Name)
    End Sub
    Private Sub oWarrant_DoubleClickColumn(ByVal Symbol As String, ByVal Row As Integer, ByVal Col As Integer) Handles oWarrant.DoubleClickColumn
        Report("DoubleClickColumn", Symbol, Row, Col)
    End Sub
    Private Sub oWarrant_ItemChanged(ByVal Page As Integer, ByVal Col As Single, ByVal Name As String, ByVal Value As String) Handles oWarrant.ItemChanged
        Report("ItemChanged", Page, Col, Name, Value)
    End Sub
    Private Sub oWarrant_SendErrorMsg(ByVal SubName As String, ByVal ErrorMsg As String) Handles oWarrant.SendErrorMsg
        Report("SendErrorMsg", SubName, ErrorMsg)
    End Sub
    Private Sub oWarrant_StartGetWS(ByVal Symbol As String, ByVal TypeSymbol As String) Handles oWarrant.StartGetWS
        Report("StartGetWS", Symbol, TypeSymbol)
    End Sub
    Private Sub oWarrant_LoadComplete(ByVal Symbol As String, ByVal TypeSymbol As String) Handles oWarrant.LoadComplete
        Report("LoadComplete", Symbol, TypeSymbol)
    End Sub
    Private Sub oWarrant_OpenWith(ByVal Symbol As String) Handles oWarrant.OpenWith
        Report("OpenWith", Symbol)
    End Sub
    Private Sub oWarrant_MouseOverColumn(ByVal strColumn As String) Handles oWarrant.MouseOverColumn
        Report("MouseOverColumn", strColumn)
    End Sub
    Private Sub oWarrant_MouseLeaveColumn(ByVal bTooltipActive As Boolean) Handles oWarrant.MouseLeaveColumn
        Report("MouseLeaveColumn", bTooltipActive)
    End Sub
End Class
