' Collects the cards played into one trick, tracks the winning card and its owner, counts trump
' cards and adds up points. AddCard is the entry point: it appends a card, then asks IsCardLower
' whether the new card beats the current winner. IsCardLower ranks both cards with
' PlayingCard.GetCardValue, using the first card in the trick as the led card. A CollectionChanged
' handler keeps Count in step with Cards. The PrevCard strings are only read here, never written.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace Models
Public Class TrickContent
    Inherits ObservableObject


    ''' <summary>
    ''' One-based position of the current winning card, written by CalcWinnerCard.
    ''' </summary>
    Private WinnerIndex As Integer = 0
    Private _points As Integer
    Private _countValue As Integer
    Private ReadOnly TrumpColor As Color
    Private ReadOnly GameType As GameMode

    Public Property Card1 As String
    Public Property Card2 As String
    Public Property Card3 As String
    Public Property Card4 As String

    Public Property WenzAs1stCard As Integer
    Public Property CurrentTrickWinner As Integer
    Public Property CountPlayedTrumpCards As Integer
    Public Property PlayerIdCard1 As Integer
    Public Property PlayerIdCard2 As Integer
    Public Property PlayerIdCard3 As Integer
    Public Property PlayerIdCard4 As Integer

    Public Property PrevCard1 As String
    Public Property PrevCard2 As String
    Public Property PrevCard3 As String
    Public Property PrevCard4 As String

    ''' <summary>
    ''' Trump and game mode are fixed for the trick's lifetime. startPlayer is accepted but not
    ''' stored.
    ''' </summary>
    Public Sub New(ByVal gameType As GameMode, ByVal trump As Color, Optional ByVal startPlayer As Integer = 0)
        Me.GameType = gameType
        Me.TrumpColor = trump

        ' Every Add, Remove and Clear refreshes Count and notifies bindings, including those made
        ' through RemoveCard and Reset.
        AddHandler Cards.CollectionChanged, AddressOf CardCollectionChanged

    End Sub


    Public Property GetWinnerCard As PlayingCard


    Private ReadOnly _Cards As New ObservableCollection(Of PlayingCard)
    Public ReadOnly Property Cards As ObservableCollection(Of PlayingCard)
        Get
            Return _Cards
        End Get
    End Property


    Private Sub CardCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        _countValue = Cards.Count
        Me.OnPropertyChanged("Count")
    End Sub


    ''' <summary>
    ''' CountPlayedTrumpCards, GetWinnerCard and CurrentTrickWinner keep their values.
    ''' </summary>
    Public Sub Reset()
        Cards.Clear()
        _points = 0
    End Sub


    Public Sub AddCard(ByVal card As PlayingCard)
        ' The same card instance cannot be added twice; trying it throws
        ' InvalidOperationException.
        If Cards.Contains(card) Then
            Throw New InvalidOperationException($"Trick already contains card {card}.")
        End If

        Cards.Add(card)
        ' CalcWinnerCard reads _countValue, so it must already match Cards before the winner is
        ' computed.
        _countValue = Cards.Count

        If _countValue = 0 Then
            WinnerIndex = -2
        End If


        If _countValue > 0 Then
            Call CalcWinnerCard(card)
            Call CalcCountPlayedTrumpCards(card)
        End If

    End Sub


    Public Sub RemoveCard(ByVal card As PlayingCard)
        Cards.Remove(card)
    End Sub


    Public ReadOnly Property CountCardsInTrick As Integer
        Get
            Return Cards.Count
        End Get
    End Property


    ''' <summary>
    ''' Updated before each Count notification, so like CountCardsInTrick it reflects Cards.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return _countValue
        End Get
    End Property


    ''' <summary>
    ''' The total is recalculated from the current cards on every read, so it follows RemoveCard and
    ''' Reset. For example, cards worth 11, 10, 0 and 0 give 21.
    ''' </summary>
    Public ReadOnly Property GetPointsInTrick As Integer
        Get
            _points = 0
            For Each item As PlayingCard In Cards
                _points += item.GetPoints
            Next
            Return _points
        End Get
    End Property


    Private Sub CalcCountPlayedTrumpCards(ByVal newCard As PlayingCard)
        ' A card counts as trump if it is an Under or an Over, or if its CardType name reads the
        ' same as the trump color's name. The counter only ever goes up.
        If newCard.CardValue = CardValue.Under Or newCard.CardValue = CardValue.Over Or
            newCard.CardType.ToString = TrumpColor.ToString Then
            Me.CountPlayedTrumpCards += 1
        End If
    End Sub


    ''' <summary>
    ''' The first card becomes the winner by default. A later card replaces it only if it ranks
    ''' strictly higher, so on a tie the earlier card keeps the trick; a new card ranked 37 against
    ''' a winner at 51 changes nothing.
    ''' </summary>
    Private Sub CalcWinnerCard(ByVal newCard As PlayingCard)
        If _countValue = 1 Then
            WinnerIndex = 1
            GetWinnerCard = Cards.Item(0)
            Me.CurrentTrickWinner = CInt(Cards.Item(0).CardOwner)
        End If

        'Nur wenn mehr als 1 Karte im Stich
        If _countValue > 1 Then

            'pruefe, ob die neue Karte hoeher als der bisher hoechsten Karte ist:
            If IsCardLower(GetWinnerCard, newCard) = True Then
                WinnerIndex = _countValue
                GetWinnerCard = newCard
                Me.CurrentTrickWinner = CInt(newCard.CardOwner)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Checks the four previous-trick strings only once PrevCard3 is set, and returns True if any
    ''' of them contains "O".
    ''' </summary>
    Public Function OnePrevCardContainsO() As Boolean
        If Me.PrevCard3 IsNot Nothing Then
            If Me.PrevCard1.Contains("O") = True Or Me.PrevCard2.Contains("O") = True Or Me.PrevCard3.Contains("O") = True Or Me.PrevCard4.Contains("O") = True Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Function OnePrevCardContainsU() As Boolean
        If Me.PrevCard3 IsNot Nothing Then
            If Me.PrevCard1.Contains("U") = True Or Me.PrevCard2.Contains("U") = True Or Me.PrevCard3.Contains("U") = True Or Me.PrevCard4.Contains("U") = True Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Picks a ranking mode from the game type's name, with Sauspiel as the default, and passes
    ''' Cards(0) as the led card. Returns True only if A ranks strictly below B. If either card is
    ''' Nothing, no Return runs and the result is False.
    ''' </summary>
    Public Function IsCardLower(ByVal newCardA As PlayingCard, ByVal newCardB As PlayingCard) As Boolean
        Dim selectedGameMode As GameMode = GameMode.Sauspiel
        If GameType.ToString = "AssenSpiel" Then selectedGameMode = GameMode.Sauspiel
        If GameType.ToString = "Solo" Then selectedGameMode = GameMode.Farbsolo
        If GameType.ToString = "Wenz" Then selectedGameMode = GameMode.Wenz

        If Not newCardA Is Nothing And Not newCardB Is Nothing Then
            If newCardA.GetCardValue(selectedGameMode, TrumpColor, Cards(0)) < newCardB.GetCardValue(selectedGameMode, TrumpColor, Cards(0)) Then
                Return True
            Else
                Return False
            End If

        End If

    End Function


End Class
End Namespace
