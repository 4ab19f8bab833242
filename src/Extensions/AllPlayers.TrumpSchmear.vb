' Chooses a card from a hand for a trick led in the given suit, favouring the highest
' CardRatedValue of that suit among cards rated zero or more. The rules depend on whether the suit
' equals TrumpCardID and whether TrumpCardID is 4. Nothing is returned when no rule finds a card.
Imports Schafkopf_OOP.Models

Namespace Extensions
Partial Module AllPlayers
    Public Function GetTrumpSchmear_ALL(hand As HandCards, suit As Integer, TrumpCardID As Integer) As PlayingCard

        ' For a non-trump suit, Under and Over are held back. If no card qualifies, no later
        ' branch applies, so the function returns Nothing.
        If TrumpCardID <> 4 And suit <> TrumpCardID Then
            'Schmieren
            If hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = suit).Where(Function(card) card.CardRatedValue >= 0).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardValue <> CardValue.Over).FirstOrDefault IsNot Nothing Then
                ' OrderByDescending is stable, so cards with equal ratings keep their order in the
                ' hand.
                Return hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = suit).Where(Function(card) card.CardRatedValue >= 0).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardValue <> CardValue.Over).FirstOrDefault
            End If
        End If

        If TrumpCardID <> 4 And suit = TrumpCardID Then
            'Schmieren
            If hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = TrumpCardID).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardValue <> CardValue.Over).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault IsNot Nothing Then
                Return hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = TrumpCardID).Where(Function(card) card.CardValue <> CardValue.Under).Where(Function(card) card.CardValue <> CardValue.Over).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault
            End If
        End If

        If TrumpCardID <> 4 And suit = TrumpCardID Then
            ' Second choice for a trump lead, reached only when the stricter query above found
            ' nothing: an Under may now be given, but never an Over.
            If hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = TrumpCardID).Where(Function(card) card.CardValue <> CardValue.Over).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault IsNot Nothing Then
                Return hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = TrumpCardID).Where(Function(card) card.CardValue <> CardValue.Over).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault
            End If
        End If

        If TrumpCardID <> 4 And suit = TrumpCardID Then
            'kleinsten Trumpf
            If hand.Cards.OrderBy(Function(card) card.CardValue).Where(Function(card) card.CardType = TrumpCardID).FirstOrDefault IsNot Nothing Then
                Return hand.Cards.OrderBy(Function(card) card.CardValue).Where(Function(card) card.CardType = TrumpCardID).FirstOrDefault
            End If
        End If

        If TrumpCardID = 4 Then
            ' In this case Under and Over are not excluded.
            Return hand.Cards.OrderByDescending(Function(card) card.CardRatedValue).Where(Function(card) card.CardType = suit).Where(Function(card) card.CardRatedValue >= 0).FirstOrDefault
        End If

    End Function
End Module
End Namespace
