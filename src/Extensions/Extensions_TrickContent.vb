' Extension methods on TrickContent that pick or report cards for the current trick. Two of them
' scan the played cards in order, keep the index of the strongest so far using IsCardLower, and
' map that index to either the player ID or the card of that slot on MainWindow.TrickState.
' WenzCardHigherPosWinCard walks the items of a card panel, under trump ID 4 only, looking for a
' card that beats or matches the trick. GetDonationCard picks a non-trump card by its face from a
' hand string with one card per line.
Imports System.Runtime.CompilerServices
Imports System.Windows

Namespace Extensions
    Friend Module Extensions_TrickContent

        <Extension()>
        Public Function WenzCardHigherPosWinCard(tc As Models.TrickContent, hc As Models.HandCards, Wnd As MainWindow, CardsPanel As Object, TrumpID As Integer, LeadSuitID As Integer) As Models.PlayingCard
            Dim j
            Dim tempCard As Models.PlayingCard = Nothing    'Stores the card the ai player will play
            ' The winner card is turned into text here, so the Unter test below is a substring
            ' check for "U" on it, while the later strength comparison goes through tc.
            Dim sWinCard As String = Wnd.TrickState.GetWinnerCard.ToString
            Dim itm As Object

            ' Only trump ID 4 is handled; for any other TrumpID the panel is never read and
            ' Nothing is returned.
            If TrumpID = 4 Then 'Wenz
                Dim PanelCards As Object = CardsPanel.Items

                If PanelCards.Count > 0 Then
                    For j = 0 To PanelCards.Count - 1
                        ' While the current winner contains "U", only another Unter can be picked,
                        ' and only when LeadSuitID equals TrumpID.
                        If sWinCard.Contains("U") Then 'U = Unter
                            itm = PanelCards.Item(j)
                            If itm.CardShortName.Contains("U") AndAlso LeadSuitID = TrumpID Then
                                tempCard = CType(itm, Models.PlayingCard)
                                ' The first Unter in panel order that beats the current winner is
                                ' returned at once; a weaker one is cleared, so it cannot reach
                                ' the final return.
                                If tc.IsCardLower(tc.GetWinnerCard, tempCard) Then
                                    ' maximal card is next higher card
                                    Return tempCard
                                End If
                                tempCard = Nothing
                            End If
                        Else
                            ' Otherwise a lead-suit card that is not an Unter is kept only if its
                            ' text equals the hand's highest card in that suit. The loop does not
                            ' stop, so the last such match in panel order is the result, and
                            ' GetHighestCard runs twice for each candidate.
                            itm = PanelCards.Item(j)
                            If itm.CardType = LeadSuitID Then
                                If itm.CardShortName.Contains("U") = False And AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID) IsNot Nothing Then
                                    If (itm.ToString = AllPlayers.GetHighestCard(hc, LeadSuitID, TrumpID).ToString) Then
                                        tempCard = CType(itm, Models.PlayingCard)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                PanelCards = Nothing
            End If

            ' If no card is found, tempCard stays Nothing, so callers must handle a Nothing
            ' result.
            Return tempCard
        End Function

        ''' <summary>
        ''' Get the player of the highest card in the current trick, checking the cards in the order they were played
        ''' </summary>
        ''' <seealso cref="GetCurrentTrickWinnerCard"></seealso>
        <Extension()>
        Public Function GetCurrentTrickWinner(tc As Models.TrickContent, MyForm As MainWindow, nextMove As Integer) As Integer
            Try
                Dim iBest As Integer
                ' With zero or one card, iBest keeps its default of 0, so the first slot's player
                ' is reported.
                If MyForm.TrickState.CountCardsInTrick > 1 Then
                    iBest = 0
                    For i = 0 To MyForm.TrickState.CountCardsInTrick - 2
                        ' This is a running maximum: each next card is compared with the leader so
                        ' far and replaces it only when IsCardLower rates the leader lower.
                        ' Example with three cards: if card 2 beats card 1, iBest becomes 1, and
                        ' card 3 is then compared with card 2, not card 1.
                        If MyForm.TrickState.IsCardLower(MyForm.TrickState.Cards(iBest), MyForm.TrickState.Cards(i + 1)) Then
                            iBest = i + 1
                        End If
                    Next
                End If

                ' The index maps to the four fixed player slots; tc and nextMove are not read.
                If iBest = 0 Then Return MyForm.TrickState.PlayerIdCard1

                If iBest = 1 Then Return MyForm.TrickState.PlayerIdCard2

                If iBest = 2 Then Return MyForm.TrickState.PlayerIdCard3

                If iBest = 3 Then Return MyForm.TrickState.PlayerIdCard4

            Catch ex As Exception
                ' After the exception is shown and printed with a timestamp, the function ends
                ' without an explicit value, which for Integer is 0.
                MessageBox.Show(Environment.NewLine & DateAndTime.Now.ToString & "; " & ex.ToString)
                Debug.Print(Environment.NewLine & DateAndTime.Now.ToString & "; " & ex.ToString)
            End Try
        End Function


        <Extension()>
        Public Function GetDonationCard(tc As Models.TrickContent, hand As Models.HandCards, TrumpCardID As Integer) As String

            Dim sNonTrumpCards As String
            Dim line As String

            ' The non-trump cards arrive as one string with one card per line; Nothing skips every
            ' search and yields the fallback.
            sNonTrumpCards = hand.GetHandExTrumpString(TrumpCardID)

            If sNonTrumpCards IsNot Nothing Then

                ' Each pass splits the string again and strips CR and LF from every piece, so the
                ' matching works whichever of the two characters the split leaves behind.
                Dim lines() As String = sNonTrumpCards.Split(Environment.NewLine)

                ' The passes set the priority: the first line containing 10, then A, then K, then
                ' 9, 8 or 7. Example: for lines holding a King and an Ace, the Ace line is
                ' returned, because the A pass runs before the K pass.
                For Each theLine In lines
                    line = theLine
                    line = Replace(Replace(line, vbLf, ""), vbCr, "")
                    If line IsNot Nothing Then
                        If line.Contains("10") Then
                            Return line
                        End If
                    End If
                Next

                lines = sNonTrumpCards.Split(Environment.NewLine)

                For Each theLine In lines
                    line = theLine
                    line = Replace(Replace(line, vbLf, ""), vbCr, "")
                    If line IsNot Nothing Then
                        If line.Contains("A") Then
                            Return line
                        End If
                    End If
                Next

                lines = sNonTrumpCards.Split(Environment.NewLine)

                For Each theLine In lines
                    line = theLine
                    line = Replace(Replace(line, vbLf, ""), vbCr, "")
                    If line IsNot Nothing Then
                        If line.Contains("K") Then
                            Return line
                        End If
                    End If
                Next

                lines = sNonTrumpCards.Split(Environment.NewLine)

                For Each theLine In lines
                    line = theLine
                    line = Replace(Replace(line, vbLf, ""), vbCr, "")
                    ' In this last pass all three faces are tested on each line, so the first line
                    ' holding any of 9, 8 or 7 wins, not the lowest face in the hand.
                    If line IsNot Nothing Then
                        If line.Contains("9") Then
                            Return line
                        End If
                        If line.Contains("8") Then
                            Return line
                        End If
                        If line.Contains("7") Then
                            Return line
                        End If
                    End If
                Next

            End If
            ' "X " is returned when there is no non-trump string or no line matched any face.
            Return "X "
        End Function

        ''' <summary>
        ''' Bestimmung der jeweils höchsten Karte die am Tisch liegt 
        ''' Die Reihenfolge der Spielkarten Schellen, Herz, Grün, Eichel
        ''' </summary>
        ''' <seealso cref="GetCurrentTrickWinner"></seealso>
        <Extension()>
        Public Function GetCurrentTrickWinnerCard(tc As Models.TrickContent, MyForm As MainWindow) As String
            Try
                Dim iBest As Integer
                ' This is the same running-maximum scan as GetCurrentTrickWinner, but it returns
                ' the winning slot's card instead of its player.
                If MyForm.TrickState.CountCardsInTrick > 1 Then
                    iBest = 0
                    For i = 0 To MyForm.TrickState.CountCardsInTrick - 2
                        If MyForm.TrickState.IsCardLower(MyForm.TrickState.Cards(iBest), MyForm.TrickState.Cards(i + 1)) Then
                            iBest = i + 1
                        End If
                    Next
                End If

                If iBest = 0 Then Return MyForm.TrickState.Card1

                If iBest = 1 Then Return MyForm.TrickState.Card2

                If iBest = 2 Then Return MyForm.TrickState.Card3

                If iBest = 3 Then Return MyForm.TrickState.Card4

            Catch ex As Exception
                MessageBox.Show(Environment.NewLine & DateAndTime.Now.ToString & "; " & ex.ToString)
                Debug.Print(Environment.NewLine & DateAndTime.Now.ToString & "; " & ex.ToString)
            End Try
            ' Reached after an exception or when iBest is above 3, so callers must handle Nothing.
            Return Nothing
        End Function


    End Module
End Namespace
