' Base for card containers that keeps PlayingCards in one observable collection, reports every
' change to that collection as a Count property change, and reorders the collection in place when
' sorted. Each sort copies the cards to a list, sorts the list with the default comparison or a
' supplied comparer, then moves items to match. CardSorterDescending supplies the reversed
' comparisons used by the descending sorts.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Models
Public MustInherit Class CardsBase
    Inherits ObservableObject
    Implements IDisposable

    ''' <summary>
    ''' The handler is attached before Reset so that the Clear inside Reset already raises a Count
    ''' change. Reset is overridable, so a derived override runs here, before the derived class's
    ''' own constructor body.
    ''' </summary>
    Public Sub New()
        AddHandler Cards.CollectionChanged, New Specialized.NotifyCollectionChangedEventHandler(AddressOf CardCollectionChanged)
        Reset()
    End Sub


    ''' <summary>
    ''' There is no setter, so the collection instance stays fixed for the object's life; this is
    ''' why sorting moves items instead of swapping in a new collection.
    ''' </summary>
    ReadOnly Property Cards As New System.Collections.ObjectModel.ObservableCollection(Of PlayingCard)

    ReadOnly Property Count As Integer
        Get
            Return Cards.Count
        End Get
    End Property

    Private Sub CardCollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
        OnPropertyChanged("Count")
    End Sub
    Public Overridable Sub Reset()
        Me.Cards.Clear()

    End Sub

#Region "Sort Cards"
    ''' <summary>
    ''' Sort Cards with default sort method
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Sort()

        'Convert obsevable collection to list for sorting
        Dim list As List(Of PlayingCard) = New List(Of PlayingCard)(Me.Cards.ToList)

        'Sort list
        list.Sort()

        ' The parameterless list.Sort above relies on PlayingCard's own default comparison, which
        ' PlayingCard must provide or the sort throws.
        Me.ReorderCards(list)
    End Sub

    Public Sub SortDescending()

        'Convert obsevable collection to list for sorting
        Dim list As List(Of PlayingCard) = New List(Of PlayingCard)(Me.Cards.ToList)

        'Sort list
        list.Sort(New CardSorterDescending(CardSorter.CardSortType.SuitThenKind))

        Me.ReorderCards(list)
    End Sub

    ''' <summary>
    ''' Sort the observable collection using a custom comparer
    ''' </summary>
    ''' <param name="comparer"></param>
    ''' <remarks></remarks>
    Public Sub Sort(ByVal comparer As IComparer(Of PlayingCard))

        'Convert obsevable collection to list for sorting
        Dim list As List(Of PlayingCard) = New List(Of PlayingCard)(Me.Cards.ToList)

        'Sort list
        list.Sort(comparer)

        Me.ReorderCards(list)
    End Sub
    ''' <summary>
    ''' Sort Cards using specified sort order
    ''' </summary>
    ''' <param name="sortType"></param>
    ''' <remarks></remarks>
    Public Sub SortBy(Optional ByVal sortType As CardSorter.CardSortType? = Nothing)
        ' Nothing falls back to the default comparison. Any other value builds a CardSorter whose
        ' SortBy is then overwritten with that value, so the constructor argument has no effect.
        If sortType Is Nothing Then
            Me.Sort()
        Else
            Me.Sort(New CardSorter(CardSorter.CardSortType.SuitThenKind) With {.SortBy = sortType.Value})
        End If
    End Sub
    Public Sub SortByDescending(Optional ByVal sortType As CardSorter.CardSortType? = Nothing)
        ' Same choice as SortBy, but using the descending comparer.
        If sortType Is Nothing Then
            Me.SortDescending()
        Else
            Me.Sort(New CardSorterDescending(CardSorter.CardSortType.SuitThenKind) With {.SortBy = sortType.Value})
        End If
    End Sub

    Protected Sub ReorderCards(ByVal ordered As List(Of PlayingCard))
        For I = 0 To ordered.Count - 1
            Me.Cards.Move(Me.Cards.IndexOf(ordered(I)), I)
        Next
    End Sub
#End Region 'Sort cards

    ''' <summary>
    ''' Detaches the handler added in the constructor; after this, collection changes no longer
    ''' raise a Count change.
    ''' </summary>
    Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Me.Cards.CollectionChanged, AddressOf Me.CardCollectionChanged

    End Sub
End Class

''' <summary>
''' Orders cards from high to low by swapping the operands: every case compares y with x rather than
''' x with y.
''' </summary>
Public Class CardSorterDescending
    Implements IComparer(Of PlayingCard)
    Private _SortBy As CardSorter.CardSortType

    Public Sub New(Optional ByVal sortBy As CardSorter.CardSortType = CardSorter.CardSortType.SuitThenKind)
        Me.SortBy = sortBy

    End Sub

    Property SortBy As CardSorter.CardSortType
        Get
            Return Me._SortBy
        End Get

        Set(ByVal value As CardSorter.CardSortType)
            Me._SortBy = value
        End Set
    End Property

    Function Compare(ByVal x As PlayingCard, ByVal y As PlayingCard) As Integer Implements IComparer(Of PlayingCard).Compare

        Select Case Me.SortBy

            Case CardSorter.CardSortType.KindOnly
                Return y.CardRatedValue.CompareTo(x.CardRatedValue)

            Case CardSorter.CardSortType.SuitOnly
                Return y.CardType.CompareTo(x.CardType)

            Case CardSorter.CardSortType.SuitThenKind
                ' Cards are grouped by suit in descending enum order first, and only cards of the
                ' same suit are ranked by CardRatedValue, highest first. Example: if x's CardType
                ' is lower than y's, y.CompareTo(x) is positive, so x sorts after y.
                If x.CardType <> y.CardType Then
                    Return y.CardType.CompareTo(x.CardType)
                End If
                Return y.CardRatedValue.CompareTo(x.CardRatedValue)


            Case CardSorter.CardSortType.KindThenSuit

                If x.CardRatedValue <> y.CardRatedValue Then
                    Return y.CardRatedValue.CompareTo(x.CardRatedValue)
                End If
                Return y.CardType.CompareTo(x.CardType)

            ' When this comparer runs inside List.Sort, the exception reaches the caller wrapped
            ' in an InvalidOperationException.
            Case Else
                Throw New NotImplementedException(String.Format("CardOrderMethod {0} is not implemented.",
                                                                Me.SortBy))

        End Select

    End Function

End Class
End Namespace
