Imports Schafkopf_OOP.Extensions
Imports Schafkopf_OOP.Models

Namespace aiLogic

    ''' <summary>
    ''' Judgements a computer seat asks for while it chooses a card.
    ''' </summary>
    Public Class AIBase

        ''' <summary>
        ''' Every judgement takes what it reads as arguments, so nothing is kept here.
        ''' </summary>
        Public Sub New(TrumpID As Integer, Wnd As MainWindow)
        End Sub

        ''' <summary>
        ''' The called ace, led by its holder. Nothing when the hand doesn't hold it.
        ''' </summary>
        Public Function CallAceDownBy(hc As HandCards, callAceType As CardType, TrumpID As Integer) As PlayingCard
            Return hc.FindCard(CardValue.Ace, callAceType)
        End Function

        ''' <summary>
        ''' Points may be given when the trick is ours and no opponent can still take it: we sit
        ''' last, no enemy follows, or the winning card is the highest trump in play.
        ''' </summary>
        Public Function IsToSchmearOK(Wnd As MainWindow, hc As HandCards, LeadSuitID As Integer, TrumpID As Integer) As Boolean
            Return hc.TrickIsOur AndAlso (Wnd.TrickState.CountCardsInTrick = 3 OrElse hc.NoEnemyComingLater OrElse
                Wnd.TrickState.GetWinnerCard.IsHighestPlayableTrumpCard)
        End Function

        ''' <summary>
        ''' Going over an opponent's card with a middle trump pays when the trick holds more than 5
        ''' points.
        ''' </summary>
        Public Function IsGetMediumHigherTrumpOk(Wnd As MainWindow, tc As TrickContent, PlayerID As Integer, DeclarerID As Integer, hc As HandCards) As Boolean
            Return Not hc.TrickIsOur AndAlso tc.GetPointsInTrick > 5
        End Function

        Public Function IsLeadSuitPlayedTwice(Wnd As MainWindow, LeadSuitID As Integer) As Boolean
            Select Case LeadSuitID
                Case 0 : Return Wnd.ShellsColor.IsPlayedTwice
                Case 1 : Return Wnd.HeartsColor.IsPlayedTwice
                Case 2 : Return Wnd.SpadesColor.IsPlayedTwice
                Case 3 : Return Wnd.AcornColor.IsPlayedTwice
            End Select
            Return False
        End Function

        ''' <summary>
        ''' In a Wenz, True while an Under is still out with a player other than the declarer.
        ''' </summary>
        Public Function WenzPlayingIsOK(Wnd As MainWindow) As Boolean
            Dim Hands As HandCards() = {Wnd.Hand0, Wnd.Hand1, Wnd.Hand2, Wnd.Hand3}
            Dim played As Integer = Wnd.TrickHistory.Cards.Where(Function(card) card.CardValue = CardValue.Under).Count()
            Dim held As Integer = Hands(Wnd.sk.declarer).Cards.Where(Function(card) card.CardValue = CardValue.Under).Count()
            Return played + held < 4
        End Function

    End Class

End Namespace
