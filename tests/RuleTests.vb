Imports Schafkopf_OOP.Models
Imports Xunit

''' <summary>
''' The rules that the jobs rest on: trick ranking, card points and teams.
''' </summary>
Public Class RuleTests

    Private Shared Function Card(deck As CardDeck, type As CardType, value As CardValue) As PlayingCard
        Return deck.Cards.First(Function(c) c.CardType = type AndAlso c.CardValue = value)
    End Function

    <Fact>
    Public Sub OverBeatsUnderBeatsTrumpSuit_AndAnotherSuitNeverWins_InSauspielAndSolo()
        Table.Sta(Sub()
                      Dim deck As New CardDeck()
                      For Each contract In {(GameMode.AssenSpiel, Color.Heart, CardType.Heart), (GameMode.Solo, Color.Acorn, CardType.Acorn)}
                          Dim trick As New TrickContent(contract.Item1, contract.Item2)
                          trick.AddCard(Card(deck, CardType.Spade, CardValue.Ace))
                          Assert.True(trick.IsCardLower(Card(deck, CardType.Spade, CardValue.Ace), Card(deck, contract.Item3, CardValue.Seven)))
                          Assert.True(trick.IsCardLower(Card(deck, contract.Item3, CardValue.Ace), Card(deck, CardType.Ring, CardValue.Under)))
                          Assert.True(trick.IsCardLower(Card(deck, CardType.Acorn, CardValue.Under), Card(deck, CardType.Ring, CardValue.Over)))
                          Assert.True(trick.IsCardLower(Card(deck, CardType.Ring, CardValue.Over), Card(deck, CardType.Acorn, CardValue.Over)))
                          Assert.False(trick.IsCardLower(Card(deck, CardType.Spade, CardValue.Seven), Card(deck, CardType.Ring, CardValue.Ace)))
                      Next
                  End Sub)
    End Sub

    <Fact>
    Public Sub OnlyTheUnderIsTrump_InWenz()
        Table.Sta(Sub()
                      Dim deck As New CardDeck()
                      Dim trick As New TrickContent(GameMode.Wenz, Nothing)
                      trick.AddCard(Card(deck, CardType.Heart, CardValue.Ace))
                      Assert.True(trick.IsCardLower(Card(deck, CardType.Heart, CardValue.Ace), Card(deck, CardType.Ring, CardValue.Under)))
                      Assert.False(trick.IsCardLower(Card(deck, CardType.Heart, CardValue.Ace), Card(deck, CardType.Heart, CardValue.Over)))
                      Assert.False(trick.IsCardLower(Card(deck, CardType.Heart, CardValue.Seven), Card(deck, CardType.Acorn, CardValue.Over)))
                  End Sub)
    End Sub

    <Fact>
    Public Sub AFullDeckHolds120Points()
        Table.Sta(Sub() Assert.Equal(120, New CardDeck().Cards.Sum(Function(c) c.GetPoints())))
    End Sub

    <Fact>
    Public Sub TheCalledAcesHolderJoinsTheDeclarer()
        Table.Play(Sub(t)
                       For game = 1 To 3
                           t.Click("button")
                       Next
                       t.FixDeal()
                       ' North calls the Acorn Ace; the fixed deal gives it to South.
                       t.Contract(0, 5)
                       For Each h In t.Hands
                           h.GetTeam(h, t.Wnd)
                       Next
                       Assert.Equal({True, False, True, False}, t.Hands.Select(Function(h) h.HandIsInTeamDeclarer))
                       Assert.Equal({False, True, False, True}, t.Hands.Select(Function(h) h.HandIsInTeamOpponent))
                   End Sub)
    End Sub

End Class
