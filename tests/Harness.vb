' Test helpers: the stand-in data service on a free loopback port, a form that hosts the control as
' a host does, and user input delivered through the controls' own event methods.
<SetUpFixture>
Public Class ServiceFixture
    ''' <summary>
    ''' Base address of the service, set once by StartService before any test runs; each new Host
    ''' copies it into its control, and tests that point a control elsewhere restore it from here.
    ''' </summary>
    Public Shared Url As String
    ''' <summary>
    ''' Holds every line the service prints on standard output. Lines are appended from the
    ''' process's output thread, so every read and write locks the list; tests read the last line to
    ''' see the request the service logged most recently.
    ''' </summary>
    Public Shared ReadOnly Lines As New List(Of String)
    Private Shared oServer As Process

    ''' <summary>
    ''' Binding to port 0 makes the system pick an unused loopback port. The listener is stopped at
    ''' once, so the port is free for the service, or, in the tests that call this directly, left
    ''' with nothing listening so a request to it fails.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim oProbe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oProbe.Start()
        FreePort = CType(oProbe.LocalEndpoint, Net.IPEndPoint).Port
        oProbe.Stop()
    End Function

    <OneTimeSetUp>
    Public Sub StartService()
        Url = "http://127.0.0.1:" & FreePort() & "/"
        Dim strDir As String = TestContext.CurrentContext.TestDirectory
        ' The executable is found four folders above the test directory, under the stub's bin
        ' folder, in the folder named like the test directory's parent, so the service is taken
        ' from the same-named build folder as the tests.
        Dim strExe As String = IO.Path.GetFullPath(IO.Path.Combine(strDir, "..", "..", "..", "..", "stubs", "WarrantService", "bin",
                                                                   IO.Path.GetFileName(IO.Path.GetDirectoryName(strDir)), "net48", "WarrantService.exe"))
        ' The service runs under mono with the quoted path and the URL as its arguments;
        ' UseShellExecute must be False for standard output to be redirected.
        oServer = New Process With {.StartInfo = New ProcessStartInfo("mono", """" & strExe & """ " & Url) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}}
        AddHandler oServer.OutputDataReceived, Sub(s, e)
                                                   ' A Nothing line marks the end of the stream and is
                                                   ' skipped, so the list holds only real output.
                                                   If e.Data Is Nothing Then Exit Sub
                                                   SyncLock Lines
                                                       Lines.Add(e.Data)
                                                   End SyncLock
                                               End Sub
        oServer.Start()
        ' Asynchronous reading can only begin after Start; from here on the handler above fills
        ' Lines.
        oServer.BeginOutputReadLine()
        ' Waits up to the 15 seconds allowed by WaitFor for the last printed line to start with
        ' "Listening"; a timeout fails the one-time setup, and with it every test.
        Host.WaitFor(Function() LastLine().StartsWith("Listening"), "the data service to start")
    End Sub

    Public Shared Function LastLine() As String
        SyncLock Lines
            ' Returns "" when nothing has been printed yet, so the StartsWith check in
            ' StartService is safe before the first line.
            Return If(Lines.Count = 0, "", Lines(Lines.Count - 1))
        End SyncLock
    End Function

    <OneTimeTearDown>
    Public Sub StopService()
        ' Kills the service only if it was created and is still running.
        If oServer IsNot Nothing AndAlso Not oServer.HasExited Then oServer.Kill()
    End Sub
End Class

' Each test gets a new form and control, and closes them after.
Public MustInherit Class HostFixture
    ''' <summary>
    ''' The Host for the current test; a new one is built before each test.
    ''' </summary>
    Protected H As Host

    <SetUp>
    Public Sub Create()
        ' Uses the defaults of 2 pages with 4 slots each, which the tests rely on as grid columns
        ' 2 to 5.
        H = New Host()
    End Sub

    <TearDown>
    Public Sub Close()
        ' Disposes the form and turns booBudistDate off after each test.
        H.Dispose()
    End Sub
End Class

Public Class Host
    Implements IDisposable

    ''' <summary>
    ''' Added to the symbol box's autocomplete list when each Host is built.
    ''' </summary>
    Public Shared ReadOnly Symbols() As String = {"ALPHA-W1", "ALPHA-W2", "BETA-C1", "BETA-P1", "S50-C1"}
    Public ReadOnly Form As New Form
    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below record every event the control raises.
    ''' </summary>
    Public WithEvents Ctl As New wcWarrant
    ''' <summary>
    ''' Each raised event as one "|"-joined string of its name and arguments, such as
    ''' "LoadComplete|BETA-P1|SET"; tests match these strings exactly or by prefix.
    ''' </summary>
    Public ReadOnly Events As New List(Of String)

    Public Sub New(Optional ByVal nPages As Integer = 2, Optional ByVal nColumns As Integer = 4)
        ' Installs a Windows Forms synchronization context on the test thread if none is present,
        ' so that work posted to it runs during the message pumping in Pump and WaitFor.
        If Not TypeOf Threading.SynchronizationContext.Current Is WindowsFormsSynchronizationContext Then
            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        End If
        Form.Size = New Size(1000, 760)
        Ctl.Dock = DockStyle.Fill
        Form.Controls.Add(Ctl)
        ' Every request in a test goes to the service at Url unless the test changes URL itself.
        Ctl.URL = ServiceFixture.Url
        Ctl.Keyauth = "TEST-KEY"
        Ctl.Combobox.AutoCompleteCustomSource.AddRange(Symbols)
        ' Both dates are the same day; the period and prices the tests expect are worked from this
        ' date.
        Ctl.CurrentDate = "2026-12-15"
        Ctl.DateNow = "2026-12-15"
        Ctl.InnitialPages(nPages, nColumns)
        ' The form is shown and pumped once so the control is laid out before tests read cell
        ' positions.
        Form.Show()
        Application.DoEvents()
    End Sub

    ' LoadSymbolList, then LoadControl on the first call, then waits for the page's reply.
    Public Sub Load(ByVal strSymbols As String, Optional ByVal nPage As Integer = 0)
        ' One slot per ";"-separated part: "ALPHA-W1;;;" gives 4 slots, so every slot gets 253
        ' trading days and a rate of 2.5, and the dividend list is 3 semicolons, an empty value
        ' per slot.
        Dim nCount As Integer = strSymbols.Split(";"c).Length
        Dim strTrading As String = String.Join(";", Enumerable.Repeat("253", nCount))
        Dim strRate As String = String.Join(";", Enumerable.Repeat("2.5", nCount))
        Dim strDividend As String = New String(";"c, nCount - 1)
        ' Cleared so that WaitEvent, ItemChanged and the test's assertions see only what this load
        ' raises.
        Events.Clear()
        Ctl.LoadSymbolList(strSymbols, strTrading, strDividend, strRate, nPage)
        Ctl.LoadControl()
        ' A load started this way ends with LoadComplete carrying an empty symbol and type.
        WaitEvent("LoadComplete||")
    End Sub

    Public Function Cell(ByVal nRow As Integer, ByVal nCol As Integer) As String
        Return Ctl.gridlist.TextMatrix(nRow, nCol)
    End Function

    Public Sub WaitEvent(ByVal strEvent As String)
        ' Matches the whole recorded string, not a prefix.
        WaitFor(Function() Events.Contains(strEvent), strEvent)
    End Sub

    Public Shared Sub WaitFor(ByVal fnDone As Func(Of Boolean), ByVal strWhat As String)
        ' Allows 15 seconds; Assert.Fail throws, ending the test with the name of what it was
        ' waiting for.
        Dim dtEnd As Date = Now.AddSeconds(15)
        Do Until fnDone()
            If Now > dtEnd Then Assert.Fail("Timed out waiting for " & strWhat)
            Pump(20)
        Loop
    End Sub

    Public Shared Sub Pump(ByVal nMilliseconds As Integer)
        ' Messages are handled both before and after the sleep, so anything queued during the
        ' sleep is processed before the condition is checked again.
        Application.DoEvents()
        Threading.Thread.Sleep(nMilliseconds)
        Application.DoEvents()
    End Sub

    Public Function Child(ByVal strName As String) As Control
        ' Looks only in the control's direct children by name and gives Nothing when no child has
        ' that name.
        Return Ctl.Controls(strName)
    End Function

    ' Calls a control's protected On... method, as the window system does for real input.
    Public Shared Sub Fire(ByVal oControl As Control, ByVal strMethod As String, ByVal oArgs As EventArgs)
        Dim oType As Type = oControl.GetType()
        Do
            ' DeclaredOnly searches one type at a time, so the most derived override is found
            ' first; if no type declares the method, oType ends as Nothing and GetMethod throws a
            ' NullReferenceException.
            Dim oMethod As Reflection.MethodInfo = oType.GetMethod(strMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
            If oMethod IsNot Nothing Then
                ' An exception thrown by the invoked method arrives wrapped in a
                ' TargetInvocationException.
                oMethod.Invoke(oControl, New Object() {oArgs})
                Exit Sub
            End If
            oType = oType.BaseType
        Loop
    End Sub

    Public Function CellCentre(ByVal nRow As Integer, ByVal nCol As Integer) As Point
        ' The point is at the horizontal centre of the cell but only 5 pixels below its top edge,
        ' not at its vertical centre.
        Return New Point(Ctl.gridlist.GetCellLeft(nRow, nCol) + Ctl.gridlist.ColumnWidth(nCol) \ 2, Ctl.gridlist.GetCellTop(nRow, nCol) + 5)
    End Function

    Public Sub Mouse(ByVal strMethod As String, ByVal nRow As Integer, ByVal nCol As Integer, Optional ByVal nClicks As Integer = 1)
        Dim oPoint As Point = CellCentre(nRow, nCol)
        ' Mouse input goes to the control's PictureBox, not to the grid, always with the left
        ' button; nClicks is 2 for a double click.
        Fire(Ctl.PictureBox, strMethod, New MouseEventArgs(MouseButtons.Left, nClicks, oPoint.X, oPoint.Y, 0))
    End Sub

    Public Sub Click(ByVal nRow As Integer, ByVal nCol As Integer)
        Mouse("OnMouseDown", nRow, nCol)
        Mouse("OnMouseUp", nRow, nCol)
    End Sub

    ' Types text into an editor box and presses Enter the way that box takes it.
    Public Sub Enter(ByVal oBox As Control, ByVal strText As String)
        ' The text is set directly, so only the Enter key event reaches the box: a TextBox gets a
        ' carriage-return KeyPress, and any other box gets a KeyDown of Keys.Enter.
        oBox.Text = strText
        If TypeOf oBox Is TextBox Then
            Fire(oBox, "OnKeyPress", New KeyPressEventArgs(ControlChars.Cr))
        Else
            Fire(oBox, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        End If
    End Sub

    Public Function ItemChanged(ByVal nPage As Integer, ByVal nSlot As Integer, ByVal strName As String) As String
        ' Returns the latest value raised for that page, slot and name:
        ' "ItemChanged|0|1|SymbolList|BETA-P1" gives "BETA-P1". It returns Nothing when no such
        ' event was raised and "" when one was raised with an empty value.
        Dim strKey As String = "ItemChanged|" & nPage & "|" & nSlot & "|" & strName & "|"
        Dim strFound As String = Events.LastOrDefault(Function(x) x.StartsWith(strKey))
        Return If(strFound Is Nothing, Nothing, strFound.Substring(strKey.Length))
    End Function

    Private Sub Record(ByVal ParamArray arr() As Object)
        ' Each argument becomes its ToString, so a Single slot of 1 is written "1" and matches the
        ' integer key built in ItemChanged.
        Events.Add(String.Join("|", arr))
    End Sub

    Private Sub Ctl_Activated() Handles Ctl.Activated
        Record("Activated")
    End Sub
    Private Sub Ctl_Drag(ByVal Symbol As String, ByVal Color As Color) Handles Ctl.Drag
        ' The colour is recorded by its Name, for example "Green".
        Record("Drag", Symbol, Color.Name)
    End Sub
    Private Sub Ctl_DoubleClickColumn(ByVal Symbol As String, ByVal Row As Integer, ByVal Col As Integer) Handles Ctl.DoubleClickColumn
        Record("DoubleClickColumn", Symbol, Row, Col)
    End Sub
    Private Sub Ctl_ItemChanged(ByVal Page As Integer, ByVal Col As Single, ByVal Name As String, ByVal Value As String) Handles Ctl.ItemChanged
        Record("ItemChanged", Page, Col, Name, Value)
    End Sub
    Private Sub Ctl_SendErrorMsg(ByVal SubName As String, ByVal ErrorMsg As String) Handles Ctl.SendErrorMsg
        Record("SendErrorMsg", SubName, ErrorMsg)
    End Sub
    Private Sub Ctl_StartGetWS(ByVal Symbol As String, ByVal TypeSymbol As String) Handles Ctl.StartGetWS
        Record("StartGetWS", Symbol, TypeSymbol)
    End Sub
    Private Sub Ctl_LoadComplete(ByVal Symbol As String, ByVal TypeSymbol As String) Handles Ctl.LoadComplete
        Record("LoadComplete", Symbol, TypeSymbol)
    End Sub
    Private Sub Ctl_OpenWith(ByVal Symbol As String) Handles Ctl.OpenWith
        Record("OpenWith", Symbol)
    End Sub
    Private Sub Ctl_MouseOverColumn(ByVal strColumn As String) Handles Ctl.MouseOverColumn
        Record("MouseOverColumn", strColumn)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        Ctl.booBudistDate = False
    End Sub
End Class
