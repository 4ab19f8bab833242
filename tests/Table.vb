Imports System.Collections.Concurrent
Imports System.Runtime.ExceptionServices
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports Schafkopf_OOP.Models
Imports Xunit

' The tests share one screen and their windows play in real time, so they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's MainWindow, shown on a thread of its own, with every MessageBox it opens closed
''' and its text kept.
''' </summary>
Friend Class Table
    Public ReadOnly Wnd As MainWindow
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly Closer As New DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(200)}

    Private Sub New()
        Wnd = New MainWindow()
        Wnd.Show()
        AddHandler Closer.Tick, Sub() EnumThreadWindows(GetCurrentThreadId(), AddressOf CloseDialog, IntPtr.Zero)
        Closer.Start()
        Pump()
    End Sub

    ''' <summary>
    ''' Runs test on the shared STA thread with a fresh window and passes its failure on.
    ''' </summary>
    Public Shared Sub Play(test As Action(Of Table))
        Sta(Sub()
                Dim t As New Table()
                Try
                    test(t)
                Finally
                    t.Closer.Stop()
                    t.Wnd.Close()
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' Runs body on the one STA thread that all tests share, as WPF objects need, and passes its
    ''' failure on.
    ''' </summary>
    Public Shared Sub Sta(body As Action)
        Dim failure As ExceptionDispatchInfo = Nothing
        Using done As New ManualResetEventSlim()
            Work.Add(Sub()
                         Try
                             body()
                         Catch ex As Exception
                             failure = ExceptionDispatchInfo.Capture(ex)
                         Finally
                             done.Set()
                         End Try
                     End Sub)
            done.Wait()
        End Using
        failure?.Throw()
    End Sub

    Private Shared ReadOnly Work As BlockingCollection(Of Action) = StartWorker()

    Private Shared Function StartWorker() As BlockingCollection(Of Action)
        Dim queue As New BlockingCollection(Of Action)()
        Dim thread As New Thread(Sub()
                                     For Each item In queue.GetConsumingEnumerable()
                                         item()
                                     Next
                                 End Sub) With {.IsBackground = True}
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Return queue
    End Function

    Public Shared Sub Pump()
        Dispatcher.CurrentDispatcher.Invoke(Sub()
                                            End Sub, DispatcherPriority.Background)
    End Sub

    Public Function Find(Of T)(name As String) As T
        Return CType(Wnd.FindName(name), T)
    End Function

    ''' <summary>
    ''' Clicks a button or a card as a player would, and returns the texts of the messages that the
    ''' click opened.
    ''' </summary>
    Public Function Click(element As UIElement) As List(Of String)
        Dim before As Integer = Messages.Count
        element.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
        Pump()
        Return Messages.Skip(before).ToList()
    End Function

    Public Function Click(name As String) As List(Of String)
        Return Click(Find(Of UIElement)(name))
    End Function

    Public ReadOnly Property Hands As HandCards()
        Get
            Return {Wnd.Hand0, Wnd.Hand1, Wnd.Hand2, Wnd.Hand3}
        End Get
    End Property

    ''' <summary>
    ''' Deals New Game's 32 cards again in a fixed order, so that the computer seats play the same
    ''' game every time: sorted by suit and value, seat (k + k \ 8) Mod 4 takes card k.
    ''' </summary>
    Public Sub FixDeal()
        Dim all = Hands.SelectMany(Function(h) h.Cards).OrderBy(Function(c) c.CardType).ThenBy(Function(c) c.CardValue).ToList()
        For Each h In Hands
            h.Reset()
        Next
        For k = 0 To all.Count - 1
            Dim seat As Integer = (k + k \ 8) Mod 4
            all(k).CardOwner = seat
            Hands(seat).AddCard(all(k))
        Next
        Pump()
    End Sub

    ''' <summary>
    ''' In a fresh window, presses New Game until dealer deals (North deals the first game), then
    ''' fixes the deal.
    ''' </summary>
    Public Sub DealBy(dealer As CardOwner)
        For game = 0 To dealer
            Click("button")
        Next
        FixDeal()
    End Sub

    ''' <summary>
    ''' Picks declarer and game type in the lists and presses Play.
    ''' </summary>
    Public Function Contract(declarer As Integer, gameType As Integer) As List(Of String)
        Find(Of ComboBox)("cbxDeclarer").SelectedIndex = declarer
        Find(Of ComboBox)("cbxContractSuit").SelectedIndex = gameType
        Return Click("PlayCard")
    End Function

    Private Function CloseDialog(hWnd As IntPtr, lParam As IntPtr) As Boolean
        Dim cls As New StringBuilder(64)
        GetClassName(hWnd, cls, cls.Capacity)
        If cls.ToString() = "#32770" AndAlso IsWindowVisible(hWnd) Then
            Dim text As New StringBuilder(4096)
            GetDlgItemText(hWnd, &HFFFF, text, text.Capacity)
            Messages.Add(text.ToString())
            SendMessage(hWnd, &H111, New IntPtr(1), IntPtr.Zero)
        End If
        Return True
    End Function

    Private Delegate Function EnumWindowsProc(hWnd As IntPtr, lParam As IntPtr) As Boolean
    <DllImport("user32.dll")> Private Shared Function EnumThreadWindows(threadId As Integer, callback As EnumWindowsProc, lParam As IntPtr) As Boolean
    End Function
    <DllImport("kernel32.dll")> Private Shared Function GetCurrentThreadId() As Integer
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Unicode)> Private Shared Function GetClassName(hWnd As IntPtr, name As StringBuilder, size As Integer) As Integer
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Unicode)> Private Shared Function GetDlgItemText(hWnd As IntPtr, id As Integer, text As StringBuilder, size As Integer) As Integer
    End Function
    <DllImport("user32.dll")> Private Shared Function IsWindowVisible(hWnd As IntPtr) As Boolean
    End Function
    <DllImport("user32.dll")> Private Shared Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function
End Class
