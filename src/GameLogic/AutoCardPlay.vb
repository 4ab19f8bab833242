' Picks the card a computer-controlled player plays and puts it on the table. SelectCard is the
' entry point: it rates the hand, refreshes team and trick flags through InitHand, then either
' builds a lead card itself or, when following, asks SelectBestReturnCard. It then removes the
' chosen card from the panel and hands it to the window's AutoPlaceCardOnTable.
' SelectBestReturnCard runs a long chain of rules in which later rules can overwrite earlier
' picks, and several steps drop a pick that equals the called ace. The fields hc, tc and ai are
' overwritten on each call, and the two string fields keep growing across calls.
Imports System.Windows
Imports System.Windows.Controls
Imports Schafkopf_OOP.Models
Imports Schafkopf_OOP.aiLogic
Imports Schafkopf_OOP.Extensions

Namespace GameLogic

    Public Class AutoCardPlay

        ''' <summary>
        ''' Starts with a header and gets the hand's trump string appended on every SelectCard call
        ''' past the early exit; nothing here resets it. SelectBestReturnCard uses it in place of
        ''' sHandCards when that string lacks plain ranks.
        ''' </summary>
        Friend sTrumpList As String = "TrumpList:" & Environment.NewLine

        ''' <summary>
        ''' Starts as Nothing; VB string concatenation treats Nothing as empty, so the first append
        ''' in SelectCard yields a leading space followed by the non-trump string.
        ''' </summary>
        Friend sHandCardsExTrump As String
        ''' <summary>
        ''' Holds -1 when there is no called-ace partner to track; the constructor forces -1 for
        ''' Solo and Wenz, and SelectCard updates it when the ace owner plays it down.
        ''' </summary>
        Private iRufAsOwner As Integer
        ''' <summary>
        ''' Taken from the window's TrickState in the constructor and re-read from it at the start
        ''' of each SelectBestReturnCard call.
        ''' </summary>
        Private tc As TrickContent
        ''' <summary>
        ''' Replaced by a new AIBase in every InitHand call, so SelectBestReturnCard, which reads
        ''' it, depends on InitHand having run first, as SelectCard ensures.
        ''' </summary>
        Private ai As AIBase

        ''' <summary>
        ''' Set to the hand passed into each public entry point, and passed on to the helper classes
        ''' as both the hand and its context.
        ''' </summary>
        Friend hc As HandCards
        Friend sO As String
        Friend sU As String = "U"

        ''' <summary>
        ''' TrumpID 4 is the value the rest of this class routes to Wenz logic. The owner of the
        ''' called ace is copied from the window, except in Solo and Wenz, where it is forced to -1.
        ''' </summary>
        Public Sub New(TrumpID As Integer, MyWnd As MainWindow)
            If TrumpID = 4 Then sO = "X"
            If TrumpID <> 4 Then sO = "O"
            iRufAsOwner = -1
            tc = MyWnd.TrickState
            iRufAsOwner = MyWnd.RufAs.CardOwner
            ' The mode checks come after the copy from RufAs.CardOwner, so for these two modes
            ' they win over whatever owner the window holds.
            If MyWnd.GameModus = GameMode.Solo Then iRufAsOwner = -1
            If MyWnd.GameModus = GameMode.Wenz Then iRufAsOwner = -1
        End Sub

        ''' <summary>
        ''' Makes a fresh AIBase for this trump and then prepares the hand in a fixed order: trump
        ''' id, card-type info relative to the lead suit, team membership, then the enemy-after
        ''' check. The team and trick flags read later, such as HandIsInTeamDeclarer and
        ''' NoEnemyComingLater, are queried only after this call.
        ''' </summary>
        Private Sub InitHand(CardsPanel As Object, PlayerID As Integer, DeclarerID As Integer, GameStatus As Object, sHandCards As Object, TrumpID As Integer,
                             hc As HandCards, Wnd As MainWindow, LeadSuitID As Integer)
            ai = New AIBase(TrumpID, Wnd)
            With hc
                .TrumpID = TrumpID
                .GetCardTypeInfo(hc, LeadSuitID)
                .GetTeam(hc, Wnd)
                .NoEnemyComingAfter(Wnd)
            End With
        End Sub

        ''' <summary>
        ''' Plays one card for PlayerID. The steps are: rate the hand, initialise, stop on game
        ''' over, then split on whether this is the first card of the trick. A lead is built from
        ''' several layered checks, each of which may overwrite the previous one, with a scan of the
        ''' panel as the last resort. A following card comes from SelectBestReturnCard. If no card
        ''' results, nothing is placed and the turn simply returns.
        ''' </summary>
        Public Sub SelectCard(hand As HandCards, PlayerID As Integer, DeclarerID As Integer, GameStatus As Object, CardsPanel As Object, TrumpID As Integer,
                              CorrectCards As Object, Wnd As MainWindow, LeadSuitID As Integer)
            Try

                Dim sHandCards As String
                Dim s As New Schafkopf
                Dim FirstCard1 As PlayingCard
                ' The second argument scales with the trump id. For example, TrumpID 0 gives 100,
                ' TrumpID 2 gives 300 and TrumpID 4 gives 500.
                hand.RateCardValue(TrumpID, TrumpID * 100 + 100, Wnd.GameModus) ' Standard Trump 100, different Trumps possible
                hc = hand
                ' InitHand runs before the game-over check, so the AIBase and the team flags are
                ' refreshed even on calls that then exit without playing.
                InitHand(CardsPanel, PlayerID, DeclarerID, GameStatus, sHandCards, TrumpID, hc, Wnd, LeadSuitID)

                If GameStatus.ToString = "SpielAus" Then Wnd.GameOver = True
                ' The call ends here when the game is over, when the status reads SpielAus, or
                ' when PlayerID is 2; in all these cases no card is chosen or removed.
                If (Wnd.GameOver) Or (GameStatus.ToString = "SpielAus" Or PlayerID = 2) Then Exit Sub

                sHandCards = hand.GetHandString()

                sTrumpList = sTrumpList & " " & hand.GetHandTrumpString(TrumpID)
                sHandCardsExTrump = sHandCardsExTrump & " " & hand.GetHandExTrumpString(TrumpID)
                ' The sleep blocks the calling thread for 300 ms. DoEvents then pumps the Windows
                ' Forms message queue so the screen can update between automatic moves.
                System.Threading.Thread.Sleep(300)

                System.Windows.Forms.Application.DoEvents()

                ' The status is switched to AnotherCardInTrick before the lead card is chosen, so
                ' the following players' calls take the else branch below.
                If GameStatus.ToString = "FirstCardInTrick" Then
                    Wnd.GameStatus = GameState.AnotherCardInTrick
                    ' For the opposing team, the call-ace check runs first. Its card's suit
                    ' becomes the lead suit for every later check in this branch.
                    If hc.HandIsInTeamOpponent Then
                        If TeamOpponent.SelectFirstCardCallAceCheck_TO(hc, Wnd, CardsPanel, TrumpID, LeadSuitID) IsNot Nothing Then
                            FirstCard1 = TeamOpponent.SelectFirstCardCallAceCheck_TO(hc, Wnd, CardsPanel, TrumpID, LeadSuitID)
                            If FirstCard1 IsNot Nothing Then LeadSuitID = FirstCard1.CardType
                        End If
                    End If
                    s.leadSuit = LeadSuitID
                    Wnd.FirstCardInTrickWas = "Searching"

                    ' In Wenz the Wenz routine's result replaces any earlier pick. When the chosen
                    ' card's short name contains U, the shared trick counter WenzAs1stCard is
                    ' increased.
                    If TrumpID = 4 Then
                        FirstCard1 = Wenz.WenzBestFirstCard(hc, PlayerID, DeclarerID, GameStatus, sHandCards, TrumpID, CardsPanel, Wnd,
                                                    LeadSuitID)
                        If FirstCard1 IsNot Nothing Then
                            If FirstCard1.CardShortName.Contains("U") Then
                                With tc
                                    .WenzAs1stCard += 1
                                End With
                            End If
                        End If
                    Else
                        ' Outside Wenz, the common check is consulted only when the opponent check
                        ' left nothing. An Under or Over result turns LeadSuitID into the trump
                        ' id, so such a lead counts as a trump lead for the later steps.
                        If FirstCard1 Is Nothing Then
                            If AllPlayers.SelectFirstCardCommonCheck_ALL(hc, Wnd, CardsPanel, TrumpID, LeadSuitID) IsNot Nothing Then
                                FirstCard1 = AllPlayers.SelectFirstCardCommonCheck_ALL(hc, Wnd, CardsPanel, TrumpID, LeadSuitID)
                                If FirstCard1.CardValue = CardValue.Under Or FirstCard1.CardValue = CardValue.Over Then LeadSuitID = TrumpID
                            End If
                        End If
                    End If

                    ' The declarer's side and the holder of the called ace may override the pick
                    ' with their highest trump. The first override applies when fewer than two
                    ' cards are in the trick.
                    If hc.HandIsInTeamDeclarer Or PlayerID = Wnd.RufAs.CardOwner Then
                        If AllPlayers.GetHighestCard(hc, TrumpID, TrumpID) IsNot Nothing Then
                            If Wnd.TrickHistory.CountCardsInTrick < 2 Then FirstCard1 = AllPlayers.GetHighestCard(hc, TrumpID, TrumpID)
                            ' And binds tighter than Or, so this reads (no previous Over and more
                            ' than one trump) Or Solo. In Solo, the highest trump is taken
                            ' whatever the trump count is.
                            If Wnd.TrickHistory.OnePrevCardContainsO = False And hc.GetHandTrumpCount(hc, TrumpID) > 1 Or Wnd.GameModus = GameMode.Solo Then FirstCard1 = AllPlayers.GetHighestCard(hc, TrumpID, TrumpID)
                            ' In an AssenSpiel where an Over has already appeared and more than
                            ' one trump is held, a low trump ranked below Ten replaces the highest
                            ' trump chosen above.
                            If Wnd.TrickHistory.OnePrevCardContainsO = True And Wnd.GameModus = GameMode.AssenSpiel And hc.GetHandTrumpCount(hc, TrumpID) > 1 Then
                                If AllPlayers.GetLowTrumpCard(hc, TrumpID, TrumpID) IsNot Nothing Then
                                    If AllPlayers.GetLowTrumpCard(hc, TrumpID, TrumpID).CardValue < CardValue.Ten Then
                                        FirstCard1 = AllPlayers.GetLowTrumpCard(hc, TrumpID, TrumpID)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' RufAs schmieren
                    If PlayerID = Wnd.RufAs.CardOwner Then
                        ' A card from CallAceDownBy beats every earlier choice. In AssenSpiel, the
                        ' window's RufAs is then marked as owned by this player and already
                        ' played, and the trick is flagged as the team's.
                        If ai.CallAceDownBy(hc, Wnd.RufAs.CardType, TrumpID) IsNot Nothing Then
                            FirstCard1 = ai.CallAceDownBy(hc, Wnd.RufAs.CardType, TrumpID)
                            If Wnd.GameModus = GameMode.AssenSpiel Then
                                Wnd.RufAs.CardOwner = PlayerID
                                hc.TrickIsOur = True
                                Wnd.RufAs.IsAlreadyPlayed = True
                            End If
                            iRufAsOwner = Wnd.RufAs.CardOwner
                        End If
                    End If

                    ' This is the last-resort lead, used only when nothing was chosen. The loop
                    ' walks the panel in order and stops at the first card that meets one of the
                    ' exit rules; if none does, the last card in the panel is left as the pick.
                    If CardsPanel.Items.Count > 0 Then
                        If FirstCard1 Is Nothing Then
                            For i = 0 To CardsPanel.Items.Count - 1
                                FirstCard1 = CardsPanel.Items(i)
                                ' A player on the declarer's side holding more than one trump
                                ' stops at the first card, so the first panel card is led.
                                If hc.GetHandTrumpCount(hc, TrumpID) > 1 Then
                                    If PlayerID = DeclarerID Or PlayerID = Wnd.iCoSpieler Then Exit For
                                End If
                                ' Other players stop at the first card whose short name is not
                                ' exactly O or U and whose suit is not trump, that is, the first
                                ' plain-suit card.
                                If PlayerID <> DeclarerID AndAlso PlayerID <> s.iCoSpieler AndAlso FirstCard1.CardShortName <> "O" AndAlso FirstCard1.CardShortName <> "U" AndAlso FirstCard1.CardType <> TrumpID Then Exit For
                                ' When every card in hand is a trump, the first card whose short
                                ' name is not exactly O is taken instead.
                                If (PlayerID <> DeclarerID AndAlso PlayerID <> s.iCoSpieler AndAlso hc.Count = hc.GetHandTrumpCount(hc, TrumpID)) And FirstCard1.CardShortName <> "O" Then Exit For
                            Next
                        End If
                    End If
                Else
                    ' When following on the declarer's side, the TD check's card is kept only if
                    ' IsCardLower(winner, card) holds. A non-Nothing SelectBestReturnCard result
                    ' still replaces it, so the TD card survives only when that call returns
                    ' Nothing.
                    If hc.HandIsInTeamDeclarer Then
                        If (TeamDeclarer.SelectNextCardCommonCheck_TD(hc, Wnd, CardsPanel, TrumpID, LeadSuitID) IsNot Nothing) Then

                            If tc.IsCardLower(tc.GetWinnerCard, TeamDeclarer.SelectNextCardCommonCheck_TD(hc, Wnd, CardsPanel, TrumpID, LeadSuitID)) Then
                                FirstCard1 = TeamDeclarer.SelectNextCardCommonCheck_TD(hc, Wnd, CardsPanel, TrumpID, LeadSuitID)
                            End If
                        End If
                        If (SelectBestReturnCard(CardsPanel, PlayerID, DeclarerID, GameStatus, sHandCards, TrumpID, hc, Wnd,
                                                 LeadSuitID) IsNot Nothing) Then
                            FirstCard1 = SelectBestReturnCard(CardsPanel, PlayerID, DeclarerID, GameStatus, sHandCards, TrumpID, hc, Wnd,
                                                    LeadSuitID)
                        End If
                    Else
                        If (SelectBestReturnCard(CardsPanel, PlayerID, DeclarerID, GameStatus, sHandCards, TrumpID, hc, Wnd,
                                                 LeadSuitID) IsNot Nothing) Then

                            FirstCard1 = SelectBestReturnCard(CardsPanel, PlayerID, DeclarerID, GameStatus, sHandCards, TrumpID, hc, Wnd,
                                                    LeadSuitID)
                        End If
                    End If
                End If
                ' A second, 400 ms pause with message pumping before the card is placed gives the
                ' earlier moves time to show.
                System.Windows.Forms.Application.DoEvents()

                System.Threading.Thread.Sleep(400)
                System.Windows.Forms.Application.DoEvents()

                If FirstCard1 IsNot Nothing Then
                    ' CardsPanel is late-bound, so Remove on its ItemsSource is resolved at run
                    ' time. The card leaves the hand before the window places it on the table.
                    CardsPanel.ItemsSource.Remove(FirstCard1)
                    Wnd.AutoPlaceCardOnTable(FirstCard1, PlayerID)
                End If

            Catch ex As IO.IOException
                ' Only IOException is caught here; any other exception raised while choosing a
                ' card propagates to the caller.
                System.Diagnostics.Debug.Print(ex.Message)
                MessageBox.Show(ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Builds a lead card in layers, where each later layer can overwrite the earlier ones. The
        ''' layers are: declarer-side ace or trump choice, then the declarer-team trump check (which
        ''' returns at once), then the opponent call-ace check, and finally
        ''' CaseFindFirstCardIsNothing. Because the last step runs unconditionally, the earlier
        ''' picks survive only when it returns Nothing.
        ''' </summary>
        Public Function SelectBestFirstCard(CardsPanel As Object, PlayerID As Integer, DeclarerID As Integer, GameStatus As Object,
                                   sHandCards As Object, TrumpID As Integer, hand As HandCards, Wnd As MainWindow, LeadSuitID As Integer) As PlayingCard
            Dim BestCard As PlayingCard
            If hand Is Nothing Then MessageBox.Show("AutoCardPlay 233 hand Is Nothing")

            hc = hand
            ' Exit Function returns the default Nothing here; the SpielAus path below returns
            ' BestCard, which is also still Nothing at that point.
            If Wnd.GameOver Then Exit Function

            If GameStatus.ToString = "SpielAus" Then Wnd.GameOver = True
            If GameStatus.ToString = "SpielAus" Then Return BestCard

            Dim PanelCards = CardsPanel.Items

            If PanelCards.Count > 0 Then
                If hc.HandIsInTeamDeclarer Then
                    ' For the declarer holding an ace in tricks 6 to 8, the Ace is chosen
                    ' only if it is of the lead suit.
                    If sHandCards.ToString.Contains("A") And DeclarerID = PlayerID Then
                        ' This rule applies only in tricks 6, 7 and 8, and only to a declarer
                        ' whose hand string contains A. FindCardByKind's ace is taken only when
                        ' its suit equals the lead suit.
                        If Wnd.iTricks = 6 Or Wnd.iTricks = 7 Or Wnd.iTricks = 8 Then
                            If AllPlayers.FindCardByKind(hc, CardValue.Ace) IsNot Nothing Then
                                If AllPlayers.FindCardByKind(hc, CardValue.Ace).CardType = LeadSuitID Then BestCard = AllPlayers.FindCardByKind(hc, CardValue.Ace)
                            End If
                        End If
                    Else
                        ' LeadSuitID is a ByVal parameter, so this change only affects the calls
                        ' made later in this function. Worked example: with a trump in hand and
                        ' four or more cards, the highest trump is taken. With three cards, it is
                        ' taken only when it is the highest playable trump.
                        LeadSuitID = TrumpID
                        If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID) IsNot Nothing And hc.GetHandTrumpCount(hc, TrumpID) > 0 And
            hc.Count > 3 Then
                            BestCard = AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID)
                        ElseIf AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID) IsNot Nothing And hc.GetHandTrumpCount(hc, TrumpID) > 0 And
            hc.Count < 4 Then
                            If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID).IsHighestPlayableTrumpCard = True Then
                                BestCard = AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID)
                            End If
                        End If
                    End If
                End If
            End If

            If PanelCards.Count > 0 Then
                If hc.HandIsInTeamDeclarer Then
                    ' The declarer-team trump check returns at once when it yields a card, which
                    ' skips the opponent check and the final fallback.
                    If TeamDeclarer.SelectFirstCardTrumpCheck_TD(hc, Wnd, CardsPanel, TrumpID, LeadSuitID) IsNot Nothing Then
                        BestCard = TeamDeclarer.SelectFirstCardTrumpCheck_TD(hc, Wnd, CardsPanel, TrumpID, LeadSuitID)
                    End If
                    If BestCard IsNot Nothing Then
                        Return BestCard
                    End If
                End If
            End If

            If hc.HandIsInTeamOpponent Then
                If TeamOpponent.SelectFirstCardCallAceCheck_TO(hc, Wnd, CardsPanel, TrumpID, LeadSuitID) IsNot Nothing Then
                    ' The opponent pick's suit becomes LeadSuitID, which is then passed to
                    ' CaseFindFirstCardIsNothing.
                    BestCard = TeamOpponent.SelectFirstCardCallAceCheck_TO(hc, Wnd, CardsPanel, TrumpID, LeadSuitID)
                    If BestCard IsNot Nothing Then
                        LeadSuitID = BestCard.CardType
                    End If
                End If
            End If

            PanelCards = Nothing

            If AllPlayers.CaseFindFirstCardIsNothing(hc, Wnd, CardsPanel, TrumpID, LeadSuitID) IsNot Nothing Then
                BestCard = AllPlayers.CaseFindFirstCardIsNothing(hc, Wnd, CardsPanel, TrumpID, LeadSuitID)
            End If

            Return BestCard

        End Function

        ''' <summary>
        ''' Chooses a following card. It first normalises the hand string, then applies rules for a
        ''' trump lead and rules for a plain-suit lead. After that come Wenz-only panel scans, then
        ''' non-Wenz schmear, trump and throw-away rules. A final fallback rejects the called ace
        ''' before trick 7. Most rules act only while SchmearCard is still Nothing, but several
        ''' overwrite it unconditionally. Any exception inside the Try is reported and yields
        ''' Nothing.
        ''' </summary>
        Private Function SelectBestReturnCard(CardsPanel As Object, PlayerID As Integer, DeclarerID As Integer, GameStatus As Object,
                             sHandCards As Object, TrumpID As Integer, hand As HandCards, Wnd As MainWindow, LeadSuitID As Integer) As Object
            Dim sWinner As String
            Dim iWinner As Integer
            ' These two reads happen before the Try block, so an exception thrown by GetWinnerCard
            ' here is not caught by this method's handler.
            sWinner = Wnd.TrickState.GetWinnerCard.ToString
            iWinner = Wnd.TrickState.CurrentTrickWinner

            hc = hand
            If hc Is Nothing Then MessageBox.Show("AutoCardPlay 283 hand Is Nothing")

            Try
                tc = Wnd.TrickState
                ' Both early exits return Nothing, and SelectCard then places no card.
                If Wnd.GameOver Then Exit Function

                If GameStatus.ToString = "SpielAus" Then Wnd.GameOver = True
                If GameStatus.ToString = "SpielAus" Then Exit Function

                Dim SchmearCard As PlayingCard, PanelCards As Object
                PanelCards = CardsPanel.Items

                ' sHandCards muss 7 8 9 Trump enthalten
                If sHandCards Is Nothing Then
                    sHandCards = sTrumpList
                Else
                    ' When the string holds none of 7, 8, 9, K, 10 or A, a non-Wenz game swaps in
                    ' the accumulated sTrumpList. Wenz does so only if the string also lacks O.
                    ' For example, a string holding only O and U entries is replaced outside Wenz
                    ' but kept in Wenz.
                    If ContainsHandCardsStandardTrumps(sHandCards) = False Then
                        If TrumpID <> 4 Then sHandCards = sTrumpList
                        If TrumpID = 4 Then
                            If sHandCards.ToString.Contains("O") = False Then sHandCards = sTrumpList
                        End If
                    End If
                End If

                ' Ausspiel ist Trumpf
                If LeadSuitID = TrumpID Then
                    ' Team membership and TrickIsOur are recomputed here because the rules below
                    ' read TrickIsOur against the current trick.
                    hc.GetTeam(hc, Wnd)
                    hc.IsTrickOur(hc, Wnd)
                    ' This is the first candidate, a trump schmear allowed by AIBase. Any branch
                    ' of the chain below may overwrite it.
                    If hc.GetHandTrumpCount(hc, TrumpID) > 0 And ai.IsToSchmearOK(Wnd, hc, LeadSuitID, TrumpID) = True Then
                        If AllPlayers.GetTrumpSchmear_ALL(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            SchmearCard = AllPlayers.GetTrumpSchmear_ALL(hc, LeadSuitID, TrumpID)
                        End If
                    End If

                    Dim IsGetMediumHigherTrumpOk As Boolean
                    ' Evaluated once here and reused by two of the rules below.
                    IsGetMediumHigherTrumpOk = ai.IsGetMediumHigherTrumpOk(Wnd, tc, PlayerID, DeclarerID, hc)

                    ' And binds tighter than Or, so the condition is (three cards and our trick)
                    ' Or (two cards and our trick and no enemy coming later). In both cases our
                    ' side keeps the trick, so points are schmeared.
                    If Wnd.TrickState.CountCardsInTrick = 3 And hc.TrickIsOur Or
                        Wnd.TrickState.CountCardsInTrick = 2 And hc.TrickIsOur And hc.NoEnemyComingLater Then
                        If AllPlayers.GetTrumpSchmear_ALL(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            SchmearCard = AllPlayers.GetTrumpSchmear_ALL(hc, LeadSuitID, TrumpID)
                        End If
                    ElseIf tc.GetWinnerCard.IsHighestPlayableTrumpCard And hc.TrickIsOur = True Then
                        If AllPlayers.GetTrumpSchmear_ALL(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            SchmearCard = AllPlayers.GetTrumpSchmear_ALL(hc, LeadSuitID, TrumpID)
                        End If
                    ElseIf Wnd.TrickState.CountCardsInTrick = 3 And hc.TrickIsOur = False And IsGetMediumHigherTrumpOk = True Then
                        If hc.GetHandNextHigherTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd) IsNot Nothing Then
                            SchmearCard = hc.GetHandNextHigherTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd)
                        End If
                    ElseIf Wnd.TrickState.GetPointsInTrick > 9 And Wnd.TrickState.CountCardsInTrick < 3 Then
                        If AllPlayers.GetHighestCard(hc, TrumpID, TrumpID) IsNot Nothing Then
                            If tc.IsCardLower(tc.GetWinnerCard, AllPlayers.GetHighestCard(hc, TrumpID, TrumpID)) Then
                                SchmearCard = AllPlayers.GetHighestCard(hc, TrumpID, TrumpID)
                            End If
                        End If
                    End If
                    If SchmearCard Is Nothing And hc.TrickIsOur = False And IsGetMediumHigherTrumpOk = True Then
                        If hc.GetHandHigherMediumTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd) IsNot Nothing Then
                            SchmearCard = hc.GetHandHigherMediumTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd)
                        End If
                    End If

                    ' Whenever a low trump exists it ends up chosen here: the one that beats the
                    ' winner when possible, otherwise the same low trump anyway.
                    If SchmearCard Is Nothing Then
                        If AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            If tc.IsCardLower(tc.GetWinnerCard, AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID)) Then
                                SchmearCard = AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID)
                            End If
                            If SchmearCard Is Nothing Then
                                SchmearCard = AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID)
                            End If
                        End If
                    End If
                End If

                ' LeadSuitID is a normal suit
                If LeadSuitID <> TrumpID Then
                    hc.GetTeam(hc, Wnd)
                    hc.IsTrickOur(hc, Wnd)

                    ' As the last player on a trick our side already holds, the highest card of
                    ' the lead suit is given.
                    If Wnd.TrickState.CountCardsInTrick = 3 And hc.TrickIsOur Then
                        If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            SchmearCard = AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID)
                        End If
                    ElseIf Wnd.TrickState.CountCardsInTrick = 3 And hc.TrickIsOur = False And tc.GetWinnerCard.CardType <> TrumpID Then
                        If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID).CardValue = CardValue.Ace Then
                                If Wnd.TrickState.IsCardLower(Wnd.TrickState.GetWinnerCard,
                                    AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID)) Then
                                    SchmearCard = AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID)
                                End If
                            End If
                        End If
                    ElseIf Wnd.TrickState.CountCardsInTrick < 3 And hc.TrickIsOur = True And tc.GetWinnerCard.CardValue = CardValue.Ace And
                            tc.GetWinnerCard.CardType <> TrumpID Then
                        ' This branch covers an unbeaten plain ace that is ours, before the last
                        ' seat; it adds our highest card of that suit.
                        If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            SchmearCard = AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID)
                        End If
                    ElseIf Wnd.TrickState.GetPointsInTrick > 9 And Wnd.TrickState.CountCardsInTrick < 3 And tc.GetWinnerCard.CardType <> TrumpID Then
                        If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID).CardValue = CardValue.Ace Then
                                SchmearCard = AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID)
                            End If
                        End If
                    End If

                    ' Outside Wenz, while the winner is not a trump, a held ace of the lead suit
                    ' is the next fallback.
                    If SchmearCard Is Nothing And TrumpID <> 4 And tc.GetWinnerCard.CardType <> TrumpID Then
                        If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID).CardValue = CardValue.Ace Then
                                SchmearCard = AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID)
                            End If
                        End If
                    End If

                    If SchmearCard Is Nothing And hc.TrickIsOur = False Then
                        If AllPlayers.GetLowestCard(hc, LeadSuitID, TrumpID) IsNot Nothing And TrumpID <> 4 Then
                            SchmearCard = AllPlayers.GetLowestCard(hc, LeadSuitID, TrumpID)
                        End If
                    End If

                    ' If our highest card of the lead suit matches the called ace by text, it
                    ' replaces any earlier choice. The called ace is therefore always played when
                    ' its suit is led here.
                    If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                        If AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID).ToString = Wnd.RufAs.ToString Then
                            SchmearCard = AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID)
                        End If
                    End If

                    If SchmearCard Is Nothing Then
                        If AllPlayers.GetLowestCard(hc, LeadSuitID, TrumpID) IsNot Nothing And TrumpID <> 4 Then
                            SchmearCard = AllPlayers.GetLowestCard(hc, LeadSuitID, TrumpID)
                        End If
                    End If

                End If

                If TrumpID = 4 Then
                    ' In Wenz, the result of WenzCardHigherPosWinCard overwrites any choice made
                    ' above.
                    If Extensions_TrickContent.WenzCardHigherPosWinCard(tc, hc, Wnd, CardsPanel, TrumpID, LeadSuitID) IsNot Nothing Then
                        SchmearCard = Extensions_TrickContent.WenzCardHigherPosWinCard(tc, hc, Wnd, CardsPanel, TrumpID, LeadSuitID)
                    End If
                End If

                ' In a Wenz game with no pick yet, the panel is scanned for a non-U card of the
                ' lead suit that matches the lowest lead-suit card by text. The last match in
                ' panel order is kept.
                If TrumpID = 4 And SchmearCard Is Nothing Then
                    If PanelCards.Count > 0 Then
                        For i = 0 To PanelCards.Count - 1
                            If PanelCards.Item(i).CardType = LeadSuitID Then
                                If PanelCards.Item(i).CardShortName.Contains("U") = False And AllPlayers.GetLowestCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                                    If PanelCards.Item(i).ToString = AllPlayers.GetLowestCard(hc, LeadSuitID, TrumpID).ToString Then
                                        SchmearCard = PanelCards.Item(i)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' In a Wenz game won by our ace, a panel card matching FindThrowAwayCard is taken.
                ' FindThrowAwayCard is re-evaluated on every iteration.
                If TrumpID = 4 And SchmearCard Is Nothing And hc.TrickIsOur And tc.GetWinnerCard.CardValue = CardValue.Ace Then
                    If PanelCards.Count > 0 Then
                        For i = 0 To PanelCards.Count - 1
                            If PanelCards.Item(i).CardShortName.Contains("U") = False And FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID) IsNot Nothing Then
                                If PanelCards.Item(i).ToString = FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID).ToString Then
                                    SchmearCard = PanelCards.Item(i)
                                End If
                            End If
                        Next
                    End If
                End If

                ' Against an enemy winner in Wenz, any U that beats the winner is chosen, and a
                ' later qualifying U in the panel replaces an earlier one.
                If TrumpID = 4 And SchmearCard Is Nothing And hc.TrickIsOur = False Then
                    If PanelCards.Count > 0 Then
                        For i = 0 To PanelCards.Count - 1
                            If PanelCards.Item(i).CardShortName.Contains("U") Then
                                If tc.IsCardLower(tc.GetWinnerCard, PanelCards.Item(i)) Then
                                    SchmearCard = PanelCards.Item(i)
                                End If
                            End If
                        Next
                    End If
                End If

                ' The team and trick flags are recomputed again before the non-Wenz rules, which
                ' all read TrickIsOur.
                hc.GetTeam(hc, Wnd)
                hc.IsTrickOur(hc, Wnd)

                ' zweite Karte im Stich spielen
                ' kein Trumpf und kein BestCard gefunden
                If TrumpID <> 4 AndAlso SchmearCard Is Nothing Then
                    ' From trick 6 onward, when playing last into a trick worth under 12 points, a
                    ' throw-away card is returned at once. The called-ace checks below are
                    ' skipped, but FindThrowAwayCard already excludes the called ace's suit.
                    If Wnd.iTricks > 5 AndAlso Wnd.TrickState.CountCardsInTrick = 3 AndAlso Wnd.TrickState.GetPointsInTrick < 12 Then
                        If FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID) IsNot Nothing Then
                            SchmearCard = FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID)
                            Return SchmearCard
                        End If
                    End If
                    ' The declarer gets the same immediate throw-away in any trick, again only as
                    ' the last player and under 12 points.
                    If PlayerID = DeclarerID AndAlso Wnd.TrickState.CountCardsInTrick = 3 AndAlso Wnd.TrickState.GetPointsInTrick < 12 Then
                        If FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID) IsNot Nothing Then
                            SchmearCard = FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID)
                            Return SchmearCard
                        End If
                    End If
                End If

                ' Schmier = True ois schmieren
                If TrumpID <> 4 AndAlso SchmearCard Is Nothing Then
                    ' This is a schmear allowed by AIBase. A card equal to the called ace in both
                    ' suit and value is dropped afterwards.
                    If ai.IsToSchmearOK(Wnd, hc, LeadSuitID, TrumpID) Then
                        If AllPlayers.GetSchmear_ALL(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            SchmearCard = AllPlayers.GetSchmear_ALL(hc, LeadSuitID, TrumpID)
                        End If
                    End If
                    If SchmearCard IsNot Nothing Then
                        If SchmearCard.CardType = Wnd.RufAs.CardType AndAlso SchmearCard.CardValue = Wnd.RufAs.CardValue Then
                            SchmearCard = Nothing
                        End If
                    End If
                End If

                ' schmieren wenn wir Stichherr sind und die Karten auf sicher sind oder trumpfen
                If TrumpID <> 4 AndAlso SchmearCard Is Nothing Then
                    ' Precedence gives (three cards and ours) Or (two cards and ours and a winner
                    ' rated above 1000).
                    If Wnd.TrickState.CountCardsInTrick = 3 And hc.TrickIsOur Or Wnd.TrickState.CountCardsInTrick = 2 And hc.TrickIsOur And
                    Wnd.TrickState.GetWinnerCard.CardRatedValue > 1000 Then
                        If AllPlayers.GetSchmear_ALL(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            SchmearCard = AllPlayers.GetSchmear_ALL(hc, LeadSuitID, TrumpID)
                        End If
                    End If

                    ' niedrigsten Trumpf spielen wenn 3. Karte im Stich und Stichherr Gegner
                    If Wnd.TrickState.CountCardsInTrick = 3 And hc.TrickIsOur = False Then
                        If AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            If hc.GetHandNextHigherTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd) IsNot Nothing Then
                                SchmearCard = hc.GetHandNextHigherTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd)
                            End If
                        End If
                        If AllPlayers.GetTrumpSchmear_ALL(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            If Wnd.TrickState.IsCardLower(Wnd.TrickState.GetWinnerCard, AllPlayers.GetTrumpSchmear_ALL(hc, LeadSuitID, TrumpID)) Then
                                SchmearCard = AllPlayers.GetTrumpSchmear_ALL(hc, LeadSuitID, TrumpID)
                            End If
                        End If
                    ElseIf Wnd.TrickState.GetPointsInTrick > 15 And Wnd.TrickState.CountCardsInTrick < 3 Then
                        If hc.GetHandNextHigherTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd) IsNot Nothing Then
                            SchmearCard = hc.GetHandNextHigherTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd)
                        End If
                    End If

                    If SchmearCard IsNot Nothing Then
                        If SchmearCard.CardType = Wnd.RufAs.CardType AndAlso SchmearCard.CardValue = Wnd.RufAs.CardValue Then
                            SchmearCard = Nothing
                        End If
                    End If

                    ' niedrigen Nichtrumpf spielen wenn 2. Karte im Stich und Stichherr Gegner
                    ' höheren Nichtrumpf spielen wenn wir Stichherr sind
                    If SchmearCard Is Nothing And hc.TrickIsOur = False And ai.IsLeadSuitPlayedTwice(Wnd, LeadSuitID) = False Then
                        If AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                            If Wnd.TrickState.IsCardLower(Wnd.TrickState.GetWinnerCard, AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID)) Then
                                SchmearCard = AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID)
                            End If
                        End If
                        ' Trumpf wenn Gegner Stich oder eigenes Team
                        If SchmearCard Is Nothing Then SchmearCard = hc.GetHandNextHigherTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd)
                    End If

                    ' niedrigen Trumpf spielen wenn wir den Stich machen und Ausspiel kein Trumpf
                    If SchmearCard Is Nothing And hc.TrickIsOur And ai.IsLeadSuitPlayedTwice(Wnd, LeadSuitID) = False Then
                        If AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID) IsNot Nothing And Wnd.TrickState.GetWinnerCard.CardType = Wnd.RufAs.CardType Then
                            If Wnd.TrickState.IsCardLower(Wnd.TrickState.GetWinnerCard, AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID)) Then
                                SchmearCard = AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID)
                            End If
                        End If

                        If AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID) IsNot Nothing And Wnd.TrickState.GetWinnerCard.CardValue <> CardValue.Ace _
                            And Wnd.TrickState.GetWinnerCard.CardType <> TrumpID Then
                            If Wnd.TrickState.IsCardLower(Wnd.TrickState.GetWinnerCard, AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID)) Then
                                SchmearCard = AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID)
                            End If
                        End If

                        ' Trump Katze wenn wir Stich machen und wir Spielfarbe=7->10A Karte spielen und
                        ' Ausspiel ist kein Trumpf
                        If FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID) IsNot Nothing And Wnd.TrickState.GetWinnerCard.CardValue = CardValue.Ace Then
                            SchmearCard = FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID)
                        End If
                    End If

                    ' This guard runs after the trump rules so that none of them can hand over the
                    ' called ace.
                    If SchmearCard IsNot Nothing Then
                        If SchmearCard.CardType = Wnd.RufAs.CardType AndAlso SchmearCard.CardValue = Wnd.RufAs.CardValue Then
                            SchmearCard = Nothing
                        End If
                    End If
                End If

                ' Throw Away Card
                ' wenn >0 Karten im Stich liegen und
                ' wenn wir Stichherr sind und die Ausspielkarte >1000 ist
                If SchmearCard Is Nothing And Wnd.TrickState.CountCardsInTrick > 0 And
                hc.TrickIsOur And Wnd.TrickState.GetWinnerCard.CardRatedValue > 1000 Or
                SchmearCard Is Nothing And Wnd.TrickState.CountCardsInTrick > 0 And
                hc.TrickIsOur And Wnd.TrickState.GetWinnerCard.CardValue = CardValue.Ace Then
                    If FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID) IsNot Nothing Then
                        SchmearCard = FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID)
                    End If
                End If

                ' Throw Away Card
                ' wenn >0 Karten im Stich liegen und
                ' wenn wir Stichgegner sind und die Ausspielkarte >3000 ist
                If SchmearCard Is Nothing And Wnd.TrickState.CountCardsInTrick > 0 And
                    hc.TrickIsOur = False And Wnd.TrickState.GetWinnerCard.CardRatedValue > 3000 Then
                    ' Against an enemy winner rated above 3000, a low card is thrown away instead
                    ' of trying to beat it.
                    If FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID) IsNot Nothing Then
                        SchmearCard = FindThrowAwayCard(CardsPanel, TrumpID, Wnd, LeadSuitID)
                    End If
                End If

                ' niedrigen Trumpf spielen wenn wir den Stich machen und Ausspiel kein Trumpf
                If SchmearCard Is Nothing And
                    AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID) IsNot Nothing And ai.IsLeadSuitPlayedTwice(Wnd, LeadSuitID) = False _
                    And hc.TrickIsOur And Wnd.TrickState.GetWinnerCard.CardValue <> CardValue.Ace Then
                    ' On our trick with a non-ace winner, while the lead suit is not yet twice
                    ' played, a low trump that beats the winner is used.
                    If Wnd.TrickState.IsCardLower(Wnd.TrickState.GetWinnerCard, AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID)) Then
                        SchmearCard = AllPlayers.GetLowTrumpCard(hc, LeadSuitID, TrumpID)
                    End If
                End If

                ' After the lead suit has been played twice, with more than 5 points and before
                ' the last seat, a medium trump above the winner is tried.
                If SchmearCard Is Nothing And ai.IsLeadSuitPlayedTwice(Wnd, LeadSuitID) = True And
                    Wnd.TrickState.CountCardsInTrick < 3 And Wnd.TrickState.GetPointsInTrick > 5 Then
                    If hc.GetHandHigherMediumTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd) IsNot Nothing Then
                        If Wnd.TrickState.IsCardLower(Wnd.TrickState.GetWinnerCard, hc.GetHandHigherMediumTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd)) Then
                            If hc.GetHandHigherMediumTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd) IsNot Nothing Then
                                SchmearCard = hc.GetHandHigherMediumTrumpCard(TrumpID, Wnd.TrickState.GetWinnerCard, Wnd)
                            End If
                        End If
                    End If
                End If

                ' In Wenz, when the first card of the trick contains U or ♠♠, the last U in panel
                ' order overwrites every choice made above.
                If Wnd.sFirstCardCurrentTrick.Contains("U") Or Wnd.sFirstCardCurrentTrick.Contains("♠♠") Then
                    If PanelCards.Count > 0 And TrumpID = 4 Then
                        For i = 0 To PanelCards.Count - 1
                            If PanelCards.Item(i).CardShortName.Contains("U") Then
                                SchmearCard = PanelCards.Item(i)
                            End If
                        Next
                    End If
                End If

                If PanelCards.Count > 0 AndAlso SchmearCard Is Nothing Then
                    ' This is the final fallback. If it yields the called ace before trick 7, a
                    ' message is shown and ThrowAwayCardExCallAce supplies a substitute, which may
                    ' be Nothing. For example, iTricks 6 rejects the ace, while iTricks 7 keeps
                    ' it.
                    If AllPlayers.CaseFindCardIsNothing(hc, Wnd, CardsPanel, TrumpID, LeadSuitID) IsNot Nothing Then
                        SchmearCard = AllPlayers.CaseFindCardIsNothing(hc, Wnd, CardsPanel, TrumpID, LeadSuitID)
                    End If
                    If SchmearCard IsNot Nothing Then
                        If SchmearCard.CardType = Wnd.RufAs.CardType AndAlso SchmearCard.CardValue = Wnd.RufAs.CardValue _
                            AndAlso Wnd.iTricks < 7 Then
                            SchmearCard = Nothing
                            MessageBox.Show($"{Environment.NewLine}ACP 666 # Do not schmear CallAce !!")
                            If ThrowAwayCardExCallAce(CardsPanel, TrumpID, Wnd, LeadSuitID) IsNot Nothing Then
                                SchmearCard = ThrowAwayCardExCallAce(CardsPanel, TrumpID, Wnd, LeadSuitID)
                            End If
                        End If
                    End If
                End If

                PanelCards = Nothing
                Return SchmearCard

            Catch ex As Exception
                MessageBox.Show($"{Environment.NewLine}{ex.ToString}")
                Debug.Print($"Line # {New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber}" & Environment.NewLine &
                $"{Environment.NewLine}{ex.ToString()}")

                Exit Function
            End Try
        End Function

        ''' <summary>
        ''' Checks whether a found card passes the called-ace rule. A Nothing card gives False, and
        ''' a missing sRufAs gives True. In RufAs mode with a non-empty sRufAs, a non-ace card
        ''' always passes. An ace passes for the three listed lead-suit and sRufAs pairs, for any
        ''' suit other than Wnd.iRow, or once the called ace has been played. Any other mode, or an
        ''' empty sRufAs, falls through and returns the default False.
        ''' </summary>
        Public Function OptimizeSelection(FindCard As PlayingCard, PlayerID As Integer, DeclarerID As Integer, GameStatus As Object,
                                    sHandCards As Object, TrumpID As Integer, OptimizeMode As String, Wnd As MainWindow, LeadSuitID As Integer) As Boolean
            If FindCard Is Nothing Then Return False

            If Wnd.sRufAs Is Nothing Then
                ' OptimizeMode is passed ByVal, so this assignment is not seen by the caller.
                OptimizeMode = "Wenz"
                Return True
            Else
                If OptimizeMode = "RufAs" Then
                    If Wnd.sRufAs.Length > 0 Then
                        If FindCard.CardShortName.Contains("A") Then
                            If LeadSuitID = 2 And Wnd.sRufAs = "A ♠" Or LeadSuitID = 3 And Wnd.sRufAs = "A Ⴖ" Or LeadSuitID = 0 And Wnd.sRufAs = "A Ꚛ" Then
                                Return True
                            Else
                                If FindCard.CardType <> Wnd.iRow Then
                                    Return True
                                Else
                                    If Wnd.RufAs.IsAlreadyPlayed Then Return True
                                    Return False
                                End If
                            End If
                        Else
                            Return True
                        End If
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns True when the string contains any of 7, 8, 9, K, 10 or A anywhere. Nothing, or a
        ''' string with only O and U entries, gives False.
        ''' </summary>
        Public Function ContainsHandCardsStandardTrumps(sHandCards As String) As Boolean
            If sHandCards IsNot Nothing Then
                If sHandCards.Contains("7") Then Return True
                If sHandCards.Contains("8") Then Return True
                If sHandCards.Contains("9") Then Return True
                If sHandCards.Contains("K") Then Return True
                If sHandCards.Contains("10") Then Return True
                If sHandCards.Contains("A") Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns a low card to discard, or Nothing. Candidates are cards with no O or U in their
        ''' short name and ranks 7, 8, 9, K or 10, outside the lead suit, the trump suit and the
        ''' called ace's suit. The trick must already hold cards, and the lead must not be trump.
        ''' The last qualifying card in panel order is returned.
        ''' </summary>
        Public Function FindThrowAwayCard(CardsPanel As Object, TrumpID As Integer, Wnd As MainWindow, LeadSuitID As Integer) As PlayingCard
            Dim ShortCard As PlayingCard

            Dim PanelCards = CardsPanel.Items
            If PanelCards.Count > 0 Then
                For i = 0 To PanelCards.Count - 1
                    If PanelCards.Item(i).CardShortName.Contains("O") = False AndAlso PanelCards.Item(i).CardShortName.Contains("U") = False Then
                        If Wnd.TrickState.CountCardsInTrick > 0 Then
                            If PanelCards.Item(i).CardType <> LeadSuitID AndAlso
                                PanelCards.Item(i).CardType <> TrumpID AndAlso
                                PanelCards.Item(i).CardType <> Wnd.RufAs.CardType AndAlso
                                LeadSuitID <> TrumpID Then
                                If PanelCards.Item(i).CardShortName.Contains("7") Or
                                    PanelCards.Item(i).CardShortName.Contains("8") Or
                                PanelCards.Item(i).CardShortName.Contains("9") Or
                                PanelCards.Item(i).CardShortName.Contains("K") Or
                                PanelCards.Item(i).CardShortName.Contains("10") Then
                                    ShortCard = PanelCards.Item(i)
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            PanelCards = Nothing
            Return ShortCard
        End Function

        ''' <summary>
        ''' Like FindThrowAwayCard, but it skips cards whose value equals the called ace's value, so
        ''' no ace is returned when the called card is an ace. The suit check does not exclude the
        ''' called ace's suit, and the last qualifying card in panel order wins.
        ''' </summary>
        Public Function ThrowAwayCardExCallAce(CardsPanel As Object, TrumpID As Integer, Wnd As MainWindow, LeadSuitID As Integer) As PlayingCard
            Dim ShortCard As PlayingCard
            Dim PanelCards = CardsPanel.Items
            If PanelCards.Count > 0 Then
                For i = 0 To PanelCards.Count - 1
                    If PanelCards.Item(i).CardShortName.Contains("O") = False And PanelCards.Item(i).CardShortName.Contains("U") = False Then
                        If Wnd.TrickState.CountCardsInTrick > 0 Then
                            If PanelCards.Item(i).CardType <> LeadSuitID And PanelCards.Item(i).CardType <> TrumpID Then
                                If PanelCards.Item(i).CardValue <> Wnd.RufAs.CardValue Then
                                    If PanelCards.Item(i) IsNot Nothing Then
                                        ShortCard = CType(PanelCards.Item(i), PlayingCard)
                                    End If
                                    If PanelCards.Item(i).CardType <> Wnd.RufAs.CardType Then
                                        If PanelCards.Item(i) IsNot Nothing Then
                                            ShortCard = CType(PanelCards.Item(i), PlayingCard)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            PanelCards = Nothing
            If ShortCard IsNot Nothing Then Debug.Print("ACP 824 ThrowAwayCardExCallAce, " & ShortCard.CardShortName & ShortCard.CardSymbol)
            Return ShortCard

        End Function

        ''' <summary>
        ''' Passes through to the hand's non-trump string for the given trump.
        ''' </summary>
        Public Function NonTrumpCards(hand As HandCards, TrumpID As Integer) As String
            Return hand.GetHandExTrumpString(TrumpID)
        End Function

    End Class

End Namespace
