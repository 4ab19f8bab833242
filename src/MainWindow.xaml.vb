' Runs one Schafkopf-style table in which South is played by clicking cards and North, East and
' West are played through AutoCardPlay. NewGame shuffles and deals, and the user then picks a
' declarer and contract; PlayCard_Click commits that choice through updateContract, which creates
' TrickState and TrickHistory. The card handlers need those objects, so a contract must be
' committed before any card is played. Each card then goes through card_Click for South or
' AutoPlaceCardOnTable for the others. Either path moves the card into the trick, logs it, sets
' the lead suit on a first card and advances nextMove. On every fourth card it calls tally, which
' scores the trick, makes the winner lead and, after eight tricks, records results and deals
' again.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Threading
Imports System.Threading.Thread
Imports System.Windows.Media.Animation
Imports Schafkopf_OOP.GameLogic
Imports Schafkopf_OOP.Extensions
Imports System.Collections
Imports System.Collections.Generic
Imports System.Security.Cryptography

Imports System.Diagnostics

Imports Schafkopf_OOP.Models

Partial Public Class MainWindow

    ''' <summary>
    ''' Shuffled and dealt by NewGame.
    ''' </summary>
    Public Property CardsDeck As CardDeck = New CardDeck

    ''' <summary>
    ''' Hand0 to Hand3 are seats 0 North, 1 East, 2 South and 3 West, matching both the CardOwner
    ''' set while dealing and the index into PlayersArr.
    ''' </summary>
    Public Property Hand0 As HandCards = New HandCards(0)
    Public Property Hand1 As HandCards = New HandCards(1)
    Public Property Hand2 As HandCards = New HandCards(2)
    Public Property Hand3 As HandCards = New HandCards(3)
    ''' <summary>
    ''' Hand4 holds the cards lying on the table for the trick on show; a count of 4 tells the next
    ''' play to clear the table first.
    ''' </summary>
    Public Property Hand4 As HandCards = New HandCards(4)

    ''' <summary>
    ''' TrickState holds the trick in progress, with a text and a seat for each of its four
    ''' positions. TrickHistory collects every finished trick plus the text of the last complete
    ''' one. Both are created only in updateContract, so they are Nothing until a contract is
    ''' committed, which is why NewGame checks them before Reset.
    ''' </summary>
    Public Property TrickState As TrickContent
    Public Property TrickHistory As TrickContent

    Public Property Trump_Color As Color

    Friend sk As Schafkopf
    ''' <summary>
    ''' Declared without a type, so it holds a boxed GameState; the play loops compare its ToString
    ''' with the member name "SpielAus".
    ''' </summary>
    Friend GameStatus
    ''' <summary>
    ''' Seat (0 to 3) whose card comes next; a played card's PlayerIdCardN is taken from it before
    ''' it advances, and tally sets it to the trick winner.
    ''' </summary>
    Dim nextMove As Integer = 0
    ''' <summary>
    ''' One-based count of cards played, where Mod 4 gives the position in the trick: 1 lead, 2, 3,
    ''' and 0 for the fourth card. Only button_Click resets it; after a full game of 8 tricks it
    ''' stands at 33, and 33 Mod 4 = 1, so the next card still counts as a lead.
    ''' </summary>
    Friend totalMove As Integer = 1
    Private msgCount As Integer = 0
    Private undoMove As Integer = 0
    Private sWenz, sOber As String
    Private blnLoaded As Boolean
    Friend iTricks As Integer
    Private tc As String
    Friend sFirstCardCurrentTrick As String
    Friend sRufAs As String
    Friend iRow As Integer
    Friend iCoSpieler As Integer
    ''' <summary>
    ''' Stands for the called ace in an AssenSpiel. updateContract sets its suit; whichever seat
    ''' plays an ace of that suit becomes its owner and co-player, and tally credits that seat's
    ''' tricks to the declarer side.
    ''' </summary>
    Friend RufAs As PlayingCard = New PlayingCard()
    ''' <summary>
    ''' Per-suit flags kept by SetCardsProps for plain-suit leads and cleared in NewGame.
    ''' </summary>
    Friend ShellsColor As PlayingCard = New PlayingCard()
    Friend HeartsColor As PlayingCard = New PlayingCard()
    Friend SpadesColor As PlayingCard = New PlayingCard()
    Friend AcornColor As PlayingCard = New PlayingCard()

    Public FirstCardInTrickWas As String
    Public GameOver As Boolean
    Public GameModus As GameMode
    Friend iTeamDeclarer As Integer
    Friend iTeamOpponent As Integer

    ''' <summary>
    ''' True while computer seats are playing, so that South's clicks are dropped; the play loops
    ''' clear it once South is to move.
    ''' </summary>
    Private processing As Boolean


    Friend bPlayHighestTrump As Boolean = True

    ''' <summary>
    ''' Running results seen from South's seat, shown in the end-of-game message.
    ''' </summary>
    Private iPlayedGames As Integer
    Private iWonGamesP2 As Integer
    Private iLostGamesP2 As Integer

    ''' <summary>
    ''' Puts one card control for each CardType and CardValue pair into CircDeck and sends the
    ''' Checked event of any toggle button inside it to OnCardSelected. sk must exist before myInit,
    ''' because myInit reads its arrays.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        For Each currentCardType As CardType In [Enum].GetValues(GetType(CardType))
            For Each currentCardNumber As CardValue In [Enum].GetValues(GetType(CardValue))
                Dim tempPict As New PlayingCard With {.CardType = currentCardType, .CardValue = currentCardNumber, .Height = 240, .Width = 160}
                Me.CircDeck.Children.Add(tempPict)
            Next
        Next
        ' when pkayer clicks on specifc card
        Me.CircDeck.AddHandler(Primitives.ToggleButton.CheckedEvent, New RoutedEventHandler(AddressOf OnCardSelected))
        cbxDeclarer.ToolTip = "Select Declarer"
        cbxDeclarer.Text = "Select Declarer"
        cbxContractSuit.ToolTip = "Select Game Type"
        sk = New Schafkopf()
        myInit()
    End Sub

    Private Sub myInit()
        Dim i As Integer
        ' Combo items are added in array order, so SelectedIndex doubles as the index into
        ' sk.suitRows; updateContract reads index 0 to 3 as a solo, 4 as Wenz and 5 to 7 as a
        ' called ace.
        For i = 0 To sk.suitContract.Length - 1
            cbxContractSuit.Items.Add(sk.suitContract(i))
        Next

        For i = 0 To sk.side.Length - 1
            cbxDeclarer.Items.Add(sk.side(i))
        Next
        newGameDrawCards()
    End Sub

    ''' <summary>
    ''' Resets all per-game state, rotates the dealer, deals the shuffled deck and puts the combo
    ''' boxes back to their unselected entries. Play cannot start until PlayCard_Click commits a
    ''' contract.
    ''' </summary>
    Sub NewGame()
        Dim PlayersArr As HandCards() = {Hand0, Hand1, Hand2, Hand3}

        ' Blocks South's card clicks until PlayCard_Click clears the flag when South is to move.
        processing = True


        ' A new game must forget which suits were led, or SetCardsProps would report a suit as led
        ' twice from the first lead on.
        ShellsColor.IsAlreadyPlayed = False
        ShellsColor.IsPlayedTwice = False
        HeartsColor.IsAlreadyPlayed = False
        HeartsColor.IsPlayedTwice = False
        SpadesColor.IsAlreadyPlayed = False
        SpadesColor.IsPlayedTwice = False
        AcornColor.IsAlreadyPlayed = False
        AcornColor.IsPlayedTwice = False

        CircDeck.Children.Clear()

        CardsDeck.Reset()
        Hand0.Reset()
        Hand1.Reset()
        Hand2.Reset()
        Hand3.Reset()
        Hand4.Reset()
        If TrickState IsNot Nothing Then
            TrickState.Reset()
        End If
        If TrickHistory IsNot Nothing Then
            TrickHistory.Reset()
        End If

        CenterPanel.Children.Clear()

        iTeamDeclarer = 0
        iTeamOpponent = 0

        HistoryTextBox.Text = "Trick History: " + Environment.NewLine

        sRufAs = ""
        RufAs.CardOwner = CardOwner.NONE
        RufAs.CardType = -1
        sk.iCoSpieler = -1
        ' Dealer rotates one seat per game and wraps from 4 to 0 (3 becomes 4, then 0). nextMove
        ' and leadPlayer take the dealer's seat, so the dealer plays the first card.
        sk.iGeber += 1
        If sk.iGeber = 4 Then sk.iGeber = 0
        nextMove = sk.iGeber
        updateTurnToMoveMessage(sk.iGeber)
        sk.leadPlayer = sk.iGeber
        ' With SpielAus set, the play loops stop at once, so no seat plays before a contract
        ' exists.
        GameStatus = GameState.SpielAus

        ' cbxContractSuit_SelectionChanged ignores index 8, so the play button stays disabled
        ' until the user picks a real contract.
        cbxDeclarer.SelectedIndex = 4
        cbxContractSuit.SelectedIndex = 8
        PlayCard.IsEnabled = False

        labelTrumpLead.Content = "        "
        labelTrumpcard.Content = "Display for Game Type"
        CardsDeck.Shuffle()
        Dim tempCard As New PlayingCard

        Dim i As Integer = 0
        Dim playerid As Integer = 0

        ' Cards go out round-robin by position: card i goes to seat i Mod 4, so cards 0, 4, 8 go
        ' to North and cards 2, 6, 10 to South.
        For Each tempCard In CardsDeck.Cards
            ' Every card gets the click handler, but card_Click only acts on cards owned by South.
            AddHandler tempCard.Click, AddressOf card_Click

            playerid = i Mod 4

            If playerid = 0 Then
                tempCard.CardOwner = CardOwner.North
                Hand0.AddCard(tempCard)
            End If

            If playerid = 1 Then
                tempCard.CardOwner = CardOwner.East
                Hand1.AddCard(tempCard)
            End If

            If playerid = 2 Then
                tempCard.CardOwner = CardOwner.South
                Hand2.AddCard(tempCard)
            End If

            If playerid = 3 Then
                tempCard.CardOwner = CardOwner.West
                Hand3.AddCard(tempCard)
            End If

            i += 1
        Next

        ' Hands are rated with Heart and Sauspiel only for the first sorted display;
        ' updateContract rates them again with the chosen contract.
        Hand0.RateCardValue(1, Color.Heart, GameMode.Sauspiel)
        Hand0.SortByDescending(CardSorter.CardSortType.KindOnly)

        Hand1.RateCardValue(1, Color.Heart, GameMode.Sauspiel)
        Hand1.SortByDescending(CardSorter.CardSortType.KindOnly)

        Hand2.RateCardValue(1, Color.Heart, GameMode.Sauspiel)
        Hand2.SortByDescending(CardSorter.CardSortType.KindOnly)

        Hand3.RateCardValue(1, Color.Heart, GameMode.Sauspiel)
        Hand3.SortByDescending(CardSorter.CardSortType.KindOnly)

        ' when pkayer clicks on specifc card
        CircDeck.RemoveHandler(Primitives.ToggleButton.CheckedEvent, New RoutedEventHandler(AddressOf OnCardSelected))
        CircDeck.AddHandler(Primitives.ToggleButton.CheckedEvent, New RoutedEventHandler(AddressOf OnCardSelected))

        Dim j As Integer
        ' updateContract dims the North and West panels during play; a new deal makes them fully
        ' visible again.
        For j = 0 To Panel0.Children.Count - 1
            Panel0.Children.Item(j).Opacity = 1
        Next j

        For j = 0 To Panel3.Children.Count - 1
            Panel3.Children.Item(j).Opacity = 1
        Next j
        ' Marks the Acorn Over held by the first seat found, then leaves the method as soon as
        ' such a seat is found.
        For i = 0 To 3
            If PlayersArr(i).HasCard(CardValue.Over, CardType.Acorn) Then
                PlayersArr(i).FindCard(CardValue.Over, CardType.Acorn).IsHighestPlayableTrumpCard = True
                Exit Sub
            End If
        Next

        CardsDeck.Cards.Clear()
    End Sub

    Private _selectedCard As PlayingCard

    ''' <summary>
    ''' Keeps at most one card raised: the previously selected card is unchecked and dropped to
    ''' z-index 0, and the new one is checked and lifted to 1 so it draws over its neighbours.
    ''' </summary>
    Private Sub OnCardSelected(ByVal sender As Object, ByVal args As RoutedEventArgs)
        If _selectedCard IsNot Nothing Then
            _selectedCard.IsChecked = False
            Panel.SetZIndex(_selectedCard, 0)
        End If
        _selectedCard = TryCast(args.OriginalSource, PlayingCard)
        If _selectedCard IsNot Nothing Then
            _selectedCard.IsChecked = True
            Panel.SetZIndex(_selectedCard, 1)

        End If
    End Sub

    ''' <summary>
    ''' b is the same list object as argArr, so the input is shuffled in place and also returned. a
    ''' is a copy from which each chosen item is removed, so every item is placed exactly once.
    ''' </summary>
    Public Function ShuffleArray(ByVal argArr As ArrayList) As ArrayList
        Dim n As Integer
        Dim a As New ArrayList(argArr)
        Dim b As ArrayList = argArr

        ' The For bound is evaluated once, so the loop runs the original count of times even
        ' though a shrinks. For three items, the picks come from 3, then 2, then 1 remaining.
        For i As Integer = 0 To a.Count - 1
            n = RandomNumber(a.Count)
            b(i) = a.Item(n)
            a.RemoveAt(n)
        Next

        a = Nothing
        Return b

    End Function


    ''' <summary>
    ''' Returns a value from 0 to argMax - 1, using four of the five random bytes as a signed Int32;
    ''' an argMax of zero or less throws.
    ''' </summary>
    Private Function RandomNumber(ByVal argMax As Integer) As Integer
        Dim rng As New RNGCryptoServiceProvider
        Dim arr(4) As Byte
        Dim iSeed, n As Integer

        If argMax <= 0 Then Throw New Exception
        rng.GetBytes(arr)
        iSeed = BitConverter.ToInt32(arr, 0)
        ' Mod keeps the sign of the dividend, so a seed of -7 with argMax 3 gives -1, which the
        ' next step turns into 1.
        n = iSeed Mod argMax
        If n < 0 Then n = 0 - n
        Return n

    End Function

    Private Sub button_Click(sender As Object, e As RoutedEventArgs) Handles button.Click
        ' A new deal is allowed only before the first trick is scored (iTricks 0) or after all 8
        ' tricks; otherwise the running game is kept.
        If iTricks > 7 Or iTricks = 0 Then
            CenterPanel.Children.Clear()
            Hand4.Reset()
            totalMove = 1
            NewGame()
        Else
            MessageBox.Show("You cannot break a running game!")
        End If
    End Sub

    ''' <summary>
    ''' Plays South's clicked card into the trick, then lets the computer seats that follow play
    ''' until South is to move again or the game ends.
    ''' </summary>
    Private Sub card_Click(ByVal sender As Object, e As EventArgs)
        Dim AutoCards As GameLogic.AutoCardPlay = New GameLogic.AutoCardPlay(sk.trumpCard, Me)

        Dim ListBoxes As Object = New ListBox() {ListBox0, ListBox1, ListBox2, ListBox3}
        Dim PlayersArr As HandCards() = {Hand0, Hand1, Hand2, Hand3}

        Try
            ' Clicks on cards of other seats fall through and do nothing.
            If sender.CardOwner = CardOwner.South Then

                ' Drops the click while computer seats are still playing or once the game is over,
                ' and sets processing so a second click cannot start another pass.
                If processing Or GameOver Then
                    Exit Sub
                End If
                processing = True


                ' A finished trick stays on show until the next card is played; it is cleared here
                ' so the new card starts an empty table.
                If CenterPanel.Children.Count = 4 Or Hand4.Cards.Count = 4 Then
                    CenterPanel.Children.Clear()
                    Hand4.Reset()

                    HistoryTextBox.AppendText(Environment.NewLine + "-----------------------" + Environment.NewLine)
                End If

                ' Remove Card from trick
                Panel2.Children.Remove(sender)
                TrickState.AddCard(sender)
                sender.IsAlreadyPlayed = True


                Extensions.SetCards(Me, TrickHistory, sender.CardType, sender.CardValue)

                Dim StrCardTypeSymbol As String
                Dim StrCardValue As String
                Dim StrOwner As String

                ' History symbols per suit; these are the same symbols updateContract uses for the
                ' called ace.
                If sender.CardType = CardType.Ring Then
                    StrCardTypeSymbol = "Ꚛ"
                End If
                If sender.CardType = CardType.Heart Then
                    StrCardTypeSymbol = "♥"
                End If

                If sender.CardType = CardType.Spade Then
                    StrCardTypeSymbol = "♠"
                End If

                If sender.CardType = CardType.Acorn Then
                    StrCardTypeSymbol = "Ⴖ"
                End If

                ' Values other than Under, Over, King and Ace keep the text of the enum's numeric
                ' value; the four face cards are replaced by letters.
                StrCardValue = sender.CardValue

                If sender.CardValue = CardValue.Under Then
                    StrCardValue = "U"
                End If

                If sender.CardValue = CardValue.Over Then
                    StrCardValue = "O"
                End If

                If sender.CardValue = CardValue.King Then
                    StrCardValue = "K"
                End If

                If sender.CardValue = CardValue.Ace Then
                    StrCardValue = "A"
                End If

                ' The extra spaces after East and West line up the history column.
                If sender.CardOwner = CardOwner.North Then
                    StrOwner = "North"
                End If

                If sender.CardOwner = CardOwner.East Then
                    StrOwner = "East   "
                End If

                If sender.CardOwner = CardOwner.South Then
                    StrOwner = "South"
                End If

                If sender.CardOwner = CardOwner.West Then
                    StrOwner = "West  "
                End If

                ' In an AssenSpiel, South playing an ace of the called suit makes South the
                ' co-player (seat 2), whose tricks tally then counts for the declarer.
                If sender.CardType = RufAs.CardType AndAlso sender.CardShortName = "A" Then
                    If GameModus = GameMode.AssenSpiel Then
                        RufAs.IsAlreadyPlayed = True
                        RufAs.CardOwner = CardOwner.South
                        iCoSpieler = 2
                    End If
                End If

                ' Outside an AssenSpiel no seat may count as the called ace's owner in tally.
                If Not GameModus = GameMode.AssenSpiel Then
                    RufAs.CardOwner = CardOwner.NONE
                End If
                HistoryTextBox.AppendText(Environment.NewLine + StrOwner + ": " + StrCardTypeSymbol + " " + StrCardValue)
                HistoryTextBox.ScrollToEnd()

                sender.IsAlreadyPlayed = True
                ' The card leaves South's hand and joins the table pile.
                If sender.CardOwner = CardOwner.South Then Hand2.RemoveCard(sender)
                Hand4.AddCard(sender)

                ' Pumps pending window messages so the card shows on the table before the short
                ' pause.
                System.Windows.Forms.Application.DoEvents()
                Sleep(250)

                If TrickHistory.PrevCard4 Is Nothing Then TrickHistory.PrevCard4 = "Unknown"
                ' These copies run before the fourth card's text is stored in TrickState.Card4
                ' below, so the fourth card's own text is copied.
                If totalMove Mod 4 = 0 Then TrickHistory.PrevCard1 = TrickState.Card1
                If totalMove Mod 4 = 0 Then TrickHistory.PrevCard2 = TrickState.Card2
                If totalMove Mod 4 = 0 Then TrickHistory.PrevCard3 = TrickState.Card3
                If totalMove Mod 4 = 0 Then TrickHistory.PrevCard4 = StrCardValue & " " & StrCardTypeSymbol

                ' Each position's text is written at its own place in the trick; a lead also
                ' clears the texts and seats left over from the previous trick.
                If totalMove Mod 4 = 1 Then TrickState.Card1 = StrCardValue & " " & StrCardTypeSymbol
                If totalMove Mod 4 = 1 Then
                    TrickState.Card2 = Nothing
                    TrickState.Card3 = Nothing
                    TrickState.Card4 = Nothing
                    TrickState.PlayerIdCard2 = -1
                    TrickState.PlayerIdCard3 = -1
                    TrickState.PlayerIdCard3 = -1
                    ' Only the leading card feeds SetCardsProps, so its flags record suit leads,
                    ' not every card of a suit.
                    SetCardsProps(sender)
                End If

                If totalMove Mod 4 = 2 Then TrickState.Card2 = StrCardValue & " " & StrCardTypeSymbol
                If totalMove Mod 4 = 3 Then TrickState.Card3 = StrCardValue & " " & StrCardTypeSymbol
                If totalMove Mod 4 = 0 Then TrickState.Card4 = StrCardValue & " " & StrCardTypeSymbol

                ' The seat stored for each position is still the current nextMove, because
                ' nextMove advances only further down.
                If totalMove Mod 4 = 1 Then TrickState.PlayerIdCard1 = nextMove
                If totalMove Mod 4 = 2 Then TrickState.PlayerIdCard2 = nextMove
                If totalMove Mod 4 = 3 Then TrickState.PlayerIdCard3 = nextMove
                If totalMove Mod 4 = 0 Then TrickState.PlayerIdCard4 = nextMove


                ' On a lead, sets the suit that later cards must follow. Outside a Wenz, Unders
                ' and Overs are trump, so leading one sets leadSuit to the trump suit; in a Wenz
                ' only Unders do.
                If totalMove Mod 4 = 1 Then
                    sWenz = ""
                    sOber = ""
                    If sender.CardValue = CardValue.Under Or sender.CardValue = CardValue.Over Then

                        If sk.trumpCardSuit <> "Wenz" Then
                            If totalMove Mod 4 = 1 Then sk.leadSuit = sk.trumpCard
                        End If
                    Else

                        sk.leadSuit = sender.CardType
                    End If

                    ' In a Wenz an Over is a plain card: an Over of Spade led there skips the
                    ' first branch and sets leadSuit to Spade here.
                    If sender.CardValue = CardValue.Under Then

                        If sk.trumpCardSuit = "Wenz" Then
                            If totalMove Mod 4 = 1 Then sk.leadSuit = sk.trumpCard
                        End If

                    Else
                        If sk.trumpCardSuit = "Wenz" Then
                            sk.leadSuit = sender.CardType
                        End If

                    End If

                    ' Shows the lead suit's name from the same sk.suitRows table that was used to
                    ' fill the contract list.
                    labelTrumpLead.Content = "Trump or Lead: " + sk.suitRows(sk.leadSuit)
                End If


                ' Both calls work on the hand of the seat that just played, before nextMove moves
                ' on.
                PlayersArr(nextMove).GetTeam(PlayersArr(nextMove), Me)
                PlayersArr(nextMove).IsTrickOur(PlayersArr(nextMove), Me)
                ' Turn passes clockwise by seat number, with 3 wrapping to 0.
                nextMove = (nextMove + 1) Mod 4

                updateTurnToMoveMessage(nextMove)


                ' The fourth card completes the trick. tally scores it and sets nextMove to the
                ' winner; the trick's cards are then moved into TrickHistory and TrickState is
                ' emptied for the next lead.
                If totalMove Mod 4 = 0 Then

                    tally()

                    For Each tempCard In TrickState.Cards
                        tempCard.IsAlreadyPlayed = True
                        TrickHistory.AddCard(tempCard)
                    Next
                    Extensions.GetPlayedTrumpsCount(TrickHistory, sk.trumpCard)
                    TrickState.Reset()
                    ' Same value TrickWinnerID returns when no position matches.
                    TrickState.CurrentTrickWinner = -2

                    GameStatus = GameState.FirstCardInTrick
                    Sleep(500)
                Else
                    GameStatus = GameState.AnotherCardInTrick
                End If

                totalMove += 1

                Dim j As Integer

                ' Walks seats 0 to 3 once. A seat is asked to choose a card only if it is nextMove
                ' at that step, and the pass stops when South is to move or the game state is
                ' SpielAus.
                For j = 0 To 3
                    If GameStatus.ToString = "SpielAus" Then
                        Exit Sub
                    End If
                    If nextMove = 2 Then

                        ' Clearing processing before returning is what lets South's next click
                        ' through.
                        processing = False
                        If nextMove = 2 Then Exit Sub
                    End If
                    If nextMove = j Then AutoCards.SelectCard(PlayersArr(nextMove), nextMove, sk.declarer, GameStatus, ListBoxes(nextMove), sk.trumpCard, Nothing, Me, sk.leadSuit)

                    ' Any computer seat other than North that plays marks the trick as already
                    ' started.
                    If nextMove = j AndAlso j > 0 Then GameStatus = GameState.AnotherCardInTrick

                Next
                processing = False
            End If

        Catch ex As Exception
            MessageBox.Show($"{Environment.NewLine}{ex.ToString}")
            Debug.Print($"{Environment.NewLine}{ex.ToString}")
            ' Clears processing so that an error does not leave South locked out of play.
            processing = False

        End Try
    End Sub

    ''' <summary>
    ''' Puts the contract controls back to their unselected entries and zeroes scores and the round
    ''' counter.
    ''' </summary>
    Private Sub newGameDrawCards()

        cbxDeclarer.SelectedIndex = 4
        cbxContractSuit.SelectedIndex = 8
        PlayCard.IsEnabled = False
        sFirstCardCurrentTrick = String.Empty
        sk.declarerScore = 0
        sk.defenderScore = 0
        sk.round = 1
        msgCount = 0
        updateTurnToMoveMessage(sk.iGeber)

    End Sub

    ''' <summary>
    ''' Scores the trick that just got its fourth card, hands the lead to its winner and, once 8
    ''' tricks are done, records the result and deals again.
    ''' </summary>
    Private Sub tally()

        Dim winningCard As Integer

        iTricks += 1
        GameStatus = GameState.FirstCardInTrick
        ' Except in a Wenz, trump is read again from the combo box. In an AssenSpiel
        ' updateContract has already moved it to index 1, so this read gives trumpCard 1 again.
        If Equals(sk.trumpCardSuit, "Wenz") Then
        Else
            sk.trumpCardSuit = sk.suitRows(cbxContractSuit.SelectedIndex)
            sk.trumpCard = cbxContractSuit.SelectedIndex
        End If

        ' Precondition: TrickState holds all four cards of the trick.
        winningCard = Me.winningCard

        Dim points As Integer
        points = 0
        points = TrickState.GetPointsInTrick
        sk.declarerScore += 1
        sk.defenderScore += 1
        GameStatus = GameState.FirstCardInTrick

        ' In an AssenSpiel a trick counts for the declarer side if it was won by the declarer, by
        ' the co-player or by whoever played the called ace; in a Solo or Wenz only the declarer's
        ' own tricks count.
        If GameModus = GameMode.AssenSpiel Then

            If sk.declarer = winningCard Or iCoSpieler = winningCard Or RufAs.CardOwner = winningCard Then
                iTeamDeclarer = iTeamDeclarer + points
            Else
                iTeamOpponent = iTeamOpponent + points
            End If
        End If

        If GameModus = GameMode.Solo Or GameModus = GameMode.Wenz Then

            If sk.declarer = winningCard Then
                iTeamDeclarer = iTeamDeclarer + points
            Else
                iTeamOpponent = iTeamOpponent + points
            End If
        End If

        HistoryTextBox.AppendText(Environment.NewLine + "sk.leadSuit = " + sk.leadSuit.ToString + Environment.NewLine + Environment.NewLine + Environment.NewLine + "points: " & points & Environment.NewLine & "points TeamDeclarer: " & iTeamDeclarer & Environment.NewLine & "points TeamOpponent: " & iTeamOpponent & Environment.NewLine & Environment.NewLine + "TrickState.CountPlayedTrumpCards: " + TrickState.CountPlayedTrumpCards.ToString)
        HistoryTextBox.ScrollToEnd()

        ' The trick winner leads the next trick.
        sk.leadPlayer = winningCard
        nextMove = winningCard

        updateTurnToMoveMessage(nextMove)

        sk.round += 1
        If iTricks > 7 Then
            GameOver = True
        End If

        If iTricks > 7 Then
            GameStatus = GameState.SpielAus

            iPlayedGames += 1
            ' The declarer side needs more than 60 points, while the other side wins with 60 or
            ' more; at 60 to 60 South wins only when sitting with the opponents.
            If iTeamDeclarer > 60 And sk.declarer = 2 Then
                iWonGamesP2 += 1
            End If

            If iTeamDeclarer > 60 And iCoSpieler = 2 Then
                iWonGamesP2 += 1
            End If

            If iTeamOpponent > 59 And Not sk.declarer = 2 And Not iCoSpieler = 2 Then
                iWonGamesP2 += 1
            End If

        End If

        If iTricks > 7 Then
            ' iPlayedGames is at least 1 here, so the division gives a percentage; for example 3
            ' wins in 4 games shows 75.
            MessageBox.Show("Game Over - iTricks: " + iTricks.ToString + Environment.NewLine + "TeamDeclarer = " + iTeamDeclarer.ToString + Environment.NewLine + "TeamOpponent = " + iTeamOpponent.ToString + Environment.NewLine + "PlayedGames: " + iPlayedGames.ToString + Environment.NewLine + "Won Games: " + ((iWonGamesP2 / iPlayedGames) * 100).ToString + " %")
        End If

        ' Deals the next game right away, so a finished game leaves no trick on the table for the
        ' caller.
        If iTricks > 7 Then NewGame()

    End Sub

    ''' <summary>
    ''' Returns the seat that won the trick. The method walks the positions in order, keeps the best
    ''' card so far and replaces it whenever TrickState.IsCardLower says the current best is beaten
    ''' by the next card. The winning position is then mapped to its seat.
    ''' </summary>
    Private Function winningCard() As Integer
        Dim currentWinner As Integer
        currentWinner = 0
        Dim currentPosition As Integer

        ' Reads four cards by position, so TrickState must hold a full trick.
        Dim SC As PlayingCard() = {TrickState.Cards(0), TrickState.Cards(1), TrickState.Cards(2), TrickState.Cards(3)}
        Dim iPlayer As Integer

        winningCard = -1

        currentWinner = 0

        ' Example: if position 2 beats position 0 and position 3 does not beat position 2, then
        ' currentWinner ends at 2 and the seat comes from PlayerIdCard3.
        For currentPosition = 0 To TrickState.CountCardsInTrick - 2
            If TrickState.IsCardLower(SC(currentWinner), SC(currentPosition + 1)) Then
                currentWinner = currentPosition + 1
            End If
        Next

        HistoryTextBox.AppendText(Environment.NewLine + Environment.NewLine + "winningCard: " + SC(currentWinner).ToString)
        If currentWinner = 0 Then iPlayer = TrickState.PlayerIdCard1
        If currentWinner = 1 Then iPlayer = TrickState.PlayerIdCard2
        If currentWinner = 2 Then iPlayer = TrickState.PlayerIdCard3
        If currentWinner = 3 Then iPlayer = TrickState.PlayerIdCard4
        HistoryTextBox.AppendText(Environment.NewLine + "winner: " + iPlayer.ToString)


        winningCard = iPlayer

    End Function

    ''' <summary>
    ''' Seats outside 0 to 3 leave the label unchanged.
    ''' </summary>
    Private Sub updateTurnToMoveMessage(ByVal iPlayer As Integer)
        If iPlayer = 0 Then label1.Content = " Waiting for Card from Player:  North"
        If iPlayer = 1 Then label1.Content = " Waiting for Card from Player:  East"
        If iPlayer = 2 Then label1.Content = " Waiting for Card from Player:  South"
        If iPlayer = 3 Then label1.Content = " Waiting for Card from Player:  West"
    End Sub

    ''' <summary>
    ''' Commits the chosen contract, then lets the computer seats play from the dealer onward until
    ''' South is to move, and only then clears processing.
    ''' </summary>
    Private Sub PlayCard_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles PlayCard.Click

        ' PlayCard is disabled after updateContract because updateContract may change the contract
        ' combo, and that change enables the button again through its selection handler.
        updateContract(False)
        PlayCard.IsEnabled = False

        GameStatus = GameState.FirstCardInTrick

        Dim AutoCardsCB As GameLogic.AutoCardPlay = New GameLogic.AutoCardPlay(sk.trumpCard, Me)
        Dim ListBoxesCB As Object = New ListBox() {ListBox0, ListBox1, ListBox2, ListBox3}
        Dim PlayersArrCB As HandCards() = {Hand0, Hand1, Hand2, Hand3}

        Dim i As Integer
        ' Same one-pass loop as in card_Click, starting from the dealer's seat set by
        ' updateContract.
        For i = 0 To 3
            If GameStatus.ToString = "SpielAus" Then Debug.Print("Main 574 - SpielAus")
            If GameStatus.ToString = "SpielAus" Then

                Exit Sub
            End If
            If nextMove = 2 Then
                processing = False
                If nextMove = 2 Then Exit Sub
            End If
            If nextMove = i Then AutoCardsCB.SelectCard(PlayersArrCB(nextMove), nextMove, sk.declarer, GameStatus, ListBoxesCB(nextMove), sk.trumpCard, Nothing, Me, sk.leadSuit)
            If nextMove = i AndAlso i > 0 Then GameStatus = GameState.AnotherCardInTrick

        Next
        processing = False
        System.Threading.Thread.Sleep(200)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Turns the chosen contract and declarer into game state: mode, trump, called ace, fresh trick
    ''' objects and re-rated hands. It then dims the North and West panels.
    ''' </summary>
    Private Sub updateContract(ByVal aiLogic As Boolean)

        GameOver = False

        sRufAs = ""
        RufAs.CardShortName = "A"
        RufAs.CardValue = CardValue.Ace
        RufAs.IsAlreadyPlayed = False

        ' SelectedIndex is used directly as the contract number: 0 to 3 is a Solo, 4 a Wenz, 5 to
        ' 7 an AssenSpiel with a called ace.
        sk.trumpCard = cbxContractSuit.SelectedIndex
        RufAs.CardOwner = CardOwner.NONE
        iCoSpieler = -1
        sk.iCoSpieler = -1

        iTricks = 0

        If sk.trumpCard > 4 Then GameModus = GameMode.AssenSpiel
        If sk.trumpCard = 4 Then GameModus = GameMode.Wenz
        If sk.trumpCard < 4 Then GameModus = GameMode.Solo

        ' A Solo's trump colour is derived from its index: index 2 gives 2 * 100 + 100 = 300.
        If sk.trumpCard < 4 Then Trump_Color = (cbxContractSuit.SelectedIndex * 100) + 100
        If sk.trumpCard > 4 Then Trump_Color = Color.Heart

        ' Fresh objects for each contract, so no cards or texts carry over from an earlier game.
        TrickState = New TrickContent(GameModus, Trump_Color, 0)

        TrickHistory = New TrickContent(GameModus, Trump_Color, 0)

        TrickState.CurrentTrickWinner = -2

        ' For a called-ace contract, the ace's suit is taken from the index (5 Acorn, 6 Spade, 7
        ' Ring). Trump then switches to Heart by moving the combo to index 1 and setting trumpCard
        ' to 1, which tally later reads back.
        If sk.trumpCard > 4 Then
            sk.trumpCardSuit = sk.suitRows(sk.trumpCard)

            If sk.trumpCard = 5 Then
                iRow = 3
                sRufAs = "A Ⴖ"
                RufAs.CardType = CardType.Acorn
                RufAs.CardSymbol = "Ⴖ"
            End If

            If sk.trumpCard = 6 Then
                iRow = 2
                sRufAs = "A ♠"
                RufAs.CardType = CardType.Spade
                RufAs.CardSymbol = "♠"
            End If
            If sk.trumpCard = 7 Then
                iRow = 0
                sRufAs = "A Ꚛ"
                RufAs.CardType = CardType.Ring
                RufAs.CardSymbol = "Ꚛ"
            End If

            cbxContractSuit.SelectedIndex = 1
            labelTrumpcard.Content = "♥"

            sk.trumpCard = 1

        Else
            sk.trumpCardSuit = sk.suitRows(sk.trumpCard)

        End If

        labelTrumpcard.Content = sk.trumpCardSuit
        labelTrumpLead.Content = sk.trumpCardSuit

        ' The declarer is the seat index picked in the declarer combo, and the dealer's seat plays
        ' first.
        sk.declarer = cbxDeclarer.SelectedIndex
        nextMove = sk.iGeber
        sk.leadPlayer = sk.iGeber


        updateTurnToMoveMessage(sk.iGeber)


        Extensions.ResetCardsProperties(TrickHistory)

        ' Hands are rated with the same formula as a Solo's trump colour, so a called-ace contract
        ' (trumpCard 1) uses 1 * 100 + 100 = 200.
        Hand0.RateCardValue(1, sk.trumpCard * 100 + 100, GameModus)
        Hand0.SortByDescending(CardSorter.CardSortType.KindOnly)

        Hand1.RateCardValue(1, sk.trumpCard * 100 + 100, GameModus)
        Hand1.SortByDescending(CardSorter.CardSortType.KindOnly)

        Hand2.RateCardValue(1, sk.trumpCard * 100 + 100, GameModus)
        Hand2.SortByDescending(CardSorter.CardSortType.KindOnly)

        Hand3.RateCardValue(1, sk.trumpCard * 100 + 100, GameModus)
        Hand3.SortByDescending(CardSorter.CardSortType.KindOnly)


        Dim j As Integer

        ' North and West cards are faded almost to invisible during play; AutoPlaceCardOnTable
        ' makes each one opaque again when it is played.
        For j = 0 To Panel0.Children.Count - 1
            Panel0.Children.Item(j).Opacity = 0.021
        Next

        For j = 0 To Panel3.Children.Count - 1
            Panel3.Children.Item(j).Opacity = 0.021
        Next

    End Sub

    Private Sub cbxContractSuit_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbxContractSuit.SelectionChanged

        ' Index 8 is the entry that NewGame and newGameDrawCards select, so only a real contract
        ' choice enables the play button.
        If cbxContractSuit.SelectedIndex = 8 Then Exit Sub
        PlayCard.IsEnabled = True

    End Sub

    ''' <summary>
    ''' Plays a card chosen for any seat (PlayerID) and follows the same steps as card_Click, but
    ''' without South's click guard. It ends with the same one-pass loop, which also returns when
    ''' South is to move; it leaves processing alone, and card_Click or PlayCard_Click clear it when
    ''' their own pass reaches South.
    ''' </summary>
    Public Sub AutoPlaceCardOnTable(CurrentCard As PlayingCard, PlayerID As Integer)
        Dim AutoCards As GameLogic.AutoCardPlay = New GameLogic.AutoCardPlay(sk.trumpCard, Me)
        Dim ListBoxes As Object = New ListBox() {ListBox0, ListBox1, ListBox2, ListBox3}
        Dim PlayersArr As HandCards() = {Hand0, Hand1, Hand2, Hand3}
        If CenterPanel.Children.Count = 4 Or Hand4.Cards.Count = 4 Then
            CenterPanel.Children.Clear()
            Hand4.Reset()

            HistoryTextBox.AppendText(Environment.NewLine + "-----------------------" + Environment.NewLine)
        End If
        System.Threading.Thread.Sleep(500)
        System.Windows.Forms.Application.DoEvents()

        If CurrentCard Is Nothing Then MessageBox.Show("ACP 666 CurrentCard = Nothing, PlayerID: " + PlayerID.ToString)
        ' Undoes the fading that updateContract applies to North and West cards.
        CurrentCard.Opacity = 1

        ' The seat number is stored as the called ace's owner, and tally compares that owner
        ' directly with the winning seat.
        If CurrentCard.CardType = RufAs.CardType AndAlso CurrentCard.CardShortName = "A" Then
            If GameModus = GameMode.AssenSpiel Then
                RufAs.IsAlreadyPlayed = True
                RufAs.CardOwner = PlayerID
                iCoSpieler = PlayerID
            End If
        End If

        If Not GameModus = GameMode.AssenSpiel Then
            RufAs.CardOwner = CardOwner.NONE
        End If

        ' Removes the card from the hand matching its owner, which is the PlayersArr index with
        ' the same seat number.
        If CurrentCard.CardOwner = CardOwner.North Then PlayersArr(0).RemoveCard(CurrentCard)
        If CurrentCard.CardOwner = CardOwner.East Then PlayersArr(1).RemoveCard(CurrentCard)
        If CurrentCard.CardOwner = CardOwner.South Then PlayersArr(2).RemoveCard(CurrentCard)
        If CurrentCard.CardOwner = CardOwner.West Then PlayersArr(3).RemoveCard(CurrentCard)

        TrickState.AddCard(CurrentCard)

        If CurrentCard IsNot Nothing Then Hand4.AddCard(CurrentCard)

        CurrentCard.IsAlreadyPlayed = True


        Extensions.SetCards(Me, TrickHistory, CurrentCard.CardType, CurrentCard.CardValue)

        System.Windows.Forms.Application.DoEvents()
        System.Threading.Thread.Sleep(500)
        Dim StrCardTypeSymbol As String
        Dim StrCardValue As String
        Dim StrOwner As String

        If CurrentCard IsNot Nothing Then


            If CurrentCard.CardType = CardType.Ring Then
                StrCardTypeSymbol = "Ꚛ"
            End If
            If CurrentCard.CardType = CardType.Heart Then
                StrCardTypeSymbol = "♥"
            End If

            If CurrentCard.CardType = CardType.Spade Then
                StrCardTypeSymbol = "♠"
            End If

            If CurrentCard.CardType = CardType.Acorn Then
                StrCardTypeSymbol = "Ⴖ"
            End If

            StrCardValue = CurrentCard.CardValue

            If CurrentCard.CardValue = CardValue.Under Then
                StrCardValue = "U"
            End If

            If CurrentCard.CardValue = CardValue.Over Then
                StrCardValue = "O"
            End If

            If CurrentCard.CardValue = CardValue.King Then
                StrCardValue = "K"
            End If

            If CurrentCard.CardValue = CardValue.Ace Then
                StrCardValue = "A"
            End If

            If CurrentCard.CardOwner = CardOwner.North Then
                StrOwner = "North"
            End If

            If CurrentCard.CardOwner = CardOwner.East Then
                StrOwner = "East   "
            End If

            If CurrentCard.CardOwner = CardOwner.South Then
                StrOwner = "South"
            End If

            If CurrentCard.CardOwner = CardOwner.West Then
                StrOwner = "West  "
            End If
        End If
        HistoryTextBox.AppendText(Environment.NewLine + StrOwner + ": " + StrCardTypeSymbol + " " + StrCardValue)
        HistoryTextBox.ScrollToEnd()

        ' Before the first trick is complete, this makes PrevTrick_Click show "Unknown" instead of
        ' saying that there is no previous trick.
        If TrickHistory.PrevCard4 Is Nothing Then TrickHistory.PrevCard4 = "Unknown"

        If totalMove Mod 4 = 0 Then TrickHistory.PrevCard1 = TrickState.Card1
        If totalMove Mod 4 = 0 Then TrickHistory.PrevCard2 = TrickState.Card2
        If totalMove Mod 4 = 0 Then TrickHistory.PrevCard3 = TrickState.Card3
        If totalMove Mod 4 = 0 Then TrickHistory.PrevCard4 = StrCardValue & " " & StrCardTypeSymbol

        If totalMove Mod 4 = 1 Then TrickState.Card1 = StrCardValue & " " & StrCardTypeSymbol
        If totalMove Mod 4 = 1 Then


            TrickState.Card2 = Nothing
            TrickState.Card3 = Nothing
            TrickState.Card4 = Nothing
            TrickState.PlayerIdCard2 = -1
            TrickState.PlayerIdCard3 = -1
            TrickState.PlayerIdCard3 = -1
            SetCardsProps(CurrentCard)
        End If

        If totalMove Mod 4 = 2 Then TrickState.Card2 = StrCardValue & " " & StrCardTypeSymbol
        If totalMove Mod 4 = 3 Then TrickState.Card3 = StrCardValue & " " & StrCardTypeSymbol
        If totalMove Mod 4 = 0 Then TrickState.Card4 = StrCardValue & " " & StrCardTypeSymbol

        If totalMove Mod 4 = 1 Then TrickState.PlayerIdCard1 = nextMove
        If totalMove Mod 4 = 2 Then TrickState.PlayerIdCard2 = nextMove
        If totalMove Mod 4 = 3 Then TrickState.PlayerIdCard3 = nextMove
        If totalMove Mod 4 = 0 Then TrickState.PlayerIdCard4 = nextMove


        If totalMove Mod 4 = 1 Then
            sWenz = ""
            sOber = ""
            If CurrentCard.CardValue = CardValue.Under Or CurrentCard.CardValue = CardValue.Over Then

                If sk.trumpCardSuit <> "Wenz" Then
                    If totalMove Mod 4 = 1 Then sk.leadSuit = sk.trumpCard
                End If
            Else

                sk.leadSuit = CurrentCard.CardType
            End If

            If CurrentCard.CardValue = CardValue.Under Then

                If sk.trumpCardSuit = "Wenz" Then
                    If totalMove Mod 4 = 1 Then sk.leadSuit = sk.trumpCard
                End If

            Else
                If sk.trumpCardSuit = "Wenz" Then
                    sk.leadSuit = CurrentCard.CardType
                End If

            End If

            labelTrumpLead.Content = "Trump or Lead: " + sk.suitRows(sk.leadSuit)
        End If


        PlayersArr(nextMove).GetTeam(PlayersArr(nextMove), Me)
        PlayersArr(nextMove).IsTrickOur(PlayersArr(nextMove), Me)
        nextMove = (nextMove + 1) Mod 4

        updateTurnToMoveMessage(nextMove)

        If totalMove Mod 4 = 0 Then

            tally()

            For Each tempCard In TrickState.Cards
                tempCard.IsAlreadyPlayed = True
                TrickHistory.AddCard(tempCard)

            Next
            TrickState.Reset()
            Extensions.GetPlayedTrumpsCount(TrickHistory, sk.trumpCard)
            TrickState.CurrentTrickWinner = -2

            GameStatus = GameState.FirstCardInTrick
        Else
            GameStatus = GameState.AnotherCardInTrick
        End If


        totalMove += 1


        Dim j As Integer

        ' South's turn ends the pass without touching processing.
        For j = 0 To 3
            If GameStatus.ToString = "SpielAus" Then

                Exit Sub
            End If
            If nextMove = 2 Then
                If nextMove = 2 Then Exit Sub
            End If
            If nextMove = j Then AutoCards.SelectCard(PlayersArr(nextMove), nextMove, sk.declarer, GameStatus, ListBoxes(nextMove), sk.trumpCard, Nothing, Me, sk.leadSuit)
            If nextMove = j AndAlso j > 0 Then GameStatus = GameState.AnotherCardInTrick

        Next
    End Sub

    ''' <summary>
    ''' Maps a trick position from 0 to 3 to the seat that played it; any other value, including the
    ''' -2 used for no winner yet, returns -2.
    ''' </summary>
    Public Function TrickWinnerID(CurrentTrickWinner As Integer) As Integer

        If CurrentTrickWinner = 0 Then Return TrickState.PlayerIdCard1
        If CurrentTrickWinner = 1 Then Return TrickState.PlayerIdCard2
        If CurrentTrickWinner = 2 Then Return TrickState.PlayerIdCard3
        If CurrentTrickWinner = 3 Then Return TrickState.PlayerIdCard4
        Return -2

    End Function

    Private Sub PrevTrick_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles PrevTrick.Click

        ' The refusal message appears only while TrickHistory is Nothing or no card has been
        ' played yet; after the first card, the texts saved from the last complete trick are shown
        ' joined together.
        If TrickHistory?.PrevCard4 IsNot Nothing Then
            MessageBox.Show(TrickHistory.PrevCard1 + TrickHistory.PrevCard2 + TrickHistory.PrevCard3 + TrickHistory.PrevCard4)
        Else : MessageBox.Show("There is no previous Trick for this game.")
        End If

    End Sub

    ''' <summary>
    ''' Called for each leading card. It records, per suit, whether that suit has been led once
    ''' (IsAlreadyPlayed) or again later (IsPlayedTwice); Unders and Overs are left out.
    ''' </summary>
    Private Sub SetCardsProps(sender As Object)

        ' The twice check runs before the once flag is set, so the first lead of a suit sets only
        ' IsAlreadyPlayed. For example, a Ring seven led in one trick and a Ring king led in a
        ' later trick set IsPlayedTwice.
        If ShellsColor.IsAlreadyPlayed = True Then
            If sender.CardType = CardType.Ring Then
                If Not sender.CardValue = CardValue.Under Then
                    If Not sender.CardValue = CardValue.Over Then
                        ShellsColor.IsPlayedTwice = True
                    End If
                End If
            End If
        End If

        If sender.CardType = CardType.Ring Then
            If Not sender.CardValue = CardValue.Under Then
                If Not sender.CardValue = CardValue.Over Then
                    ShellsColor.IsAlreadyPlayed = True
                End If
            End If
        End If


        If HeartsColor.IsAlreadyPlayed = True Then
            If sender.CardType = CardType.Heart Then
                If Not sender.CardValue = CardValue.Under Then
                    If Not sender.CardValue = CardValue.Over Then
                        HeartsColor.IsPlayedTwice = True
                    End If
                End If
            End If
        End If

        If sender.CardType = CardType.Heart Then
            If Not sender.CardValue = CardValue.Under Then
                If Not sender.CardValue = CardValue.Over Then
                    HeartsColor.IsAlreadyPlayed = True
                End If
            End If
        End If

        If SpadesColor.IsAlreadyPlayed = True Then
            If sender.CardType = CardType.Spade Then
                If Not sender.CardValue = CardValue.Under Then
                    If Not sender.CardValue = CardValue.Over Then
                        SpadesColor.IsPlayedTwice = True
                    End If
                End If
            End If
        End If

        If sender.CardType = CardType.Spade Then
            If Not sender.CardValue = CardValue.Under Then
                If Not sender.CardValue = CardValue.Over Then
                    SpadesColor.IsAlreadyPlayed = True
                End If
            End If
        End If

        If AcornColor.IsAlreadyPlayed = True Then
            If sender.CardType = CardType.Acorn Then
                If Not sender.CardValue = CardValue.Under Then
                    If Not sender.CardValue = CardValue.Over Then
                        AcornColor.IsPlayedTwice = True
                    End If
                End If
            End If
        End If

        If sender.CardType = CardType.Acorn Then
            If Not sender.CardValue = CardValue.Under Then
                If Not sender.CardValue = CardValue.Over Then
                    AcornColor.IsAlreadyPlayed = True

                End If
            End If
        End If

    End Sub


End Class
