Imports Schafkopf_OOP.Models
Imports System.Windows

Namespace Extensions
Partial Module AllPlayers

    ''' <summary>
    ''' Extension on HandCards: sorts the hand by CardRatedValue ascending, keeps only cards whose
    ''' CardType equals suit, drops Unders, Overs and cards rated below zero, and takes the first
    ''' survivor, so the lowest-rated eligible card of that suit wins.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetLowestCard(hand As HandCards, suit As Integer, TrumpCardID As Integer) As PlayingCard
        ' Every TrumpCardID except 4 runs the suit search; with 4 control reaches the final
        ' Return.
        If TrumpCardID <> 4 Then
            'Lowest Trump Card
            Dim LowestCard As PlayingCard = hand.Cards.OrderBy(Function(card) card.CardRatedValue).
            Where(Function(card) card.CardType = suit).
            Where(Function(card) card.CardValue <> CardValue.Under).
            Where(Function(card) card.CardValue <> CardValue.Over).
            Where(Function(card) card.CardRatedValue >= 0).
            FirstOrDefault()

            ' FirstOrDefault gives Nothing when no card of the suit passes all filters, for
            ' example a hand holding only Unders of that suit.
            If LowestCard IsNot Nothing Then
                ' Unders, Overs and negative ratings are never chosen; from ratings 5
                ' and 1 of the suit, the 1 is returned.
                Return hand.Cards.OrderBy(Function(card) card.CardRatedValue).
            Where(Function(card) card.CardType = suit).
            Where(Function(card) card.CardValue <> CardValue.Under).
            Where(Function(card) card.CardValue <> CardValue.Over).
            Where(Function(card) card.CardRatedValue >= 0).
            FirstOrDefault()
            Else
                'Trumpfunter
                Return hand.Cards.OrderBy(Function(card) card.CardRatedValue).
            Where(Function(card) card.CardType = suit).
            Where(Function(card) card.CardValue <> CardValue.Under).
            Where(Function(card) card.CardValue <> CardValue.Over).
            Where(Function(card) card.CardRatedValue >= 0).
            FirstOrDefault()
            End If
        Else

            'Lowest Fehl Card

        End If
        ' Reached when TrumpCardID is 4, so callers must handle a Nothing result.
        Return Nothing
    End Function

End Module
End Namespace
