' Picks the highest-rated card in a hand that can answer a given suit. It orders the hand's cards
' by CardRatedValue, highest first, and takes the first card that passes a filter chosen from the
' suit and TrumpCardID. A card with a negative CardRatedValue is never returned.
Option Strict On

Imports Schafkopf_OOP.Models

Namespace Extensions
Partial Module AllPlayers
    ''' <summary>
    ''' The branches are tried in order and the first non-empty query wins. If none matches, the
    ''' function ends without a Return and yields Nothing, so callers must handle a null card.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetHighestCard(hand As HandCards, suit As Integer, TrumpCardID As Integer) As PlayingCard

        ' For a suit other than the trump, Overs and Unders are left out. For example, holding
        ' that suit's Over and one other card of the suit returns the other card.
        If TrumpCardID <> 4 And suit <> TrumpCardID AndAlso hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = suit).Where(Function(card) card.CardRatedValue >= 0).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardValue <> CardValue.Over).FirstOrDefault IsNot Nothing Then
            Return hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = suit).Where(Function(card) card.CardRatedValue >= 0).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardValue <> CardValue.Over).FirstOrDefault

            ElseIf TrumpCardID <> 4 And suit = TrumpCardID AndAlso hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardValue = CardValue.Over).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault IsNot Nothing Then
            ' When the trump suit is asked for, the highest Over of any suit comes first, since
            ' this filter ignores CardType.
            Return hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardValue = CardValue.Over).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault

            ElseIf TrumpCardID <> 4 And suit = TrumpCardID AndAlso hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardValue = CardValue.Under).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault IsNot Nothing Then
            ' With no Over in the hand, the highest Under of any suit is taken.
            Return hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardValue = CardValue.Under).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault

            ElseIf TrumpCardID <> 4 And suit = TrumpCardID AndAlso hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = suit).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault IsNot Nothing Then
            ' Only then does a plain card of the trump suit itself count.
            Return hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = suit).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault

        ElseIf TrumpCardID = 4 Then
            ' With TrumpCardID 4, only cards of the asked suit count, and Unders are dropped while
            ' Overs stay.
            Return hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = suit).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault

        End If
    End Function
End Module
End Namespace
