' Chooses card play for a computer player in a Wenz-style round from the trick state kept on the
' MainWindow. PlayTogether_WenzUsage finds which card in the current trick is winning and, from
' who holds it and the player's role, returns whether the player should go along with the
' declarer. WenzBestFirstCard picks a card from the panel's items, with separate rules for the
' declarer or iCoSpieler and for the other players, and falls back to AllPlayers helpers. Each
' WenzBestFirstCard call that passes its early exits replaces the shared ai field.
Imports System.Linq
Imports System.Windows.Threading
Imports Schafkopf_OOP.aiLogic
Imports Schafkopf_OOP.GameLogic
Imports Schafkopf_OOP.Models

Namespace Extensions
Module Wenz

    ''' <summary>
    ''' Text buffer that starts with a "TrumpList:" header line and is visible at Friend scope.
    ''' </summary>
    Friend sTrumpList As String = "TrumpList:" & Environment.NewLine

    ''' <summary>
    ''' Rebuilt on each WenzBestFirstCard call, so it holds the TrumpCardID and window of the latest
    ''' call.
    ''' </summary>
    Private ai As AIBase

    ''' <summary>
    ''' The result depends on TrumpCardID, the first trick card, the current trick holder and
    ''' whether sHandCards is present. Any path that does not return early ends in False.
    ''' </summary>
    Public Function PlayTogether_WenzUsage(hand As HandCards, PlayerID As Integer, DeclarerID As Integer, GameStatus As Object, sHandCards As Object, TrumpCardID As Integer, CardsPanel As Object, Wnd As MainWindow, LeadSuitID As Integer) As Boolean

        Dim TrickWinner As Integer

        ' Any trump id other than 4 returns True at once, so the checks below apply only when
        ' TrumpCardID is 4.
        If TrumpCardID <> 4 Then Return True

        Dim _LeadSuitCard As New PlayingCard With {.CardType = LeadSuitID}

        Dim _wantedLeadSuit As PlayingCard = _LeadSuitCard

        ' With fewer than two cards, only the first card matters. An ace, meaning a short name
        ' containing "A", led by the declarer gives True. An ace led by anyone else gives True
        ' only to the declarer.
        If Wnd.TrickState.CountCardsInTrick < 2 Then
            If Wnd.TrickState.PlayerIdCard1 = DeclarerID AndAlso Wnd.TrickState.Card1.Contains("A") Then Return True
            If Wnd.TrickState.PlayerIdCard1 <> DeclarerID AndAlso Wnd.TrickState.Card1.Contains("A") Then
                If PlayerID = DeclarerID Then
                    Return True
                Else
                    Return False
                End If
            End If
            If Wnd.TrickState.PlayerIdCard1 <> DeclarerID Then
                If Wnd.TrickState.Card1.Contains("A") Then Return True
                If TrumpCardID <> 4 Then Return False
            End If
        End If

        Dim HighestCardPosition As Integer

        If sHandCards IsNot Nothing Then

            ' Only hand text containing "U" takes this branch; any other hand text falls through
            ' to the final False.
            If sHandCards.ToString.Contains("U") Then
                HighestCardPosition = 0
                ' Running-maximum search: the best position moves to i + 1 whenever the current
                ' best is lower. For example, with three cards it compares Cards(0) with Cards(1),
                ' then the winner with Cards(2). With zero or one card, the position stays 0.
                For i = 0 To Wnd.TrickState.CountCardsInTrick - 2
                    If Wnd.TrickState.IsCardLower(Wnd.TrickState.Cards(HighestCardPosition), Wnd.TrickState.Cards(i + 1)) Then HighestCardPosition = i + 1
                Next
                ' Maps the winning position to its player. A position above 3 leaves TrickWinner
                ' at 0.
                If HighestCardPosition = 0 Then TrickWinner = Wnd.TrickState.PlayerIdCard1
                If HighestCardPosition = 1 Then TrickWinner = Wnd.TrickState.PlayerIdCard2
                If HighestCardPosition = 2 Then TrickWinner = Wnd.TrickState.PlayerIdCard3
                If HighestCardPosition = 3 Then TrickWinner = Wnd.TrickState.PlayerIdCard4

                If TrickWinner = DeclarerID Then Return True

                If TrickWinner <> DeclarerID Then
                    ' Used when the trick is held by neither the declarer nor iCoSpieler. The
                    ' winning card is compared against an Under of the lead suit.
                    If TrickWinner <> Wnd.iCoSpieler Then
                        _wantedLeadSuit.CardValue = CardValue.Under

                        If PlayerID <> DeclarerID Then
                            '--> der 1.Mitspieler
                            If Wnd.TrickState.IsCardLower(Wnd.TrickState.Cards(HighestCardPosition), _wantedLeadSuit) Then Return True
                            If TrickWinner = DeclarerID Then Return True
                        Else
                            '--> der Alleinspieler
                            If PlayerID = DeclarerID Then
                                ' The declarer gets True only when the winning card ranks below
                                ' the lead-suit Under.
                                If Wnd.TrickState.IsCardLower(Wnd.TrickState.Cards(HighestCardPosition), _wantedLeadSuit) Then Return True
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' Without hand text, the same winner search runs. True results only for the declarer
            ' when someone else holds the trick.
            HighestCardPosition = 0
            For i = 0 To Wnd.TrickState.CountCardsInTrick - 2
                If Wnd.TrickState.IsCardLower(Wnd.TrickState.Cards(HighestCardPosition), Wnd.TrickState.Cards(i + 1)) Then HighestCardPosition = i + 1
            Next
            If HighestCardPosition = 0 Then TrickWinner = Wnd.TrickState.PlayerIdCard1
            If HighestCardPosition = 1 Then TrickWinner = Wnd.TrickState.PlayerIdCard2
            If HighestCardPosition = 2 Then TrickWinner = Wnd.TrickState.PlayerIdCard3
            If HighestCardPosition = 3 Then TrickWinner = Wnd.TrickState.PlayerIdCard4

            If TrickWinner <> DeclarerID AndAlso PlayerID = DeclarerID Then Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns Nothing once the game is over, when the status ends the game, or when no hand text
    ''' is given. Candidate cards come from CardsPanel.items, which is late-bound because the panel
    ''' is typed Object.
    ''' </summary>
    Public Function WenzBestFirstCard(hc As HandCards, PlayerID As Integer, DeclarerID As Integer, GameStatus As Object, sHandCards As Object, TrumpCardID As Integer, CardsPanel As Object, Wnd As MainWindow, LeadSuitID As Integer) As PlayingCard

        ' sEndGame provides trumpCard to the AutoCardPlay constructor and later receives the
        ' chosen card's suit as leadSuit.
        Dim sEndGame As New Schafkopf
        Dim autoCardPlayAi As New AutoCardPlay(sEndGame.trumpCard, Wnd)
        Dim tmpCard As PlayingCard

        If Wnd.GameOver Then Return Nothing

        ' Setting GameOver here makes later calls stop at the check just above.
        If GameStatus.ToString = "SpielAus" Then Wnd.GameOver = True
        If GameStatus.ToString = "SpielAus" Then Return Nothing

        If sHandCards Is Nothing Then Return Nothing

        ai = New AIBase(TrumpCardID, Wnd)

        With CardsPanel.items
            If .Count > 0 Then
                For ii = 0 To .Count - 1
                    ' For the declarer or iCoSpieler during the first four tricks, the first item
                    ' is returned when WenzAs1stCard is 0 or WenzPlayingIsOK holds. Otherwise the
                    ' first ace is returned, and tmpCard is left holding the last item examined.
                    If PlayerID = DeclarerID Or PlayerID = Wnd.iCoSpieler Then
                        If Wnd.iTricks < 4 Then
                            tmpCard = .Item(ii)
                            If Wnd.TrickState.WenzAs1stCard = 0 Then Return tmpCard
                            If ai.WenzPlayingIsOK(Wnd) Then Return tmpCard
                            If tmpCard.CardValue = CardValue.Ace Then Return tmpCard
                        End If
                    End If
                Next
            End If
            ' A card kept by the loop above is returned here, so the later branches run only when
            ' that loop took nothing.
            If tmpCard IsNot Nothing Then
                Return tmpCard
            Else
                If .Count > 0 Then
                    For ii = 0 To .Count - 1
                        ' The declarer takes the panel item whose text matches the highest card
                        ' reported for the lead suit.
                        If PlayerID = DeclarerID Then
                            If .Item(ii).CardShortName.Length > 0 Then
                                If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpCardID) IsNot Nothing Then
                                    If .Item(ii).ToString = AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpCardID).ToString Then
                                        tmpCard = .Item(ii)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' ------------ nur für MitSpieler und Zwischenspieler ------------

            If PlayerID <> DeclarerID And PlayerID <> Wnd.iCoSpieler Then

                ' Other players skip index 0 and any short name containing "O" or "U". A non-trump
                ' card is taken only when iCoSpieler is -1, and an ace is returned at once; any
                ' later trump overrides it. For items [a, plain 9, trump 10], the 9 is taken and
                ' then replaced by the trump 10.
                If PlayerID <> DeclarerID And PlayerID <> Wnd.iCoSpieler Then
                    If .Count > 0 Then
                        For ii = 0 To .Count - 1
                            If ii > 0 AndAlso .Item(ii).CardType <> TrumpCardID Then
                                If Wnd.iCoSpieler = -1 Then ' Rufspiel ohne gesuchte Sau
                                    If .Item(ii).CardShortName.Contains("O") Or .Item(ii).CardShortName.Contains("U") Then Continue For
                                    If ii > 0 Then
                                        If .Item(ii).CardShortName.Length > 0 Then
                                            tmpCard = .Item(ii)
                                            If tmpCard.CardValue = CardValue.Ace Then
                                                Return tmpCard
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                If .Item(ii).CardShortName.Contains("O") Or .Item(ii).CardShortName.Contains("U") Then Continue For
                                If ii > 0 Then
                                    tmpCard = .Item(ii)
                                End If
                            End If
                        Next
                    End If
                End If
                ' Fallback that includes index 0: it keeps the last trump card without "O" or "U".
                If tmpCard Is Nothing Then
                    If .Count > 0 Then
                        For ii = 0 To .Count - 1
                            If .Item(ii).CardShortName.Contains("O") Or .Item(ii).CardShortName.Contains("U") Then Continue For
                            If .Item(ii).CardType = TrumpCardID Then tmpCard = .Item(ii)
                        Next
                    End If
                End If
            End If
        End With
        ' As a last resort, the AllPlayers fallback is called once to test and once to fetch.
        If tmpCard Is Nothing Then
            If AllPlayers.CaseFindFirstCardIsNothing(hc, Wnd, CardsPanel, TrumpCardID, LeadSuitID) IsNot Nothing Then
                tmpCard = AllPlayers.CaseFindFirstCardIsNothing(hc, Wnd, CardsPanel, TrumpCardID, LeadSuitID)
            End If
        End If
        If tmpCard IsNot Nothing Then
            ' LeadSuitID is a ByVal parameter, so only sEndGame.leadSuit carries the suit beyond
            ' this call.
            LeadSuitID = tmpCard.CardType
            sEndGame.leadSuit = tmpCard.CardType
            Return tmpCard
        End If

    End Function


End Module
End Namespace
