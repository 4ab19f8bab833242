Imports Schafkopf_OOP.Models
Imports Xunit

''' <summary>
''' The rules that the jobs rest on: trick ranking, card points, teams and what the computer seats
''' read off the hands and the history.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' Returns the one card of that suit and value from the deck given; each test takes all its
    ''' cards from a single deck, so a card added to a trick is the same object that is later
    ''' compared.
    ''' </summary>
    Private Shared Function Card(deck As CardDeck, type As CardType, value As CardValue) As PlayingCard
        Return deck.Cards.First(Function(c) c.CardType = type AndAlso c.CardValue = value)
    End Function

    <Fact>
    Public Sub OverBeatsUnderBeatsTrumpSuit_AndAnotherSuitNeverWins_InSauspielAndSolo()
        Table.Sta(Sub()
                      Dim deck As New CardDeck()
                      ' Each tuple is (mode, trump colour, the trump colour's CardType): a Heart
                      ' Sauspiel and an Acorn Solo; in both the led Spade Ace opens the trick.
                      For Each contract In {(GameMode.AssenSpiel, Color.Heart, CardType.Heart), (GameMode.Solo, Color.Acorn, CardType.Acorn)}
                          Dim trick As New TrickContent(contract.Item1, contract.Item2)
                          trick.AddCard(Card(deck, CardType.Spade, CardValue.Ace))
                          ' Even the lowest trump of the suit, the Seven, beats the led Ace.
                          Assert.True(trick.IsCardLower(Card(deck, CardType.Spade, CardValue.Ace), Card(deck, contract.Item3, CardValue.Seven)))
                          ' Any Under ranks above the Ace of the trump suit.
                          Assert.True(trick.IsCardLower(Card(deck, contract.Item3, CardValue.Ace), Card(deck, CardType.Ring, CardValue.Under)))
                          ' Any Over ranks above any Under, whatever their suits.
                          Assert.True(trick.IsCardLower(Card(deck, CardType.Acorn, CardValue.Under), Card(deck, CardType.Ring, CardValue.Over)))
                          ' Among the Overs, the Acorn Over beats the Ring Over.
                          Assert.True(trick.IsCardLower(Card(deck, CardType.Ring, CardValue.Over), Card(deck, CardType.Acorn, CardValue.Over)))
                          ' Ring is neither the led suit nor trump in either contract, so even its
                          ' Ace can't beat the Spade Seven.
                          Assert.False(trick.IsCardLower(Card(deck, CardType.Spade, CardValue.Seven), Card(deck, CardType.Ring, CardValue.Ace)))
                      Next
                  End Sub)
    End Sub

    <Fact>
    Public Sub OnlyTheUnderIsTrump_InWenz()
        Table.Sta(Sub()
                      Dim deck As New CardDeck()
                      ' A Wenz takes no trump colour, so Nothing is passed.
                      Dim trick As New TrickContent(GameMode.Wenz, Nothing)
                      trick.AddCard(Card(deck, CardType.Heart, CardValue.Ace))
                      ' The Under of any suit beats the led Ace.
                      Assert.True(trick.IsCardLower(Card(deck, CardType.Heart, CardValue.Ace), Card(deck, CardType.Ring, CardValue.Under)))
                      ' In a Wenz the Over is a plain suit card and ranks below the Ace of its own
                      ' suit.
                      Assert.False(trick.IsCardLower(Card(deck, CardType.Heart, CardValue.Ace), Card(deck, CardType.Heart, CardValue.Over)))
                      ' An Over of another suit is neither trump nor the led suit, so it can't
                      ' beat even the Seven.
                      Assert.False(trick.IsCardLower(Card(deck, CardType.Heart, CardValue.Seven), Card(deck, CardType.Acorn, CardValue.Over)))
                  End Sub)
    End Sub

    <Fact>
    Public Sub ATrickAnnouncesItsNewCount()
        Table.Sta(Sub()
                      Dim deck As New CardDeck()
                      Dim trick As New TrickContent(GameMode.Solo, Color.Heart)
                      Dim seen As New List(Of Integer)
                      ' The handler reads Count at each event, so {1, 2} shows exactly one event
                      ' per AddCard, raised after the count has grown.
                      AddHandler trick.PropertyChanged, Sub(sender, e) seen.Add(trick.Count)
                      trick.AddCard(Card(deck, CardType.Heart, CardValue.Ace))
                      trick.AddCard(Card(deck, CardType.Heart, CardValue.Ten))
                      Assert.Equal({1, 2}, seen)
                  End Sub)
    End Sub

    ''' <summary>
    ''' A computer seat leading late in the game looks for the highest card left in a suit: the
    ''' Ten once the Ace is played, the King once both are, whatever order they were played in.
    ''' </summary>
    <Fact>
    Public Sub TheHighestCardLeftInASuit_IsTheTenAfterItsAce_AndTheKingAfterBoth()
        Table.Sta(Sub()
                      Dim deck As New CardDeck()
                      ' Each scanner takes a history of played cards and returns the short name
                      ' and symbol of the highest card left in its suit.
                      Dim scans As New Dictionary(Of CardType, Func(Of TrickContent, String)) From {
                          {CardType.Acorn, AddressOf Extensions.GetEichelHighestPlayableCard},
                          {CardType.Spade, AddressOf Extensions.GetLaubHighestPlayableCard},
                          {CardType.Ring, AddressOf Extensions.GetSchellHighestPlayableCard}}
                      For Each scan In scans
                          Dim ace = Card(deck, scan.Key, CardValue.Ace), ten = Card(deck, scan.Key, CardValue.Ten)
                          ' Both flags are set once, before all three calls, so only the history
                          ' passed in differs between them.
                          ace.IsAlreadyPlayed = True
                          ten.IsAlreadyPlayed = True
                          ' With only the Ace in the history, the Ten is the highest left: "10 "
                          ' and the suit's symbol.
                          Assert.Equal("10 " & ace.CardSymbol, scan.Value(Played(ace)))
                          Assert.Equal("K " & ace.CardSymbol, scan.Value(Played(ace, ten)))
                          ' Same cards in reverse order give the same King, so the play order does
                          ' not matter.
                          Assert.Equal("K " & ace.CardSymbol, scan.Value(Played(ten, ace)))
                      Next
                  End Sub)
    End Sub

    ''' <summary>
    ''' Builds a history trick from the cards in the order given, in a Heart Solo, where none of the
    ''' three scanned suits is trump.
    ''' </summary>
    Private Shared Function Played(ParamArray cards As PlayingCard()) As TrickContent
        Dim history As New TrickContent(GameMode.Solo, Color.Heart)
        For Each c In cards
            history.AddCard(c)
        Next
        Return history
    End Function

    <Fact>
    Public Sub AHandHasTheLeadSuitOnlyWhileItHoldsACardOfIt()
        Table.Sta(Sub()
                      Dim hand As New HandCards(0)
                      hand.AddCard(Card(New CardDeck(), CardType.Ring, CardValue.King))
                      ' The hand is passed to its own method; the second call must set the flag
                      ' back to False once the suit is absent.
                      hand.GetCardTypeInfo(hand, CardType.Ring)
                      Assert.True(hand.HandHasCardType)
                      hand.GetCardTypeInfo(hand, CardType.Heart)
                      Assert.False(hand.HandHasCardType)
                  End Sub)
    End Sub

    <Fact>
    Public Sub AFullDeckHolds120Points()
        ' Summed over all 32 cards, GetPoints gives 120.
        Table.Sta(Sub() Assert.Equal(120, New CardDeck().Cards.Sum(Function(c) c.GetPoints())))
    End Sub

    <Fact>
    Public Sub TheCalledAcesHolderJoinsTheDeclarer()
        Table.Play(Sub(t)
                       ' Three New Game presses bring the deal to South, then the deal is fixed.
                       t.DealBy(CardOwner.South)
                       ' North calls the Acorn Ace; the fixed deal gives it to South.
                       t.Contract(0, 5)
                       For Each h In t.Hands
                           ' GetTeam sets each hand's team flags from the contract held by the
                           ' window.
                           h.GetTeam(h, t.Wnd)
                       Next
                       ' Hands run North, East, South, West: North declares, South holds the
                       ' called Ace, East and West oppose.
                       Assert.Equal({True, False, True, False}, t.Hands.Select(Function(h) h.HandIsInTeamDeclarer))
                       Assert.Equal({False, True, False, True}, t.Hands.Select(Function(h) h.HandIsInTeamOpponent))
                   End Sub)
    End Sub

    <Fact>
    Public Sub ASoloDeclarerWhoLeadsHasEveryOpponentStillToCome()
        Table.Play(Sub(t)
                       ' Four New Game presses make West the dealer.
                       t.DealBy(CardOwner.West)
                       ' West deals, declares a Wenz and leads; South's lowest card lets West's trick stand.
                       t.Contract(3, 4)
                       t.Click(t.Wnd.Hand2.Cards.Last())
                       ' West's Wenz trick stands, so West leads the next trick.
                       Assert.Equal(CardOwner.West, t.Wnd.Hand4.Cards(0).CardOwner)
                       ' As leader of the new trick, West still has all three opponents to play
                       ' after it.
                       Assert.False(t.Wnd.Hand3.NoEnemyComingLater)
                   End Sub)
    End Sub

End Class
