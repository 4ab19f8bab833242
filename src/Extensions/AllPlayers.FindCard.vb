' Helpers that pick a card out of a hand by filtering its card list on suit and value with LINQ
' queries, returning Nothing when nothing fits. One helper chooses which card to play by trying a
' fixed chain of fallbacks: first it checks for high trumps, then for high lead-suit cards, then
' for any lead-suit card, and last for the highest card of all. The other helpers look up one
' exact value and suit, or the lowest held value within a range. They share no state; each works
' only on the hand passed in.
Imports System.Windows
Imports System.Windows.Controls

Imports Schafkopf_OOP.Models


Namespace Extensions
Partial Module AllPlayers

    Public Function CaseFindFirstCardIsNothing(hc As HandCards, Wnd As MainWindow, CardsPanel As Object, TrumpID As Integer, LeadSuitID As Integer) As PlayingCard
        ' HighTrumps holds trump cards valued above 3, excluding the Ten, highest first. Only
        ' whether it holds any card matters here.
        Dim HighTrumps = (From card In hc.Cards Order By card.CardValue Descending Where card.CardType = TrumpID Where card.CardValue <> CardValue.Ten Where card.CardValue > CardValue.Over)

        ' With a high trump in hand, the result is the top non-Ten lead-suit card above Over,
        ' which is Nothing if there is none; no further fallback runs.
        If HighTrumps.FirstOrDefault IsNot Nothing Then
            Return (From card In hc.Cards Order By card.CardValue Descending Where card.CardType = LeadSuitID Where card.CardValue <> CardValue.Ten Where card.CardValue > CardValue.Over).FirstOrDefault
        Else
            Dim HighestCard = (From card In hc.Cards Order By card.CardValue Descending Where card.CardType = LeadSuitID Where card.CardValue > CardValue.Over).FirstOrDefault
            If HighestCard IsNot Nothing Then
                ' Here the result may be from any non-trump suit, not only the lead suit, because
                ' only the check above is limited to the lead suit.
                Return (From card In hc.Cards Order By card.CardValue Descending Where card.CardType <> TrumpID Where card.CardValue > CardValue.Over).FirstOrDefault
            Else
                If (From card In hc.Cards Order By card.CardValue Descending Where card.CardType = LeadSuitID).FirstOrDefault IsNot Nothing Then
                    Return (From card In hc.Cards Order By card.CardValue Descending Where card.CardType = LeadSuitID).FirstOrDefault
                Else
                    ' Sorting ascending and taking the last gives the highest value; among tied
                    ' values it is the tied card that comes last in hand order. An empty hand
                    ' reaches the end without a Return, so the function yields Nothing.
                    If (From card In hc.Cards Order By card.CardValue).LastOrDefault IsNot Nothing Then
                        Return (From card In hc.Cards Order By card.CardValue).LastOrDefault
                    Else
                    End If
                End If
            End If
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function FindCard(hand As HandCards, Value As CardValue, Type As CardType) As PlayingCard
        ' Every match shares one value, so the sort changes nothing and the first match in hand
        ' order is returned.
        If (From card In hand.Cards Order By card.CardValue Where card.CardValue = Value Where card.CardType = Type).FirstOrDefault IsNot Nothing Then
            Return (From card In hand.Cards Order By card.CardValue Where card.CardValue = Value Where card.CardType = Type).FirstOrDefault
        Else
            Return Nothing
        End If
    End Function

    Public Function FindCardByKind(hand As HandCards, i As Integer) As PlayingCard
        ' A value of zero or below gives Nothing, and so does a missing card, since that branch
        ' ends without a Return.
        If i > 0 Then
            If (From card In hand.Cards Order By card.CardValue Where card.CardValue = i Where card.CardType = hand.GetCardType).FirstOrDefault IsNot Nothing Then
                Return (From card In hand.Cards Order By card.CardValue Where card.CardValue = i Where card.CardType = hand.GetCardType).FirstOrDefault
            Else
            End If
        Else
            Return Nothing
        End If
    End Function

    Public Function FindCardByKind(hand As HandCards, suit As Integer, For_i As Integer, Optional To_i As Integer = 0) As PlayingCard
        Dim SuitType As CardType = CType(suit, CardType)
        ' A To_i of 0 means one exact value rather than a range.
        If To_i = 0 Then
            Dim KindValue As CardValue = CType(For_i, CardValue)
            Return (From card In hand.Cards Order By card.CardValue Where card.CardValue = KindValue Where card.CardType = SuitType).FirstOrDefault
        Else
            ' Values are tried from lowest up, so the lowest held value wins. For example, with
            ' For_i 2, To_i 5 and suit cards of values 4 and 5, the 4 is returned. If For_i is
            ' above To_i, the loop never runs.
            For i = For_i To To_i
                If (From card In hand.Cards Order By card.CardValue Where card.CardValue = i Where card.CardType = SuitType).FirstOrDefault IsNot Nothing Then
                    Return (From card In hand.Cards Order By card.CardValue Where card.CardValue = i Where card.CardType = SuitType).FirstOrDefault
                End If
            Next
            Return Nothing
        End If
    End Function

End Module
End Namespace
