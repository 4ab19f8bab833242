Imports System.Text.RegularExpressions
Imports System.Windows.Automation.Peers
Imports System.Windows.Automation.Provider
Imports System.Windows.Controls
Imports Schafkopf_OOP.Models
Imports Xunit

''' <summary>
''' One test a job, each through the real MainWindow, clicked as South would.
''' </summary>
Public Class GameTests

    <Fact>
    Public Sub Start_FillsTheListsAndTheCircle_AndChecksOneCardAtATime()
        Table.Play(Sub(t)
                       Assert.Equal(5, t.Find(Of ComboBox)("cbxDeclarer").Items.Count)
                       Assert.Equal(9, t.Find(Of ComboBox)("cbxContractSuit").Items.Count)
                       ' No game type is chosen and no card dealt yet, so Play waits.
                       Assert.False(t.Find(Of Button)("PlayCard").IsEnabled)
                       Dim circle = t.Find(Of Panel)("CircDeck").Children.Cast(Of PlayingCard)().ToList()
                       Assert.Equal(32, circle.Select(Function(c) (c.CardType, c.CardValue)).Distinct().Count())

                       CType(New ToggleButtonAutomationPeer(circle(0)), IToggleProvider).Toggle()
                       CType(New ToggleButtonAutomationPeer(circle(9)), IToggleProvider).Toggle()
                       Assert.False(circle(0).IsChecked)
                       Assert.True(circle(9).IsChecked)
                       Assert.Equal(0, Panel.GetZIndex(circle(0)))
                       Assert.Equal(1, Panel.GetZIndex(circle(9)))
                   End Sub)
    End Sub

    <Fact>
    Public Sub NewGame_DealsEightDifferentCardsToEachSeat_AndPlayWaitsForAGameType()
        Table.Play(Sub(t)
                       Assert.Empty(t.Click("button"))
                       For seat = 0 To 3
                           Assert.Equal(8, t.Hands(seat).Cards.Count)
                           Assert.All(t.Hands(seat).Cards, Sub(c) Assert.Equal(CType(seat, CardOwner), c.CardOwner))
                       Next
                       Assert.Equal(32, t.Hands.SelectMany(Function(h) h.Cards).Select(Function(c) (c.CardType, c.CardValue)).Distinct().Count())
                       Assert.Empty(t.Find(Of Panel)("CircDeck").Children)

                       Dim play = t.Find(Of Button)("PlayCard")
                       Assert.False(play.IsEnabled)
                       t.Find(Of ComboBox)("cbxContractSuit").SelectedIndex = 0
                       Assert.True(play.IsEnabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Play_TheComputerSeatsFromTheDealerOnPlayUntilSouthIsToMove()
        Table.Play(Sub(t)
                       t.Click("button")
                       t.FixDeal()
                       ' A South click that arrives while the computer seats play is not taken.
                       Dim early = t.Wnd.Hand2.Cards(0)
                       t.Wnd.Dispatcher.BeginInvoke(Sub() t.Click(early))
                       ' The first game's dealer is North; West declares an Acorn Solo.
                       Assert.Empty(t.Contract(3, 3))
                       Assert.Equal({CardOwner.North, CardOwner.East}, t.Wnd.Hand4.Cards.Select(Function(c) c.CardOwner))
                       Assert.Equal({7, 7, 8, 8}, t.Hands.Select(Function(h) h.Cards.Count))
                       Assert.EndsWith("South", CStr(t.Find(Of Label)("label1").Content))
                       ' Play can't be pressed again while the game runs.
                       Assert.False(t.Find(Of Button)("PlayCard").IsEnabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub SouthPlaysACard_TheOthersFollow_TheTrickIsScored_AndItsWinnerLeads()
        Table.Play(Sub(t)
                       t.Click("button")
                       t.FixDeal()
                       t.Contract(3, 3)
                       ' South's lowest card, so that a computer seat takes the trick and leads the next.
                       Dim card = t.Wnd.Hand2.Cards.Last()
                       Assert.Empty(t.Click(card))

                       Dim trick = t.Wnd.TrickHistory.Cards
                       Assert.Equal({CardOwner.North, CardOwner.East, CardOwner.South, CardOwner.West}, trick.Select(Function(c) c.CardOwner))
                       Assert.Same(card, trick(2))
                       Assert.DoesNotContain(card, t.Wnd.Hand2.Cards)
                       Dim history = t.Find(Of TextBox)("HistoryTextBox").Text
                       Assert.Contains("points: " & trick.Sum(Function(c) c.GetPoints()), history)
                       Dim winner = CType(CInt(Regex.Match(history, "winner: (\d)").Groups(1).Value), CardOwner)
                       Assert.Equal(winner, t.Wnd.Hand4.Cards(0).CardOwner)

                       ' A game whose first trick is over can't be broken off.
                       Assert.Equal({"You cannot break a running game!"}, t.Click("button"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub NewGameDuringTheFirstTrick_TheNextGamePlaysWholeTricks()
        Table.Play(Sub(t)
                       t.Click("button")
                       t.FixDeal()
                       t.Contract(3, 3)
                       ' North and East have played; the new game's dealer, East, leads alone.
                       t.Click("button")
                       FirstTrickIsWhole(t)
                   End Sub)
    End Sub

    ''' <summary>
    ''' Declares an Acorn Solo for West on a fixed deal, presses Play and has South play a card:
    ''' the trick that the dealer leads must then be whole.
    ''' </summary>
    Private Shared Sub FirstTrickIsWhole(t As Table)
        t.FixDeal()
        t.Contract(3, 3)
        Assert.Empty(t.Click(t.Wnd.Hand2.Cards.Last()))
        Assert.Equal(4, t.Wnd.TrickHistory.Cards.Count)
    End Sub

    <Fact>
    Public Sub WholeGame_EndsAfterEightTricksWithAllPointsCounted_AndANewGameIsDealt()
        Table.Play(Sub(t)
                       t.Click("button")
                       t.FixDeal()
                       ' North calls the Acorn Ace, which South holds: South plays on the declarer's side.
                       Dim messages = t.Contract(0, 5)
                       For trick = 1 To 8
                           messages.AddRange(t.Click(t.Wnd.Hand2.Cards(0)))
                       Next

                       Dim result = Assert.Single(messages, Function(m) m.StartsWith("Game Over - iTricks: 8"))
                       Dim declarer = CInt(Regex.Match(result, "TeamDeclarer = (\d+)").Groups(1).Value)
                       Dim opponent = CInt(Regex.Match(result, "TeamOpponent = (\d+)").Groups(1).Value)
                       Assert.Equal(120, declarer + opponent)
                       ' The declarer's side wins with 61 points or more.
                       Assert.Contains(If(declarer > 60, "Won Games: 100 %", "Won Games: 0 %"), result)
                       Assert.All(t.Hands, Sub(h) Assert.Equal(8, h.Cards.Count))

                       ' Until Play is pressed, South's cards of the new deal stay in hand.
                       Dim card = t.Wnd.Hand2.Cards(0)
                       t.Click(card)
                       Assert.Contains(card, t.Wnd.Hand2.Cards)
                       Assert.Empty(t.Wnd.Hand4.Cards)
                       ' Then the new game plays whole tricks from its dealer on.
                       FirstTrickIsWhole(t)
                   End Sub)
    End Sub

    <Fact>
    Public Sub PreviousTrick_SaysThereIsNoneBeforeTheFirstTrick_ThenShowsThatTricksCards()
        Table.Play(Sub(t)
                       ' Before any game there is no trick to show, and the program goes on.
                       Assert.Equal({"There is no previous Trick for this game."}, t.Click("PrevTrick"))
                       ' The dealer moves on with each New Game: North, East, then South, who leads.
                       t.DealBy(CardOwner.South)
                       t.Contract(2, 0)
                       Assert.Equal({"There is no previous Trick for this game."}, t.Click("PrevTrick"))

                       t.Click(t.Wnd.Hand2.Cards(0))
                       Dim shown = Assert.Single(t.Click("PrevTrick"))
                       For Each c In t.Wnd.TrickHistory.Cards.Take(3)
                           Assert.Contains(If(c.CardShortName.Length = 1, c.CardShortName, CInt(c.CardValue).ToString()) & " " & c.CardSymbol, shown)
                       Next
                   End Sub)
    End Sub

End Class
