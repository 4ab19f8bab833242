' Picks one card from a hand for a given suit, as an extension on HandCards. The method runs a
' fixed chain of LINQ queries over the hand's cards. Each query first probes with FirstOrDefault
' and, if it finds a card, runs the same query again and returns that card, so the earliest
' matching query decides the result. Which queries run depends on whether TrumpCardID is 4 and
' whether suit equals TrumpCardID. If no query matches, the function reaches its end and returns
' Nothing.
Imports Schafkopf_OOP.Models
Imports System.Reflection

Namespace Extensions
Partial Module AllPlayers

    ''' <summary>
    ''' Callers must handle Nothing. With TrumpCardID 4, the last query can find no suit card above
    ''' Under, and with any other TrumpCardID every query can come up empty. Cards whose CardType is
    ''' the trump type are left out of the first three searches even when they match suit.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Function GetSchmear_ALL(ByVal hand As HandCards, suit As Integer, TrumpCardID As Integer) As PlayingCard

        ' First choice when TrumpCardID is not 4 is the lowest-CardValue card of the suit above
        ' Nine. OrderBy sorts ascending and FirstOrDefault takes the first card left after the
        ' filters, so among several qualifying suit cards the smallest CardValue wins.
        If Not TrumpCardID = 4 Then
            Dim CardSchmear = hand.Cards.OrderBy(Function(card) card.CardValue).
                                         Where(Function(card) card.CardValue > CardValue.Nine).
                                         Where(Function(card) card.CardType = suit AndAlso Not card.CardType = TrumpCardID).
                                         FirstOrDefault
            ' The return runs the same query again instead of reusing CardSchmear. It yields the
            ' same card because the hand does not change in between.
            If Not CardSchmear Is Nothing Then
                Return hand.Cards.OrderBy(Function(card) card.CardValue).
                                  Where(Function(card) card.CardValue > CardValue.Nine).
                                  Where(Function(card) card.CardType = suit AndAlso Not card.CardType = TrumpCardID).
                                  FirstOrDefault
            End If
        End If

        ' This is reached only when the first search found no suit card above Nine, and it looks
        ' for a King of the suit.
        If Not TrumpCardID = 4 Then 'Wenn der TrumpCard nicht das blatt ist,
            Dim CardSchmear = hand.Cards.OrderBy(Function(card) card.CardValue).
                                         Where(Function(card) card.CardValue = CardValue.King).
                                         Where(Function(card) card.CardType = suit AndAlso Not card.CardType = TrumpCardID).
                                         FirstOrDefault
            If Not CardSchmear Is Nothing Then
                Return hand.Cards.OrderBy(Function(card) card.CardValue).
                                  Where(Function(card) card.CardValue = CardValue.King).
                                  Where(Function(card) card.CardType = suit AndAlso Not card.CardType = TrumpCardID).
                                  FirstOrDefault
            End If
        End If

        ' The next fallback is the lowest suit card ranked above Over.
        If Not TrumpCardID = 4 Then 'Wenn der TrumpCard nicht das blatt ist,
            Dim CardSchmear = hand.Cards.OrderBy(Function(card) card.CardValue).
                                         Where(Function(card) card.CardValue > CardValue.Over).
                                         Where(Function(card) card.CardType = suit AndAlso Not card.CardType = TrumpCardID).
                                         FirstOrDefault
            If Not CardSchmear Is Nothing Then
                Return hand.Cards.OrderBy(Function(card) card.CardValue).
                                  Where(Function(card) card.CardValue > CardValue.Over).
                                  Where(Function(card) card.CardType = suit AndAlso Not card.CardType = TrumpCardID).
                                  FirstOrDefault

            End If
        End If

        If (Not TrumpCardID = 4) And (suit = TrumpCardID) Then 'Wenn der TrumpCard nicht das blatt ist,
            Dim CardSchmear = hand.Cards.OrderByDescending(Function(card) card.CardValue).
                                         Where(Function(card) card.CardValue > 0).
                                         Where(Function(card) card.CardType = suit AndAlso Not card.CardType = TrumpCardID).
                                         FirstOrDefault
            If Not CardSchmear Is Nothing Then

                Return hand.Cards.OrderByDescending(Function(card) card.CardValue).
                                  Where(Function(card) card.CardValue > 0).
                                  Where(Function(card) card.CardType = suit AndAlso Not card.CardType = TrumpCardID).
                                  FirstOrDefault


            End If
        End If

        ' When suit equals TrumpCardID, this returns the card with the highest CardValue in the
        ' whole hand whose CardRatedValue is below 1000, whatever its suit. The sort uses
        ' CardValue, while the filter uses the rated value.
        If (Not TrumpCardID = 4) And (suit = TrumpCardID) Then 'Wenn Spieler Trumpf anspielt
            Dim CardSchmear = hand.Cards.OrderByDescending(Function(card) card.CardValue).
                                         Where(Function(card) card.CardRatedValue < 1000).
                                         FirstOrDefault
            If Not CardSchmear Is Nothing Then

                Return hand.Cards.OrderByDescending(Function(card) card.CardValue).
                                  Where(Function(card) card.CardRatedValue < 1000).
                                  FirstOrDefault 'blatt


            End If
        End If

        If (Not TrumpCardID = 4) And (suit = TrumpCardID) Then 'Wenn Spieler Trumpf anspielt
            Dim CardSchmear = hand.Cards.OrderByDescending(Function(card) card.CardValue).
                                         Where(Function(card) card.CardValue > CardValue.Over).
                                         Where(Function(card) card.CardType = suit AndAlso Not card.CardType = TrumpCardID).
                                         FirstOrDefault
            If Not CardSchmear Is Nothing Then

                Return hand.Cards.OrderByDescending(Function(card) card.CardValue).
                                  Where(Function(card) card.CardValue > CardValue.Over).
                                  Where(Function(card) card.CardType = suit AndAlso Not card.CardType = TrumpCardID).
                                  FirstOrDefault 'blatt


            End If
        End If

        ' When TrumpCardID is 4, every earlier block is skipped, so this is the only search. It
        ' returns the suit card with the highest CardRatedValue among those above Under, or
        ' Nothing if the suit has none.
        If TrumpCardID = 4 Then 'Wenn TrumpCard blatt ist,
            Return (From card In hand.Cards Order By card.CardRatedValue Descending
                    Where card.CardType = suit).Where(Function(card) card.CardValue > CardValue.Under).
                                               FirstOrDefault

        End If

    End Function

End Module
End Namespace
