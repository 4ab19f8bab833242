' Picks cards for automatic play in a Schafkopf hand. SelectFirstCardCommonCheck_ALL walks the
' cards shown in a UI panel and returns the one matching a chosen card string, taken either from
' the trick history or from AutoCardPlay. CaseFindCardIsNothing works only from the hand and a
' lead suit, trying ever looser filters until one yields a card. Both read the hand through
' HandCards. The first also reads window state (trick count, trick history, game status) and may
' write the lead suit back to Wnd.sk.
Imports System.Windows.Controls
Imports Schafkopf_OOP.GameLogic
Imports Schafkopf_OOP.Models

Namespace Extensions
    Partial Module AllPlayers

        Dim sU As String = "U"
        Dim sO As String

        ''' <summary>
        ''' Returns the panel's own PlayingCard instance, chosen by comparing each panel item's
        ''' ToString with a target string. The panel is reached late-bound through Object. Returns
        ''' Nothing when the panel is empty or no rule matches.
        ''' </summary>
        Public Function SelectFirstCardCommonCheck_ALL(hc As HandCards, Wnd As MainWindow, CardsPanel As Object, TrumpID As Integer, LeadSuitID As Integer) As PlayingCard

            Dim handString As String
            Dim FoundCard As PlayingCard
            ' Built once per call and reused on every pass of the loop below.
            Dim AutoCardPlayFirst As New AutoCardPlay(Wnd.sk.trumpCard, Wnd)
            Dim playingCards As Object
            handString = hc.GetHandString
            playingCards = CardsPanel.Items
            handString = String.Empty
            If playingCards.Count > 0 Then
                For pc As Object = 0 To playingCards.Count - 1
                    ' After more than five tricks, the highest playable card of each suit is tried
                    ' first. Earlier in the game only SelectBestFirstCard is consulted.
                    If Wnd.iTricks > 5 Then
                        ' NonTrumpCards yields a string, so Contains is a substring test on it.
                        ' FoundCard is reassigned on any later match, so the last panel item that
                        ' matches one of the three suit strings wins.
                        If NonTrumpCards(hc, TrumpID) IsNot Nothing Then
                            'Wnd.iTricks > 5 nicht nötig, da nur, wenn nur NonTrump vorhanden ist
                            If NonTrumpCards(hc, TrumpID).Contains(GetEichelHighestPlayableCard(Wnd.TrickHistory)) Then
                                If playingCards.Item(pc).ToString = GetEichelHighestPlayableCard(Wnd.TrickHistory) Then
                                    FoundCard = CType(playingCards.Item(pc), Models.PlayingCard)
                                End If
                            End If
                            If NonTrumpCards(hc, TrumpID).Contains(GetLaubHighestPlayableCard(Wnd.TrickHistory)) Then
                                If playingCards.Item(pc).ToString = GetLaubHighestPlayableCard(Wnd.TrickHistory) Then
                                    FoundCard = CType(playingCards.Item(pc), Models.PlayingCard)
                                End If
                            End If
                            If NonTrumpCards(hc, TrumpID).Contains(GetSchellHighestPlayableCard(Wnd.TrickHistory)) Then
                                If playingCards.Item(pc).ToString = GetSchellHighestPlayableCard(Wnd.TrickHistory) Then
                                    FoundCard = CType(playingCards.Item(pc), Models.PlayingCard)
                                End If
                            End If
                        Else
                            ' Reached when NonTrumpCards returns Nothing. The highest card for the
                            ' lead suit is then matched against the panel item by its string form.
                            If GetHighestCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                                If playingCards.Item(pc).ToString = GetHighestCard(hc, LeadSuitID, TrumpID).ToString Then FoundCard = CType(CardsPanel.Items.Item(pc), Models.PlayingCard)
                            End If
                        End If
                        ' SelectBestFirstCard is asked only while nothing has been found. Its pick
                        ' is dropped if its CardType equals TrumpID, and the search goes on with
                        ' the next panel item.
                        If FoundCard Is Nothing Then
                            Dim HighestBetCardFound As PlayingCard = AutoCardPlayFirst.SelectBestFirstCard(CardsPanel, hc.PlayerID, Wnd.sk.declarer, Wnd.GameStatus, handString, TrumpID, hc, Wnd, LeadSuitID)
                            If HighestBetCardFound IsNot Nothing Then
                                If HighestBetCardFound.CardType <> TrumpID Then
                                    FoundCard = HighestBetCardFound
                                    ' An Under or Over counts as trump here, so leading one sets
                                    ' the window's lead suit to trump even though its CardType
                                    ' differs. LeadSuitID is ByVal, so the next line only changes
                                    ' what later passes of this loop send to SelectBestFirstCard
                                    ' and GetHighestCard.
                                    If FoundCard.CardValue = CardValue.Under Or FoundCard.CardValue = CardValue.Over Then Wnd.sk.leadSuit = TrumpID
                                    If FoundCard.CardValue = CardValue.Under Or FoundCard.CardValue = CardValue.Over Then LeadSuitID = TrumpID
                                End If
                            End If
                        End If
                    Else 'Wnd.iTricks <= 5 
                        ' FoundCard is declared outside the loop. Once a card is set, the
                        ' remaining passes in this branch do nothing.
                        If FoundCard Is Nothing Then 'Wnd.iTricks <= 5 throwing highest Bet Card
                            Dim HighestBetCardFound As PlayingCard = AutoCardPlayFirst.SelectBestFirstCard(CardsPanel, hc.PlayerID, Wnd.sk.declarer, Wnd.GameStatus, handString, TrumpID, hc, Wnd, LeadSuitID)
                            If HighestBetCardFound IsNot Nothing Then
                                If HighestBetCardFound.CardType <> TrumpID Then
                                    FoundCard = HighestBetCardFound
                                    If FoundCard.CardValue = CardValue.Under Or FoundCard.CardValue = CardValue.Over Then Wnd.sk.leadSuit = TrumpID
                                    If FoundCard.CardValue = CardValue.Under Or FoundCard.CardValue = CardValue.Over Then LeadSuitID = TrumpID
                                End If
                            End If

                        End If
                    End If
                Next
            End If

            playingCards = Nothing
            Return FoundCard
        End Function

        ''' <summary>
        ''' Returns the hand without its trump cards, as a string.
        ''' </summary>
        Public Function NonTrumpCards(ByVal hand As HandCards, ByVal TrumpID As Integer) As String
            Return hand.GetHandExTrumpString(TrumpID)
        End Function

        ''' <summary>
        ''' Extension method. It is False for an empty hand, and True only if some card matches both
        ''' value and suit.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function HasCard(ByVal hand As HandCards, ByVal kind As CardValue, ByVal suit As CardType) As Boolean
            Return hand.Cards.Any(Function(c) c.CardValue = kind AndAlso c.CardType = suit)
        End Function

        ''' <summary>
        ''' A fallback ladder within the lead suit: each step's query runs once to test for a match
        ''' and again to take it. Example: with no lead-suit card in the hand, every suit step fails
        ''' and the lowest-valued card of the whole hand is returned.
        ''' </summary>
        Public Function CaseFindCardIsNothing(hc As HandCards, Wnd As MainWindow, CardsPanel As Object, TrumpID As Integer, LeadSuitID As Integer) As PlayingCard
            Dim FoundCard As PlayingCard

            ' Step 1 takes the lowest-valued lead-suit card below Ten, leaving out Under and Over.
            If hc.Cards.OrderBy(Function(card) card.CardValue).
            Where(Function(card) card.CardType = LeadSuitID).
            Where(Function(card) card.CardValue <> CardValue.Under).
            Where(Function(card) card.CardValue <> CardValue.Over).
            Where(Function(card) card.CardValue < CardValue.Ten).FirstOrDefault IsNot Nothing Then
                FoundCard = hc.Cards.OrderBy(Function(card) card.CardValue).
            Where(Function(card) card.CardType = LeadSuitID).
            Where(Function(card) card.CardValue <> CardValue.Under).
            Where(Function(card) card.CardValue <> CardValue.Over).
            Where(Function(card) card.CardValue < CardValue.Ten).FirstOrDefault
            Else
                ' Step 2 allows Under and Over. The test orders by CardValue but the pick orders
                ' by CardRatedValue, so the lowest-rated qualifying card is returned.
                If hc.Cards.OrderBy(Function(card) card.CardValue).
                Where(Function(card) card.CardType = LeadSuitID).
                Where(Function(card) card.CardValue < CardValue.Ten).FirstOrDefault IsNot Nothing Then
                    FoundCard = hc.Cards.OrderBy(Function(card) card.CardRatedValue).
                    Where(Function(card) card.CardType = LeadSuitID).
                    Where(Function(card) card.CardValue < CardValue.Ten).FirstOrDefault
                Else
                    ' Step 3 widens the range to anything below Ace, again picking by lowest
                    ' CardRatedValue.
                    If hc.Cards.OrderBy(Function(card) card.CardValue).
                        Where(Function(card) card.CardType = LeadSuitID).
                        Where(Function(card) card.CardValue < CardValue.Ace).FirstOrDefault IsNot Nothing Then
                        FoundCard = hc.Cards.OrderBy(Function(card) card.CardRatedValue).
                                        Where(Function(card) card.CardType = LeadSuitID).
                                        Where(Function(card) card.CardValue < CardValue.Ace).FirstOrDefault
                    Else
                        ' Step 4 returns the highest-valued lead-suit card.
                        If hc.Cards.OrderByDescending(Function(card) card.CardValue).Where(Function(card) card.CardType = LeadSuitID).FirstOrDefault IsNot Nothing Then
                            FoundCard = hc.Cards.OrderByDescending(Function(card) card.CardValue).
                        Where(Function(card) card.CardType = LeadSuitID).FirstOrDefault
                        Else
                            ' Step 5: LastOrDefault after a descending sort gives the
                            ' lowest-valued card of any suit.
                            If hc.Cards.OrderByDescending(Function(card) card.CardValue).LastOrDefault IsNot Nothing Then
                                FoundCard = hc.Cards.OrderByDescending(Function(card) card.CardValue).LastOrDefault
                            Else
                                'no card to throw
                            End If
                        End If
                    End If
                End If
            End If
            ' Nothing only when the hand holds no cards.
            CaseFindCardIsNothing = FoundCard
        End Function


    End Module
End Namespace
