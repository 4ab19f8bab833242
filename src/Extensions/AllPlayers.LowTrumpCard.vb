' Picks a low card to play from a hand for a given suit and trump ID. Each candidate query sorts
' the hand by CardRatedValue descending and takes the last match, so the lowest-rated card of the
' first matching filter wins. With an ID other than 4, filters are tried in fixed priority order;
' with ID 4, only one filter is used.
Imports System.Windows
Imports Schafkopf_OOP.Models

Namespace Extensions

    Partial Module AllPlayers

        ''' <summary>
        ''' Expects hand and hand.Cards to be non-null. The condition hand.TrumpID = TrumpCardID
        ''' does not depend on the card, so when the IDs differ those filters match nothing.
        ''' </summary>
        Public Function GetLowTrumpCard(hand As HandCards, suit As Integer, TrumpCardID As Integer) As PlayingCard
            ' Stays Nothing when no branch finds a card.
            Dim lowTrumpCard As PlayingCard
            ' An ID of 4 takes the single-query Else branch. Any other value walks the five-step
            ' fallback chain.
            If TrumpCardID <> 4 Then
                ' First choice: a card of the given suit whose CardType is not 4, excluding Under,
                ' Over, Ten, Ace and negative ratings. For example, qualifying suit cards rated 7
                ' and 3 sort as 7, 3, and the rated-3 card is returned. The query runs once to
                ' test and again to assign.
                If hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType <> 4 AndAlso card.CardType = suit).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardValue <> CardValue.Over).Where(Function(card) card.CardValue <> CardValue.Ten).Where(Function(card) card.CardValue <> CardValue.Ace).Where(Function(card) card.CardRatedValue >= 0).LastOrDefault() IsNot Nothing Then
                    lowTrumpCard = hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType <> 4 AndAlso card.CardType = suit).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardValue <> CardValue.Over).Where(Function(card) card.CardValue <> CardValue.Ten).Where(Function(card) card.CardValue <> CardValue.Ace).Where(Function(card) card.CardRatedValue >= 0).LastOrDefault()
                ElseIf hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = 4 AndAlso hand.TrumpID = TrumpCardID).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardValue <> CardValue.Over).Where(Function(card) card.CardValue <> CardValue.Ten).LastOrDefault() IsNot Nothing Then
                    ' Unlike the first branch, Aces are allowed here and negative
                    ' rated values are not filtered out.
                    lowTrumpCard = hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = 4 AndAlso hand.TrumpID = TrumpCardID).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardValue <> CardValue.Over).Where(Function(card) card.CardValue <> CardValue.Ten).LastOrDefault()
                ElseIf hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardValue = CardValue.Under).LastOrDefault() IsNot Nothing Then
                    ' This fallback ignores suit and ID and takes any Under in the hand.
                    lowTrumpCard = hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardValue = CardValue.Under).LastOrDefault()
                ElseIf hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType <> 4 AndAlso card.CardType = suit).Where(Function(card) card.CardValue = CardValue.Ten).LastOrDefault() IsNot Nothing Then
                    ' Fourth choice: a Ten of the given suit, reached only when the hand holds no
                    ' Under at all.
                    lowTrumpCard = hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType <> 4 AndAlso card.CardType = suit).Where(Function(card) card.CardValue = CardValue.Ten).LastOrDefault()
                ElseIf hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardValue = CardValue.Over).LastOrDefault() IsNot Nothing Then
                    ' Last resort: any Over regardless of suit. If none exists, the result remains
                    ' Nothing.
                    lowTrumpCard = hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardValue = CardValue.Over).LastOrDefault()
                End If
            Else
                ' The sort is descending as above, so LastOrDefault returns the lowest-rated
                ' matching card.
                lowTrumpCard = hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = 4 AndAlso hand.TrumpID = TrumpCardID).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardValue <> CardValue.Over).Where(Function(card) card.CardRatedValue >= 0).LastOrDefault()
            End If

            ' Can return Nothing, so callers must check before using the card.
            Return lowTrumpCard
        End Function

    End Module

End Namespace
