' Card-choice helpers for one player, driven by the card held in MainWindow.RufAs and sRufAs and
' by the panel of cards the player can play. SelectFirstCardCallAceCheck_TO chains
' SearchCalledAce, then PlayNonAceCards, then an Ace from the hand, and takes the first rule that
' yields a card. SelectNextCardTrumpCheck_TO looks for a card that beats the trick, but only while
' iCoSpieler or sk.declarer is winning it. Every function here returns Nothing when no rule
' applies, so callers need their own fallback.
Namespace Extensions
    Friend Module TeamOpponent

        ''' <summary>
        ''' Priority order is a card from SearchCalledAce, then PlayNonAceCards, then the Ace found
        ''' by FindCardByKind. That last card is used only if it is not trump and this player does not own
        ''' the called ace. CardsPanel and LeadSuitID are not read.
        ''' </summary>
        Public Function SelectFirstCardCallAceCheck_TO(hc As Models.HandCards, Wnd As MainWindow, CardsPanel As Object, TrumpID As Integer, LeadSuitID As Integer) As Models.PlayingCard
            ' This starts as Nothing, so each later step runs only while no card has been chosen
            ' yet.
            Dim selectedCard As Models.PlayingCard

            If SearchCalledAce(hc, Wnd) IsNot Nothing Then
                selectedCard = SearchCalledAce(hc, Wnd)
            End If

            ' And does not short-circuit, so PlayNonAceCards is evaluated even after
            ' SearchCalledAce has found a card, and it is called a second time for the assignment.
            If selectedCard Is Nothing And PlayNonAceCards(hc, Wnd, selectedCard) IsNot Nothing Then
                selectedCard = PlayNonAceCards(hc, Wnd, selectedCard)
            End If


            ' As a last resort an Ace is used, only if its CardType differs from TrumpID and RufAs
            ' is owned by another player; FindCardByKind runs up to three times on this path.
            If selectedCard Is Nothing And AllPlayers.FindCardByKind(hc, Models.CardValue.Ace) IsNot Nothing Then
                If AllPlayers.FindCardByKind(hc, Models.CardValue.Ace).CardType <> TrumpID Then
                    ' play unter if it is not trump
                    If Wnd.RufAs.CardOwner <> hc.PlayerID Then
                        selectedCard = AllPlayers.FindCardByKind(hc, Models.CardValue.Ace)
                    End If
                End If
            End If

            Return selectedCard

        End Function

        Public Function SelectNextCardTrumpCheck_TO(hc As Models.HandCards, Wnd As MainWindow, CardsPanel As Object, TrumpID As Integer, LeadSuitID As Integer) As Models.PlayingCard
            Dim j
            Dim tempCard As Models.PlayingCard
            Dim TrickState As Models.TrickContent = Wnd.TrickState
            Dim itm As Object
            ' Items is read late-bound, so CardsPanel must expose Items with Count and Item, and
            ' every item must have CardType.
            Dim PanelCards As Object = CardsPanel.Items
            If PanelCards.Count > 0 Then
                For j = 0 To PanelCards.Count - 1
                    ' A card is chosen only while the declarer or iCoSpieler holds the trick;
                    ' otherwise the loop has no effect and Nothing is returned.
                    If TrickState.CurrentTrickWinner = Wnd.iCoSpieler Or TrickState.CurrentTrickWinner = Wnd.sk.declarer Then
                        ' Only panel cards that the current winner card rates lower than are
                        ' considered.
                        If TrickState.IsCardLower(TrickState.GetWinnerCard, PanelCards.Item(j)) Then
                            ' The first beating card is kept only if the lead suit's tracker
                            ' reports IsPlayedTwice as False; 0 to 3 map to ShellsColor,
                            ' HeartsColor, SpadesColor and AcornColor, and a LeadSuitID outside
                            ' that range never sets it here.
                            If tempCard Is Nothing Then
                                If LeadSuitID = 0 Then    'Schellen
                                    If Wnd.ShellsColor.IsPlayedTwice = False Then
                                        itm = PanelCards.Item(j)
                                        tempCard = CType(itm, Models.PlayingCard)
                                    End If
                                End If
                                If LeadSuitID = 1 Then    ' Herz
                                    If Wnd.HeartsColor.IsPlayedTwice = False Then
                                        itm = PanelCards.Item(j)
                                        tempCard = CType(itm, Models.PlayingCard)
                                    End If
                                End If
                                If LeadSuitID = 2 Then    ' Grün
                                    If Wnd.SpadesColor.IsPlayedTwice = False Then
                                        itm = PanelCards.Item(j)
                                        tempCard = CType(itm, Models.PlayingCard)
                                    End If
                                End If
                                If LeadSuitID = 3 Then    ' Eichel
                                    If Wnd.AcornColor.IsPlayedTwice = False Then
                                        itm = PanelCards.Item(j)
                                        tempCard = CType(itm, Models.PlayingCard)
                                    End If
                                End If

                                If tempCard IsNot Nothing Then
                                    Debug.Print("TO 65 FindCard: " & tempCard.CardShortName & " " & tempCard.CardSymbol)
                                End If
                            End If
                            itm = PanelCards.Item(j)
                            ' A beating trump replaces any earlier choice. If its CardValue ranks
                            ' above Over it is returned at once; otherwise it stays as the
                            ' candidate, and a later beating trump can replace it. Example: a
                            ' trump at or below Over is held, then a later trump above Over ends
                            ' the search.
                            If itm.CardType = TrumpID Then
                                tempCard = CType(itm, Models.PlayingCard)
                                If tempCard IsNot Nothing Then
                                    If tempCard.CardValue > Models.CardValue.Over Then
                                        Return tempCard
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            PanelCards = Nothing

            Return tempCard
        End Function

        Public Function SearchCalledAce(hand As Models.HandCards, MyForm As MainWindow) As Models.PlayingCard

            ' The hand is turned into text once, then used to test whether it contains
            ' MyForm.sRufAs.
            Dim scards As String
            scards = hand.GetHandString
            ' The first search calls FindCardByKind with the RufAs suit and the arguments 7 and
            ' 10; the second, below, uses 4 and 0. The first card found is returned.
            If AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 7, 10) IsNot Nothing Then
                ' A Nothing hand string skips the rest of this block, and the second block checks
                ' it again.
                If scards IsNot Nothing Then
                    If AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 7, 10).CardType = MyForm.RufAs.CardType Then
                        ' A found card is returned only if the hand text lacks sRufAs, or if
                        ' sRufAs is Nothing; holding that card blocks both searches.
                        If MyForm.sRufAs IsNot Nothing Then
                            If scards.Contains(MyForm.sRufAs) = False Then
                                Return AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 7, 10)
                            End If
                        Else
                            Return AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 7, 10)
                        End If
                    End If

                End If
            End If

            If AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 4, 0) IsNot Nothing Then
                If scards IsNot Nothing Then
                    If AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 4, 0).CardType = MyForm.RufAs.CardType Then
                        If MyForm.sRufAs IsNot Nothing Then
                            If scards.Contains(MyForm.sRufAs) = False Then
                                Return AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 4, 0)
                            End If
                        Else
                            Return AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 4, 0)
                        End If
                    End If
                End If
            End If

            ' Nothing here lets SelectFirstCardCallAceCheck_TO move on to its next rule.
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the same search order and guards as SearchCalledAce, but calls GetHandString at
        ''' each check. CurrentCard is not read.
        ''' </summary>
        Public Function PlayNonAceCards(hand As Models.HandCards, MyForm As MainWindow, CurrentCard As Models.PlayingCard) As Models.PlayingCard

            ' Each guard calls FindCardByKind or GetHandString again, so one successful search
            ' costs up to three FindCardByKind calls and two GetHandString calls.
            If AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 7, 10) IsNot Nothing Then
                If hand.GetHandString IsNot Nothing Then
                    If AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 7, 10).CardType = MyForm.RufAs.CardType Then
                        If MyForm.sRufAs IsNot Nothing Then
                            If hand.GetHandString.Contains(MyForm.sRufAs) = False Then
                                Return AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 7, 10)
                            End If
                        Else
                            Return AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 7, 10)
                        End If
                    End If

                End If
            End If

            If AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 4, 0) IsNot Nothing Then
                If hand.GetHandString IsNot Nothing Then
                    If AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 4, 0).CardType = MyForm.RufAs.CardType Then
                        If MyForm.sRufAs IsNot Nothing Then
                            If hand.GetHandString.Contains(MyForm.sRufAs) = False Then
                                Return AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 4, 0)
                            End If
                        Else
                            Return AllPlayers.FindCardByKind(hand, MyForm.RufAs.CardType, 4, 0)
                        End If
                    End If

                End If
            End If

            ' Nothing here sends SelectFirstCardCallAceCheck_TO to its Ace fallback.
            Return Nothing
        End Function

    End Module
End Namespace
