' Tracks which cards have shown up in a trick history and sets the playability flags on
' PlayingCard objects that later card choices read. SetCards first marks every history card as
' played, then scans the four hands of MainWindow in a fixed order of Overs and Unders and flags
' the first one not yet seen as the highest playable trump. TrickHistoryHasCard is the lookup
' shared by SetCards and by the three per-suit functions. Each per-suit function walks the history
' for one suit, adjusts IsHighestCardInColor, and returns a short text label. GetPlayedTrumpsCount
' and ResetCardsProperties read or clear the same flags over a history.
Imports Schafkopf_OOP.Models

Namespace Extensions
Module Extensions_TrickMonitoring

    ''' <summary>
    ''' Remove all over- and under cards BEFORE the final trick from playability to hand.
    ''' </summary>
    ''' <param name="Wnd"></param>
    ''' <param name="TrickHistory">Contains all played cards (ObservableCollection of PlayingCard)</param>
    ''' <param name="CardType">Spades, Acorns, Heart or Ring</param>
    ''' <param name="CardValue">The CardValue in the Deck (King, Ace,...)</param>
    ''' <remarks></remarks>
    Public Sub SetCards(ByVal Wnd As MainWindow, ByVal TrickHistory As TrickContent, ByVal CardType As CardType, ByVal CardValue As CardValue)

        ' Hands are indexed 0 to 3 here and each scan below visits them in that order, so if more
        ' than one hand reports a card, the lowest index wins.
        Dim HandCards() As HandCards = New HandCards() {Wnd.Hand0, Wnd.Hand1, Wnd.Hand2, Wnd.Hand3}

        With TrickHistory.Cards
            ' With an empty history nothing is marked and the trump scan below is skipped too, so
            ' no card gets IsHighestPlayableTrumpCard from this call.
            If .Count > 0 Then

                For n = 0 To .Count - 1

                    ' Each branch tests the CardValue argument rather than the card at index n, so
                    ' one call applies the same update to every card in the history. Ace, Ten and
                    ' King set IsAlreadyPlayed and clear all five playability flags, while Over
                    ' and Under clear only IsHighestPlayableTrumpCard and leave the other flags as
                    ' they were.
                    If CardValue = CardValue.Ace Then
                        .Item(n).IsAlreadyPlayed = True
                        .Item(n).IsHighestCardInColor = False
                        .Item(n).IsHighestPlayableTrumpCard = False
                        .Item(n).IsPlayableSchmearCard = False
                        .Item(n).IsPlayableThrowMeAwayCard = False
                        .Item(n).IsLowestPlayableTrumpCard = False
                    End If

                    If CardValue = CardValue.Ten Then
                        .Item(n).IsAlreadyPlayed = True
                        .Item(n).IsHighestCardInColor = False
                        .Item(n).IsHighestPlayableTrumpCard = False
                        .Item(n).IsPlayableSchmearCard = False
                        .Item(n).IsPlayableThrowMeAwayCard = False
                        .Item(n).IsLowestPlayableTrumpCard = False
                    End If

                    If CardValue = CardValue.King Then
                        .Item(n).IsAlreadyPlayed = True
                        .Item(n).IsHighestCardInColor = False
                        .Item(n).IsHighestPlayableTrumpCard = False
                        .Item(n).IsPlayableSchmearCard = False
                        .Item(n).IsPlayableThrowMeAwayCard = False
                        .Item(n).IsLowestPlayableTrumpCard = False
                    End If

                    '##########################################################
                    '### OVER
                    If CardValue = CardValue.Over Then
                        .Item(n).IsAlreadyPlayed = True
                        .Item(n).IsHighestPlayableTrumpCard = False
                    End If

                    '### UNDER
                    If CardValue = CardValue.Under Then
                        .Item(n).IsAlreadyPlayed = True
                        .Item(n).IsHighestPlayableTrumpCard = False
                    End If
                Next

                'Playtrick with over/under: Go through Hand 0-3
                '## Over Acorn
                For n = 0 To 3
                    ' The eight loops check Overs before Unders, and within each in the suit order
                    ' Acorn, Spade, Heart, Ring. The first card that is absent from the history
                    ' and held by some hand is flagged, and the whole method returns, so one call
                    ' flags at most one card. Example: with the Over of Acorn already in the
                    ' history and Hand2 holding the Over of Spade, the Acorn loop finds nothing
                    ' and Hand2's Over of Spade is flagged.
                    If Not TrickHistoryHasCard(TrickHistory, CardValue.Over, CardType.Acorn) Then
                        ' The history test above does not depend on n, so it gives the same answer
                        ' for all four hands; only this hand test changes from one iteration to
                        ' the next.
                        If AllPlayers.HasCard(HandCards(n), CardValue.Over, CardType.Acorn) Then
                            ' This method only ever sets the flag to True on a hand card. A flag
                            ' left by an earlier call is cleared here only if that card later
                            ' appears in the history and the Over or Under branch above runs.
                            AllPlayers.FindCard(HandCards(n), CardValue.Over, CardType.Acorn).IsHighestPlayableTrumpCard = True
                            Exit Sub
                        End If
                    End If
                Next
                '## Over Spade
                For n = 0 To 3
                    If Not TrickHistoryHasCard(TrickHistory, CardValue.Over, CardType.Spade) Then
                        If AllPlayers.HasCard(HandCards(n), CardValue.Over, CardType.Spade) Then
                            AllPlayers.FindCard(HandCards(n), CardValue.Over, CardType.Spade).IsHighestPlayableTrumpCard = True
                            Exit Sub
                        End If
                    End If
                Next
                '## Over Heart
                For n = 0 To 3
                    If Not TrickHistoryHasCard(TrickHistory, CardValue.Over, CardType.Heart) Then
                        If AllPlayers.HasCard(HandCards(n), CardValue.Over, CardType.Heart) Then
                            AllPlayers.FindCard(HandCards(n), CardValue.Over, CardType.Heart).IsHighestPlayableTrumpCard = True
                            Exit Sub
                        End If
                    End If
                Next
                '## Over Ring
                For n = 0 To 3
                    If Not TrickHistoryHasCard(TrickHistory, CardValue.Over, CardType.Ring) Then
                        If AllPlayers.HasCard(HandCards(n), CardValue.Over, CardType.Ring) Then
                            AllPlayers.FindCard(HandCards(n), CardValue.Over, CardType.Ring).IsHighestPlayableTrumpCard = True
                            Exit Sub
                        End If
                    End If
                Next
                '## Under Acorn
                For n = 0 To 3
                    ' The Under loops are reached only when every Over is either already in the
                    ' history or held by none of the four hands.
                    If Not TrickHistoryHasCard(TrickHistory, CardValue.Under, CardType.Acorn) Then
                        If AllPlayers.HasCard(HandCards(n), CardValue.Under, CardType.Acorn) Then
                            AllPlayers.FindCard(HandCards(n), CardValue.Under, CardType.Acorn).IsHighestPlayableTrumpCard = True
                            Exit Sub
                        End If
                    End If
                Next
                '## Under Spade
                For n = 0 To 3
                    If Not TrickHistoryHasCard(TrickHistory, CardValue.Under, CardType.Spade) Then
                        If AllPlayers.HasCard(HandCards(n), CardValue.Under, CardType.Spade) Then
                            AllPlayers.FindCard(HandCards(n), CardValue.Under, CardType.Spade).IsHighestPlayableTrumpCard = True
                            Exit Sub
                        End If
                    End If
                Next
                '## Under Heart
                For n = 0 To 3
                    If Not TrickHistoryHasCard(TrickHistory, CardValue.Under, CardType.Heart) Then
                        If AllPlayers.HasCard(HandCards(n), CardValue.Under, CardType.Heart) Then
                            AllPlayers.FindCard(HandCards(n), CardValue.Under, CardType.Heart).IsHighestPlayableTrumpCard = True
                            Exit Sub
                        End If
                    End If
                Next
                '## Under Ring
                For n = 0 To 3
                    If Not TrickHistoryHasCard(TrickHistory, CardValue.Under, CardType.Ring) Then
                        If AllPlayers.HasCard(HandCards(n), CardValue.Under, CardType.Ring) Then
                            AllPlayers.FindCard(HandCards(n), CardValue.Under, CardType.Ring).IsHighestPlayableTrumpCard = True
                            Exit Sub
                        End If
                    End If
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Matches value and suit together, so an Over of Heart in the history does not satisfy a query
    ''' for the Over of Acorn. An empty history gives False.
    ''' </summary>
    Public Function TrickHistoryHasCard(ByVal TrickHistory As TrickContent, ByVal kind As CardValue, ByVal suit As CardType) As Boolean
        Return TrickHistory.Cards.Any(Function(card) card.CardValue = kind And card.CardType = suit)
    End Function

    ''' <summary>
    ''' The Method returns the number of played trumps
    ''' </summary>
    ''' <param name="th">Contains all played cards (ObservableCollection of PlayingCard)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPlayedTrumpsCount(ByVal th As TrickContent, ByVal TrumpCardID As Integer) As Integer

        Dim PlayedTrumps As Integer

        ' A card counts when its suit equals TrumpCardID or when it is any Under or Over. Because
        ' of the Or, an Over of the trump suit counts once, not twice. TrumpCardID must hold the
        ' numeric value of the trump's CardType. Example: an Under of Ring, an Ace of the trump
        ' suit and a King of another suit give 2, and an empty history gives 0.
        For Each SinglePlayedCard In th.Cards
            If SinglePlayedCard.CardType = TrumpCardID _
                Or SinglePlayedCard.CardValue = CardValue.Under _
                Or SinglePlayedCard.CardValue = CardValue.Over Then

                PlayedTrumps += 1
            End If
        Next

        Return PlayedTrumps
    End Function


    ''' <summary>
    ''' Reset all important and selected properties in the deck (mark reset as false)
    ''' </summary>
    ''' <param name="tc"></param>
    ''' <remarks></remarks>
    Sub ResetCardsProperties(ByVal tc As TrickContent)
        ' Only IsAlreadyPlayed and IsPlayableSchmearCard are cleared; the other flags set by
        ' SetCards and the suit functions keep their values.
        For Each GameCard In tc.Cards
            GameCard.IsAlreadyPlayed = False
            GameCard.IsPlayableSchmearCard = False
        Next
    End Sub




    ''' <summary> 
    ''' Delivers the highest playable Acorn card when played
    ''' </summary>
    ''' <param name="th"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEichelHighestPlayableCard(ByVal th As TrickContent) As String

        'Get highest playable card
        Dim FoundCard As New PlayingCard
        'Select cards
        With th.Cards
            ' An empty history skips the loop and returns the fallback label at the end.
            If .Count > 0 Then

                ' Cards are visited in history order, and the first Acorn card that reaches a
                ' Return ends the search. Example: with a played King placed before a played Ace,
                ' the King branch returns "X Ⴖ" before the Ace is looked at. A card counts as
                ' played only if its IsAlreadyPlayed is set, for example by SetCards.
                For L = 0 To .Count - 1
                    If .Item(L).CardType = CardType.Acorn Then

                        ' A played Ten first loses IsHighestCardInColor; the next test may set it
                        ' back.
                        If .Item(L).CardValue = CardValue.Ten Then
                            If .Item(L).IsAlreadyPlayed Then
                                .Item(L).IsHighestCardInColor = False
                            End If
                        End If

                        ' When the Ace of Acorn is also in the history, the played Ten is marked
                        ' highest in colour again and the "K" label is returned. Without that Ace
                        ' the Ten stays cleared and the loop moves on.
                        If .Item(L).CardValue = CardValue.Ten Then
                            If .Item(L).IsAlreadyPlayed Then
                                If TrickHistoryHasCard(th, CardValue.Ace, CardType.Acorn) Then
                                    .Item(L).IsHighestCardInColor = True
                                    FoundCard = .Item(L)
                                    Return "K Ⴖ"
                                End If
                            End If
                        End If

                        ' A played Ace loses its highest-in-colour flag. The "10" label is then
                        ' returned unless the Ten is in the history too.
                        If .Item(L).CardValue = CardValue.Ace Then
                            If .Item(L).IsAlreadyPlayed Then
                                .Item(L).IsHighestCardInColor = False
                                If Not TrickHistoryHasCard(th, CardValue.Ten, CardType.Acorn) Then
                                    FoundCard.IsHighestCardInColor = True
                                    Return "10 Ⴖ"
                                End If
                            End If

                            ' An Ace present in the history but not marked as played returns the
                            ' "A" label at once.
                            If Not .Item(L).IsAlreadyPlayed Then
                                Return "A Ⴖ"
                            End If
                        End If

                        ' A played King clears its flag and returns the "X" label. An unplayed
                        ' King falls through to the next card.
                        If .Item(L).CardValue = CardValue.King Then
                            If .Item(L).IsAlreadyPlayed Then
                                .Item(L).IsHighestCardInColor = False
                                Return "X Ⴖ"
                            End If
                        End If
                    End If
                Next
            End If
        End With

        ' Reached when the history is empty, holds no Acorn card, or none of its Acorn cards hit a
        ' Return above.
        Return "X Ⴖ"
    End Function

    ''' <summary>
    ''' Delivers the highest playable Leaf card when played
    ''' </summary>
    ''' <param name="th"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLaubHighestPlayableCard(ByVal th As TrickContent) As String

        'Get highest playable card
        Dim FoundCard As New PlayingCard
        'Select cards
        With th.Cards
            If .Count > 0 Then
                For L = 0 To .Count - 1
                    ' Follows the same sequence of checks as the Acorn function, applied to Spade
                    ' cards with the ♠ labels, so history order decides which label comes back.
                    If .Item(L).CardType = CardType.Spade Then

                        If .Item(L).CardValue = CardValue.Ten Then
                            If .Item(L).IsAlreadyPlayed Then
                                .Item(L).IsHighestCardInColor = False
                            End If
                        End If

                        If .Item(L).CardValue = CardValue.Ten Then
                            If .Item(L).IsAlreadyPlayed Then
                                ' The played Ten is re-marked highest in colour only when the Ace
                                ' of Spade is in the history too.
                                If TrickHistoryHasCard(th, CardValue.Ace, CardType.Spade) Then
                                    .Item(L).IsHighestCardInColor = True
                                    FoundCard = .Item(L)
                                    Return "K ♠"
                                End If
                            End If
                        End If

                        If .Item(L).CardValue = CardValue.Ace Then
                            If .Item(L).IsAlreadyPlayed Then

                                .Item(L).IsHighestCardInColor = False

                                If Not TrickHistoryHasCard(th, CardValue.Ten, CardType.Spade) Then
                                    FoundCard.IsHighestCardInColor = True
                                    Return "10 ♠"
                                End If
                            End If

                            If Not .Item(L).IsAlreadyPlayed Then
                                Return "A ♠"
                            End If
                        End If

                        If .Item(L).CardValue = CardValue.King Then
                            If .Item(L).IsAlreadyPlayed Then
                                .Item(L).IsHighestCardInColor = False
                                Return "X ♠"
                            End If
                        End If
                    End If
                Next
            End If
        End With

        ' Fallback when no Spade card in the history triggers a Return, including an empty
        ' history.
        Return "X ♠"
    End Function

    ''' <summary>
    ''' Delivers the highest playable Bell card when played
    ''' </summary>
    ''' <param name="th"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSchellHighestPlayableCard(ByVal th As TrickContent) As String

        'Get highest playable card
        Dim FoundCard As New PlayingCard
        'Select cards
        With th.Cards
            If .Count > 0 Then

                For L = 0 To .Count - 1
                    ' Follows the same sequence of checks as the Acorn function, applied to Ring
                    ' cards with the Ꚛ labels.
                    If .Item(L).CardType = CardType.Ring Then

                        If .Item(L).CardValue = CardValue.Ten Then
                            If .Item(L).IsAlreadyPlayed Then
                                .Item(L).IsHighestCardInColor = False
                            End If
                        End If

                        If .Item(L).CardValue = CardValue.Ten Then
                            If .Item(L).IsAlreadyPlayed Then
                                ' The played Ten is re-marked highest in colour only when the Ace
                                ' of Ring is in the history too.
                                If TrickHistoryHasCard(th, CardValue.Ace, CardType.Ring) Then
                                    .Item(L).IsHighestCardInColor = True
                                    FoundCard = .Item(L)
                                    Return "K Ꚛ"
                                End If
                            End If
                        End If

                        If .Item(L).CardValue = CardValue.Ace Then
                            If .Item(L).IsAlreadyPlayed Then

                                .Item(L).IsHighestCardInColor = False

                                If Not TrickHistoryHasCard(th, CardValue.Ten, CardType.Ring) Then
                                    FoundCard.IsHighestCardInColor = True
                                    Return "10 Ꚛ"
                                End If
                            End If

                            If Not .Item(L).IsAlreadyPlayed Then
                                Return "A Ꚛ"
                            End If
                        End If


                        If .Item(L).CardValue = CardValue.King Then
                            If .Item(L).IsAlreadyPlayed Then
                                .Item(L).IsHighestCardInColor = False
                                Return "X Ꚛ"
                            End If
                        End If
                    End If
                Next
            End If
        End With

        ' Fallback when no Ring card in the history triggers a Return, including an empty history.
        Return "X Ꚛ"
    End Function

End Module
End Namespace
