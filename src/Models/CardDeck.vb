' Models a deck of playing cards as an observable, ordered collection in which index 0 is the top
' and the last index is the bottom. The constructor hooks the collection's change event before
' calling Reset, so the initial fill and every later add, remove, move or clear raise
' PropertyChanged for Count. Every draw goes through DrawCardAt for range checking. Shuffle and
' both Sort overloads compute a new order in a separate list and apply it with ReorderCards, which
' moves items within the same collection rather than replacing it.
Imports System
Imports System.Collections
Imports System.Collections.Specialized
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Namespace Models
    Public Class CardDeck
        Inherits ObservableObject
        Implements IDisposable

        Public Sub New()
            AddHandler Cards.CollectionChanged, AddressOf CardCollectionChanged
            Reset()
        End Sub

        Private ReadOnly _Cards As New ObservableCollection(Of PlayingCard)()
        Public ReadOnly Property Cards As ObservableCollection(Of PlayingCard)
            Get
                Return Me._Cards
            End Get
        End Property

        Public ReadOnly Property Count As Int32
            Get
                Return Cards.Count()
            End Get
        End Property

        Private Sub CardCollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            ' Raised for every kind of change, including Move, so reordering also reports Count
            ' even though the number of cards stays the same.
            OnPropertyChanged("Count")
        End Sub
        ''' <summary>
        ''' Fills the deck with a full set of playing cards.
        ''' </summary>
        Public Sub Reset()
            ' Clearing first lets Reset rebuild a full deck after cards were drawn or added, with
            ' nothing left over from the previous contents.
            Cards.Clear()

            ' One card is made for each pairing of a CardType member with a CardValue member;
            ' suits form the outer loop, so each suit's cards stay adjacent in enum order.
            For Each s As CardType In [Enum].GetValues(GetType(CardType))
                For Each v As CardValue In [Enum].GetValues(GetType(CardValue))
                    Dim c As New PlayingCard()
                    c.CardType = s
                    c.CardValue = v
                    c.Height = 130
                    c.Width = 84
                    If c.CardType = CardType.Ring Then
                        c.CardSymbol = "Ꚛ"
                    End If
                    If c.CardType = CardType.Heart Then
                        c.CardSymbol = "♥"
                    End If
                    If c.CardType = CardType.Spade Then
                        c.CardSymbol = "♠"
                    End If
                    If c.CardType = CardType.Acorn Then
                        c.CardSymbol = "Ⴖ"
                    End If

                    If c.CardType = CardType.Ring Then
                        c.Color = Color.Ring
                    End If
                    If c.CardType = CardType.Heart Then
                        c.Color = Color.Heart
                    End If
                    If c.CardType = CardType.Spade Then
                        c.Color = Color.Spade
                    End If
                    If c.CardType = CardType.Acorn Then
                        c.Color = Color.Acorn
                    End If
                    ' The short name defaults to the enum member's name and becomes a single
                    ' letter only for Under, Over, King and Ace; for example, the Ace of Heart
                    ' ends up with symbol ♥, Color.Heart, short name A and rated value 11.
                    c.CardShortName = c.CardValue.ToString
                    If c.CardValue = CardValue.Under Then
                        c.CardShortName = "U"
                    End If
                    If c.CardValue = CardValue.Over Then
                        c.CardShortName = "O"
                    End If
                    If c.CardValue = CardValue.King Then
                        c.CardShortName = "K"
                    End If
                    If c.CardValue = CardValue.Ace Then
                        c.CardShortName = "A"
                    End If
                    ' Rated values are Under 2, Over 3, King 4, Ace 11, and Seven through Ten
                    ' their face numbers.
                    If c.CardValue = CardValue.Under Then
                        c.CardRatedValue = 2
                    End If
                    If c.CardValue = CardValue.Over Then
                        c.CardRatedValue = 3
                    End If
                    If c.CardValue = CardValue.King Then
                        c.CardRatedValue = 4
                    End If

                    If c.CardValue = CardValue.Seven Then
                        c.CardRatedValue = 7
                    End If
                    If c.CardValue = CardValue.Eight Then
                        c.CardRatedValue = 8
                    End If
                    If c.CardValue = CardValue.Nine Then
                        c.CardRatedValue = 9
                    End If
                    If c.CardValue = CardValue.Ten Then
                        c.CardRatedValue = 10
                    End If
                    If c.CardValue = CardValue.Ace Then
                        c.CardRatedValue = 11
                    End If
                    Cards.Add(c)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Removes the card at the given index from the deck and returns it.
        ''' </summary>
        Public Function DrawCardAt(index As Integer) As PlayingCard
            ' Any index outside 0 to Count - 1 is refused, so on an empty deck top, bottom and
            ' random draws all throw ArgumentOutOfRangeException.
            If index < 0 OrElse index >= Count Then
                Throw New ArgumentOutOfRangeException("index")
            End If

            ' The card is read before removal because RemoveAt shifts every later card down by
            ' one.
            Dim card As PlayingCard = Cards(index)
            Cards.RemoveAt(index)
            Return card
        End Function

        ''' <summary>
        ''' Removes the top card from the deck and returns it.
        ''' </summary>
        Public Function DrawTopCard() As PlayingCard
            Return DrawCardAt(0)
        End Function

        ''' <summary>
        ''' Removes the bottom card from the deck and returns it.
        ''' </summary>
        Public Function DrawBottomCard() As PlayingCard
            Return DrawCardAt(Count - 1)
        End Function

        ''' <summary>
        ''' Removes a random card from the deck and returns it.
        ''' </summary>
        Public Function DrawRandomCard() As PlayingCard
            Dim randomGenerator As New Random()
            ' Next(Count) yields a value from 0 to Count - 1; with Count 0 it yields 0, which
            ' DrawCardAt then rejects.
            Dim index As Integer = randomGenerator.[Next](Count)
            Return DrawCardAt(index)
        End Function

        ''' <summary>
        ''' Adds the given card to the top of the deck.
        ''' </summary>
        Public Sub AddCardOnTop(card As PlayingCard)
            ' Contains uses PlayingCard's equality, so a card already present is refused and this
            ' method never adds it twice.
            If Cards.Contains(card) Then
                Throw New InvalidOperationException(String.Format("Deck already contains card {0}.", card))
            End If

            ' Inserting at 0 makes this card the next one DrawTopCard returns.
            Cards.Insert(0, card)
        End Sub

        ''' <summary>
        ''' Adds the given card to the bottom of the deck.
        ''' </summary>
        Public Sub AddCardOnBottom(card As PlayingCard)
            ' Same duplicate rule as AddCardOnTop, but the card goes to the last index, where
            ' DrawBottomCard takes it.
            If Cards.Contains(card) = False Then
                Cards.Add(card)
            Else
                Throw New InvalidOperationException(String.Format("Deck already contains card {0}.", card))
            End If
        End Sub

        ''' <summary>
        ''' Shuffles the deck.
        ''' </summary>
        Public Sub Shuffle()
            ' OrderBy computes one fresh Guid key per card and sorts by it, which gives a random
            ' permutation for ReorderCards to apply in place.
            ReorderCards(Cards.OrderBy(Function(x) Guid.NewGuid()).ToList())
        End Sub

        ''' <summary>
        ''' Sorts the deck in increasing order.
        ''' </summary>
        Public Sub Sort()
            Dim sortedList As New List(Of PlayingCard)(Cards.ToList())
            ' The parameterless List.Sort needs PlayingCard to be comparable; otherwise it throws
            ' InvalidOperationException.
            sortedList.Sort()

            ReorderCards(sortedList)
        End Sub

        ''' <summary>
        ''' Sorts using the given comparer.
        ''' </summary>
        Public Sub Sort(comparer As IComparer(Of PlayingCard))
            Dim sortedList As New List(Of PlayingCard)(Cards.ToList())
            sortedList.Sort(comparer)

            ReorderCards(sortedList)
        End Sub

        ''' <summary>
        ''' After step i, the first i + 1 slots match ordered; for example, with Cards [A, B, C] and
        ''' ordered [C, A, B], step 0 moves C from 2 to 0, and steps 1 and 2 find A and B already in
        ''' place. ordered must hold the same cards, or IndexOf returns -1 and Move throws.
        ''' </summary>
        Private Sub ReorderCards(ordered As List(Of PlayingCard))
            For index As Integer = 0 To ordered.Count - 1
                Cards.Move(Cards.IndexOf(ordered(index)), index)
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only the handler is detached; the cards stay in the collection.
            RemoveHandler Cards.CollectionChanged, AddressOf CardCollectionChanged
        End Sub
    End Class
End Namespace
