Namespace Extensions
    ''' <summary>
    ''' Card choices of the declarer and the co-player. Each function returns Nothing when no rule
    ''' applies.
    ''' </summary>
    Friend Module TeamDeclarer

        ''' <summary>
        ''' Leads the hand's highest trump while no higher trump is still in play.
        ''' </summary>
        Public Function SelectFirstCardTrumpCheck_TD(hc As Models.HandCards, Wnd As MainWindow, CardsPanel As Object, TrumpID As Integer, LeadSuitID As Integer) As Models.PlayingCard
            Dim HighestTrump As Models.PlayingCard = AllPlayers.GetHighestCard(hc, TrumpID, TrumpID)
            If HighestTrump IsNot Nothing AndAlso HighestTrump.IsHighestPlayableTrumpCard Then Return HighestTrump
            Return Nothing
        End Function

        ''' <summary>
        ''' When the trick is not ours, the lowest-rated panel card that beats the winner card.
        ''' </summary>
        Public Function SelectNextCardCommonCheck_TD(hc As Models.HandCards, Wnd As MainWindow, CardsPanel As Object, TrumpID As Integer, LeadSuitID As Integer) As Models.PlayingCard
            hc.IsTrickOur(hc, Wnd)
            If hc.TrickIsOur Then Return Nothing
            Dim TrickState As Models.TrickContent = Wnd.TrickState
            Return CType(CardsPanel.Items, IEnumerable).Cast(Of Models.PlayingCard).
                Where(Function(card) TrickState.IsCardLower(TrickState.GetWinnerCard, card)).
                OrderBy(Function(card) card.CardRatedValue).FirstOrDefault
        End Function

    End Module
End Namespace
