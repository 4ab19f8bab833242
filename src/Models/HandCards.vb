' Holds one player's hand and answers the game logic's questions about it. Every Under and Over is
' treated as trump whatever its suit, so these cards never count as following a lead suit. The
' filtering methods return lists, counts or newline-separated strings. GetHandPlayableCards fills
' the shared _LOPC list and HandPlayableCardsCount, and GetCardTypeInfo derives HandHasCardType
' from them. GetTeam must run before IsTrickOur and NoEnemyComingAfter, because both branch on the
' team flags it sets.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.CompilerServices
Imports Schafkopf_OOP.Models

Namespace Models
    ''' <summary>
    ''' The Cards collection used throughout is inherited from CardsBase.
    ''' </summary>
    Public Class HandCards
        Inherits CardsBase
        Implements IDisposable

        Private nameValue As String
        Private trumpIdValue As Int32

        Public Sub New(iPlayerID As Integer)
            TrickIsOur = False
            Me.PlayerID = iPlayerID
        End Sub

        Private _PlayerID As Integer
        ''' <summary>
        ''' Written only by GetTeam, which always leaves them opposite and then copies them into the
        ''' public team properties.
        ''' </summary>
        Private _TeamDeclarer As Boolean
        Private _TeamOpponent As Boolean


        ''' <summary>
        ''' Every GetHandPlayableCards call reuses this one list instance, so a list a caller
        ''' received earlier is emptied and refilled by the next call.
        ''' </summary>
        Private _LOPC As New List(Of PlayingCard)

        ''' <summary>
        ''' These flags are outputs of the methods below: GetTeam sets the team flags, IsTrickOur
        ''' sets TrickIsOur, GetCardTypeInfo sets HandHasCardType and NoEnemyComingAfter sets
        ''' NoEnemyComingLater.
        ''' </summary>
        Public Property TrickIsOur As Boolean
        Public Property HandHasCardType As Boolean
        Public Property HandIsInTeamDeclarer As Boolean
        Public Property NoEnemyComingLater As Boolean
        Public Property HandIsInTeamOpponent As Boolean
        Public Property HandPlayableCardsCount As Integer

        Public Property Name As String
            Get
                Return Me.nameValue
            End Get
            Set(ByVal value As String)
                SetValue(nameValue, value, "Name")
            End Set
        End Property

        Public Property PlayerID As Integer
            Get
                Return Me._PlayerID
            End Get
            Set(ByVal value As Integer)
                SetValue(Me._PlayerID, value, "PlayerID")
            End Set
        End Property

        Public ReadOnly Property Count As Int32
            Get
                Return Cards.Count()
            End Get
        End Property

        ''' <summary>
        ''' Backed by trumpIdValue. Like Name and PlayerID, it raises PropertyChanged only when the value
        ''' differs.
        ''' </summary>
        Public Property TrumpID As Integer
            Get
                Return Me.trumpIdValue
            End Get
            Set(ByVal value As Integer)
                SetValue(Me.trumpIdValue, value, "TrumpID")
            End Set
        End Property

        Private Sub CardCollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            OnPropertyChanged("Count")
        End Sub

        ''' <summary>
        ''' Shadows rather than overrides, so a call made through a CardsBase reference reaches the
        ''' base Reset instead.
        ''' </summary>
        Public Shadows Sub Reset()
            Cards.Clear()
        End Sub

        Public Sub AddCard(card As PlayingCard)
            Cards.Add(card)
        End Sub

        Public Sub RemoveCard(card As PlayingCard)
            ' ObservableCollection.Remove returns False for a card that is not in the hand; the
            ' result is ignored, so that case does nothing.
            Cards.Remove(card)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            MyBase.Dispose()
        End Sub
        Public Function GetHandString() As String
            ' The local string hides the member name, which is why the loop needs Me.Cards; an
            ' empty hand yields an empty string.
            Dim Cards As String = ""
            For Each c As PlayingCard In Me.Cards
                Cards &= c.ToString & Environment.NewLine
            Next
            Return Cards
        End Function
        Public Function GetHandTrumpCards(TrumpCardID As Integer) As List(Of PlayingCard)
            Dim lit As New List(Of PlayingCard)
            For Each c As PlayingCard In Me.Cards
                ' A card is trump if its suit's numeric value equals TrumpCardID or it is any
                ' Under or Over; for example, with Heart as trump, Heart Seven and Acorn Over
                ' qualify but Spade Ten does not. Hand order is kept.
                If c.CardType = TrumpCardID Or c.CardValue = CardValue.Under Or c.CardValue = CardValue.Over Then
                    lit.Add(c)
                End If
            Next
            Return lit
        End Function
        ''' <summary>
        ''' Walks the trumps in hand order, keeping in c1 the latest one that beats WinnerCard by
        ''' TrickState.IsCardLower. A later beating trump that is lower than c1 is returned at once
        ''' if c1 is neither Ace nor Over. Otherwise the last beating trump is returned, or Nothing
        ''' when none beats.
        ''' </summary>
        Public Function GetHandNextHigherTrumpCard(TrumpCardID As Integer, WinnerCard As PlayingCard, wnd As MainWindow) As PlayingCard
            Dim c1 As PlayingCard = Nothing
            Dim HandTrumps As List(Of PlayingCard) = GetHandTrumpCards(TrumpCardID)
            For Each c As PlayingCard In HandTrumps
                If wnd.TrickState.IsCardLower(WinnerCard, c) Then
                    If wnd.TrickState.IsCardLower(c, c1) Then
                        If c1.CardValue <> CardValue.Ace AndAlso c1.CardValue.ToString <> "Over" Then
                            Return c
                        End If
                    End If
                    c1 = c
                End If
            Next
            Return c1
        End Function
        ''' <summary>
        ''' The first loop always leaves Medium as the last trump in hand order that beats
        ''' WinnerCard. The second loop returns the first beating Under instead, if the hand holds
        ''' one. Nothing is returned when no trump beats WinnerCard.
        ''' </summary>
        Public Function GetHandHigherMediumTrumpCard(TrumpCardID As Integer, WinnerCard As PlayingCard, wnd As MainWindow) As PlayingCard
            Dim UnderCard As PlayingCard = Nothing
            Dim Medium As PlayingCard = Nothing

            Dim HandTrumps As List(Of PlayingCard) = GetHandTrumpCards(TrumpCardID)
            For Each c As PlayingCard In HandTrumps
                If wnd.TrickState.IsCardLower(WinnerCard, c) Then
                    If wnd.TrickState.IsCardLower(c, Medium) Then
                        If Medium.CardValue <> CardValue.Ten AndAlso Medium.CardValue <> CardValue.Ace AndAlso Medium.CardValue.ToString <> "Over" Then
                            Medium = c
                        End If
                    End If
                    Medium = c
                End If
            Next

            For Each c As PlayingCard In HandTrumps
                If wnd.TrickState.IsCardLower(WinnerCard, c) And c.CardValue = CardValue.Under Then
                    If c.CardValue = CardValue.Under Then
                        UnderCard = c
                        Return c
                    Else
                        UnderCard = c
                    End If
                End If
            Next

            Return Medium
        End Function
        ''' <summary>
        ''' Unlike GetHandTrumpCards, this lists only cards of the trump suit and leaves out every
        ''' Under and Over.
        ''' </summary>
        Public Function GetHandTrumpString(TrumpCardID As Integer) As String
            Dim Cards As String = ""
            For Each c As PlayingCard In Me.Cards
                If c.CardType = TrumpCardID And c.CardValue <> CardValue.Under And c.CardValue <> CardValue.Over Then
                    Cards &= c.ToString & Environment.NewLine
                End If
            Next
            Return Cards
        End Function

        ''' <summary>
        ''' Counts within the hand passed in, not this one, by the same rule as GetHandTrumpCards;
        ''' Heart Seven, Acorn Over and Spade Ten with Heart as trump gives 2.
        ''' </summary>
        Public Function GetHandTrumpCount(hand As HandCards, TrumpCardID As Integer) As Integer
            Dim Count As Integer
            For Each c As PlayingCard In hand.Cards
                If c.CardType = TrumpCardID Or c.CardValue = CardValue.Under Or c.CardValue = CardValue.Over Then
                    Count += 1
                End If
            Next
            Return Count
        End Function
        ''' <summary>
        ''' Lists only plain cards outside the trump suit: cards of the trump suit and all Unders
        ''' and Overs are excluded.
        ''' </summary>
        Public Function GetHandExTrumpString(TrumpCardID As Integer) As String
            Dim Cards As String = ""
            For Each c As PlayingCard In Me.Cards
                If c.CardType <> TrumpCardID And c.CardValue <> CardValue.Under And c.CardValue <> CardValue.Over Then
                    Cards &= c.ToString & Environment.NewLine
                End If
            Next
            Return Cards
        End Function

        ''' <summary>
        ''' Reads the given hand but writes this object's _LOPC and HandPlayableCardsCount. It keeps
        ''' lead-suit cards other than Under and Over; for example, an Acorn lead against Acorn
        ''' Nine, Acorn Under and Heart Ten returns only Acorn Nine, with a count of 1.
        ''' </summary>
        Public Function GetHandPlayableCards(hand As HandCards, LeadSuitID As Integer) As List(Of PlayingCard)
            Dim i As Integer
            Dim Count As Integer = 0
            Dim c As Integer = _LOPC.Count
            For i = 1 To c
                Me._LOPC.Remove(_LOPC(0))
            Next
            For Each card As PlayingCard In hand.Cards
                If card.CardType = LeadSuitID And card.CardValue <> CardValue.Under And card.CardValue <> CardValue.Over Then
                    _LOPC.Add(card)
                    Count += 1
                End If
            Next
            HandPlayableCardsCount = Count

            Return Me._LOPC
        End Function
        Public Function GetHandPlayableCardsString(LeadSuitID As Integer) As String
            Dim Cards As String = ""
            For Each c As PlayingCard In Me.Cards
                If c.CardType = LeadSuitID And c.CardValue <> CardValue.Under And c.CardValue <> CardValue.Over Then
                    Cards &= c.ToString & Environment.NewLine
                End If
            Next
            Return Cards
        End Function
        Private _CardTypeID As Integer

        ''' <summary>
        ''' The suit that GetCardTypeInfo was last asked about.
        ''' </summary>
        Public Function GetCardType() As Integer
            Return _CardTypeID
        End Function
        ''' <summary>
        ''' Each GetHandPlayableCards call below refills _LOPC and HandPlayableCardsCount, so
        ''' afterwards they also describe LeadSuitID.
        ''' </summary>
        Public Sub GetCardTypeInfo(hand As HandCards, LeadSuitID As Integer)
            _CardTypeID = LeadSuitID
            ' GetHandPlayableCards never returns Nothing. HandHasCardType is set True when the
            ' lead suit is held and False when it is not.
            If GetHandPlayableCards(hand, LeadSuitID) IsNot Nothing Then
                If GetHandPlayableCards(hand, LeadSuitID).Count > 0 Then
                    HandHasCardType = True
                Else
                    HandHasCardType = False
                End If
            Else
                HandHasCardType = False
            End If
        End Sub
        ''' <summary>
        ''' In VB, And binds tighter than Or and neither short-circuits. A declarer-side hand owns
        ''' the trick when the declarer wins, or when the called ace is out and the co-player wins.
        ''' An opponent hand owns it when, after the called ace is out, the winner is none of
        ''' declarer, co-player and ace owner, or when the declarer loses in Solo or Wenz. With
        ''' neither team flag set, TrickIsOur keeps its old value.
        ''' </summary>
        Public Sub IsTrickOur(hc As HandCards, Wnd As MainWindow)
            If HandIsInTeamDeclarer Then
                If Wnd.TrickState.CurrentTrickWinner = Wnd.sk.declarer Or Wnd.RufAs.IsAlreadyPlayed And Wnd.TrickState.CurrentTrickWinner = Wnd.iCoSpieler Or Wnd.GameModus = GameMode.Solo And Wnd.TrickState.CurrentTrickWinner = Wnd.sk.declarer Then
                    TrickIsOur = True
                Else
                    TrickIsOur = False
                End If
            End If
            If HandIsInTeamOpponent Then
                If Wnd.RufAs.IsAlreadyPlayed And Wnd.TrickState.CurrentTrickWinner <> Wnd.sk.declarer And Wnd.TrickState.CurrentTrickWinner <> Wnd.iCoSpieler And Wnd.TrickState.CurrentTrickWinner <> Wnd.RufAs.CardOwner Or Wnd.GameModus = GameMode.Solo And Wnd.TrickState.CurrentTrickWinner <> Wnd.sk.declarer Or Wnd.GameModus = GameMode.Wenz And Wnd.TrickState.CurrentTrickWinner <> Wnd.sk.declarer Then
                    TrickIsOur = True
                Else
                    TrickIsOur = False
                End If
            End If
        End Sub
        Public Sub GetTeam(hc As HandCards, Wnd As MainWindow)
            ' Only in AssenSpiel, and only while no owner is recorded, does holding the called ace
            ' make this hand's PlayerID the owner; later calls keep the first owner.
            If Schafkopf_OOP.Extensions.AllPlayers.HasCard(hc, Wnd.RufAs.CardValue, Wnd.RufAs.CardType) Then
                If Wnd.GameModus = GameMode.AssenSpiel And Wnd.RufAs.CardOwner = CardOwner.NONE Then
                    Wnd.RufAs.CardOwner = Me.PlayerID
                End If
            End If
            ' This condition and the next are complements, so exactly one runs: hc is on the
            ' declarer side when its PlayerID matches the declarer, the co-player or the
            ' called-ace owner, and on the opponent side otherwise.
            If hc.PlayerID <> Wnd.sk.declarer And hc.PlayerID <> Wnd.iCoSpieler And hc.PlayerID <> Wnd.RufAs.CardOwner Then
                Me._TeamDeclarer = False
                Me._TeamOpponent = True
            End If

            If hc.PlayerID = Wnd.RufAs.CardOwner Or hc.PlayerID = Wnd.sk.declarer Or hc.PlayerID = Wnd.iCoSpieler Then
                Me._TeamOpponent = False
                Me._TeamDeclarer = True
            End If
            HandIsInTeamDeclarer = _TeamDeclarer
            HandIsInTeamOpponent = _TeamOpponent
        End Sub
        ''' <summary>
        ''' GameType is mapped by name: Solo to Farbsolo, Wenz to Wenz, and anything else to
        ''' Sauspiel. GetCardValue then recomputes every card's CardRatedValue, replacing the values
        ''' CardDeck.Reset assigned.
        ''' </summary>
        Public Sub RateCardValue(TrumpCardID As Integer, TrumpColor As Color, GameType As GameMode)
            Dim gm As GameMode = GameMode.Sauspiel
            If GameType.ToString = "Solo" Then
                gm = GameMode.Farbsolo
            End If
            If GameType.ToString = "Wenz" Then
                gm = GameMode.Wenz
            End If
            For Each c As PlayingCard In Cards
                c.CardRatedValue = c.GetCardValue(gm, TrumpColor, Nothing)
            Next
        End Sub
        ''' <summary>
        ''' Applies only in Solo or Wenz: for the declarer true when three cards lie, so that he plays
        ''' last; for an opponent true when the declarer played the first card of the trick. In
        ''' other modes the flag keeps its prior value.
        ''' </summary>
        Public Sub NoEnemyComingAfter(Wnd As MainWindow)
            ' Because And binds tighter than Or, this reads as (declarer and Solo) or (declarer
            ' and Wenz).
            If HandIsInTeamDeclarer And Wnd.GameModus = GameMode.Solo Or HandIsInTeamDeclarer And Wnd.GameModus = GameMode.Wenz Then
                If Wnd.TrickState.CountCardsInTrick = 3 Then
                    NoEnemyComingLater = True
                Else
                    NoEnemyComingLater = False
                End If
            End If

            If HandIsInTeamOpponent And Wnd.GameModus = GameMode.Solo Or HandIsInTeamOpponent And Wnd.GameModus = GameMode.Wenz Then
                If Wnd.TrickState.PlayerIdCard1 = Wnd.sk.declarer Then
                    NoEnemyComingLater = True
                Else
                    NoEnemyComingLater = False
                End If
            End If
        End Sub

    End Class

End Namespace
