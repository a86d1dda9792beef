Imports Microsoft.Win32
Imports System.Collections.Concurrent
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports Reflector.UserInterface

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test on one STA thread that all tests share, and answers the modal dialogs that the
''' test's clicks open, as a user would.
''' </summary>
Friend Module UI
    Private ReadOnly work As New BlockingCollection(Of Action)
    Private uiThread As Thread
    Private ReadOnly timers As New List(Of System.Windows.Forms.Timer)
    Private ReadOnly answered As New HashSet(Of Form)
    Private failure As Exception

    Sub Run(body As Action)
        SyncLock work
            If uiThread Is Nothing Then
                uiThread = New Thread(Sub()
                                          For Each a As Action In work.GetConsumingEnumerable()
                                              a()
                                          Next
                                      End Sub)
                uiThread.SetApartmentState(ApartmentState.STA)
                uiThread.IsBackground = True
                uiThread.Start()
            End If
        End SyncLock
        Dim err As Exception = Nothing
        Dim done As New ManualResetEventSlim
        work.Add(Sub()
                     Try
                         Registry.CurrentUser.DeleteSubKeyTree("Software\Elrara\SafePass", False)
                         Watchdog()
                         body()
                         If failure IsNot Nothing Then Throw failure
                     Catch ex As Exception
                         err = ex
                     Finally
                         CleanUp()
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(60000) Then Throw New TimeoutException("The test did not end.")
        If err IsNot Nothing Then ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>
    ''' Fails a test that leaves a dialog unanswered, and closes its dialogs so that the tests after
    ''' it can run.
    ''' </summary>
    Private Sub Watchdog()
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 30000}
        AddHandler tm.Tick, Sub()
                                tm.Stop()
                                Dim dialogs = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToArray()
                                failure = New TimeoutException("Unanswered: " & String.Join(", ", dialogs.Select(Function(f) f.Text)))
                                For Each f In dialogs
                                    f.Close()
                                Next
                            End Sub
        timers.Add(tm)
        tm.Start()
    End Sub

    Private Sub CleanUp()
        For Each t In timers
            t.Dispose()
        Next
        timers.Clear()
        answered.Clear()
        failure = Nothing
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If TypeOf f Is FormMain Then CType(f, FormMain).dsSafePass.AcceptChanges()
            f.Close()
            f.Dispose()
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>Pumps messages until the condition holds; fails after the time-out.</summary>
    Sub WaitFor(cond As Func(Of Boolean), Optional ms As Integer = 10000)
        Dim sw = Stopwatch.StartNew()
        Do Until cond()
            If sw.ElapsedMilliseconds > ms Then Throw New TimeoutException("Waited in vain.")
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Waits in the background for the next shown form that fits and has not been answered, then
    ''' runs act with it. The result tells whether it was answered.
    ''' </summary>
    Function Answer(Of T As Form)(act As Action(Of T), Optional fits As Func(Of T, Boolean) = Nothing) As Func(Of Boolean)
        Dim done As Boolean = False
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                For Each f In Application.OpenForms.OfType(Of T).ToArray()
                                    If f.Visible AndAlso Not answered.Contains(f) AndAlso (fits Is Nothing OrElse fits(f)) Then
                                        tm.Stop()
                                        answered.Add(f)
                                        ' A dialog shown again (a retry) is a new question.
                                        AddHandler f.VisibleChanged, Sub() If Not f.Visible Then answered.Remove(f)
                                        done = True
                                        Try
                                            act(f)
                                        Catch ex As Exception
                                            ' Fails the test once the dialog is closed.
                                            failure = ex
                                            f.Close()
                                        End Try
                                        Return
                                    End If
                                Next
                            End Sub
        timers.Add(tm)
        tm.Start()
        Return Function() done
    End Function

    ''' <summary>Answers the next message box by its button; its text goes to the result's list.</summary>
    Function AnswerMessage(button As String, Optional texts As List(Of String) = Nothing) As Func(Of Boolean)
        Return Answer(Of Form)(Sub(f)
                                   If texts IsNot Nothing Then texts.Add(MessageText(f))
                                   Click(f, button)
                               End Sub, Function(f) f.GetType().Name = "MessageBoxForm")
    End Function

    Function MessageText(f As Form) As String
        Return CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
    End Function

    ''' <summary>Clicks the button with this text anywhere on the form.</summary>
    Sub Click(f As Control, text As String)
        For Each c As Control In f.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = text Then
                CType(c, Button).PerformClick()
                Return
            End If
            If c.HasChildren Then
                Click(c, text)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Starts SafePass's main window as Sub Main does, at the top left of the screen so that the mouse
    ''' reaches all of it, and waits until it has been shown.
    ''' </summary>
    Function StartMain() As FormMain
        ' The test host's own first argument is taken for a file name to open: its password is refused.
        Dim startup = Answer(Of FormPassword)(Sub(f) f.btCancel.PerformClick())
        Dim m As New FormMain With {.StartPosition = FormStartPosition.Manual, .Location = Drawing.Point.Empty}
        m.Show()
        WaitFor(startup)
        m.Activate()
        Application.DoEvents()
        Return m
    End Function

    ''' <summary>Runs xdotool (keys and mouse) while the windows take in its events as they come.</summary>
    Sub Xdotool(args As String)
        Dim p = Process.Start("xdotool", args)
        WaitFor(Function() p.HasExited)
        Dim sw = Stopwatch.StartNew()
        WaitFor(Function() sw.ElapsedMilliseconds > 300)
    End Sub

    ''' <summary>Double-clicks a cell of the grid with the mouse.</summary>
    Sub DoubleClickCell(m As FormMain, row As Integer, column As Integer)
        Dim cell = m.dgPassword.GetCellBounds(row, column)
        Dim p = m.dgPassword.PointToScreen(New Drawing.Point(cell.X + 5, cell.Y + cell.Height \ 2))
        Xdotool(String.Format("mousemove {0} {1} click --repeat 2 --delay 80 1", p.X, p.Y))
    End Sub

    Function Manager(m As FormMain) As CommandBarManager
        Return m.Controls.OfType(Of CommandBarManager).Single()
    End Function

    ''' <summary>The item with this text in the menu bar's menus, found by its path.</summary>
    Function MenuItem(m As FormMain, ParamArray path As String()) As CommandBarItem
        Dim found As CommandBarItem = Nothing
        Dim items As CommandBarItemCollection = Manager(m).CommandBars(0).Items
        For Each name In path
            found = items.Cast(Of CommandBarItem).First(Function(it) it.Text.Replace("&", "").TrimEnd("."c) = name)
            If TypeOf found Is CommandBarMenu Then items = CType(found, CommandBarMenu).Items
        Next
        Return found
    End Function

    Function MenuButton(m As FormMain, ParamArray path As String()) As CommandBarButton
        Return CType(MenuItem(m, path), CommandBarButton)
    End Function

    ''' <summary>Answers the next open or save file dialog with this path.</summary>
    Function AnswerFile(path As String) As Func(Of Boolean)
        Return Answer(Of Form)(Sub(f)
                                   Dim boxes As New List(Of ComboBox)
                                   FindBoxes(f, boxes)
                                   boxes.OrderBy(Function(b) b.Top).First().Text = path
                                   Click(f, If(f.Text = "Save As", "Save", "Open"))
                               End Sub, Function(f) f.GetType().Name = "DialogForm")
    End Function

    Private Sub FindBoxes(c As Control, boxes As List(Of ComboBox))
        For Each child As Control In c.Controls
            If child.GetType() Is GetType(ComboBox) Then boxes.Add(CType(child, ComboBox))
            FindBoxes(child, boxes)
        Next
    End Sub

    ''' <summary>Answers the next password dialog with this password.</summary>
    Function AnswerPassword(password As String) As Func(Of Boolean)
        Return Answer(Of FormPassword)(Sub(f)
                                           f.tbPassword.Text = password
                                           f.btOK.PerformClick()
                                       End Sub)
    End Function

    ''' <summary>
    ''' Answers the next password dialog with a wrong password, the message that follows with Retry (its
    ''' text goes to the list) and the dialog shown again with this password.
    ''' </summary>
    Sub AnswerWrongPasswordThenRetry(password As String, texts As List(Of String))
        Answer(Of FormPassword)(Sub(f)
                                    AnswerMessage("Retry", texts)
                                    AnswerPassword(password)
                                    f.tbPassword.Text = "wrong"
                                    f.btOK.PerformClick()
                                End Sub)
    End Sub

    ''' <summary>Saves the entries to a new file through File > Save As.</summary>
    Sub SaveAs(m As FormMain, path As String, password As String)
        AnswerFile(path)
        AnswerPassword(password)
        MenuButton(m, "File", "Save As").PerformClick()
    End Sub

    Function NewFile() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".sap")
    End Function

    Function Titles(m As FormMain) As String()
        Return Rows(m).Cast(Of DataRowView).Select(Function(r) CStr(r("Title"))).ToArray()
    End Function

    ''' <summary>Opens a file through File > Open with this password.</summary>
    Sub OpenFile(m As FormMain, path As String, password As String)
        AnswerFile(path)
        AnswerPassword(password)
        MenuButton(m, "File", "Open").PerformClick()
    End Sub

    Function Rows(m As FormMain) As DataView
        Return CType(m.dgPassword.DataSource, DataView)
    End Function

    ''' <summary>Adds an entry through the Add button and its dialog.</summary>
    Sub AddEntry(m As FormMain, title As String, user As String, password As String, Optional url As String = "")
        Answer(Of FormAddEdit)(Sub(f)
                                   f.tbTitle.Text = title
                                   f.tbUserName.Text = user
                                   f.tbPassword.Text = password
                                   f.tbUrl.Text = url
                                   f.btOK.PerformClick()
                               End Sub)
        m.btAdd.PerformClick()
    End Sub
End Module
