Namespace Models
''' <summary>
''' Ascending counterpart of CardSorterDescending.
''' </summary>
Public Class CardSorter
    Implements IComparer(Of PlayingCard)

    Public Enum CardSortType
        KindOnly
        SuitOnly
        SuitThenKind
        KindThenSuit
    End Enum

    Public Sub New(Optional ByVal sortBy As CardSortType = CardSortType.SuitThenKind)
        Me.SortBy = sortBy
    End Sub

    Property SortBy As CardSortType

    Function Compare(ByVal x As PlayingCard, ByVal y As PlayingCard) As Integer Implements IComparer(Of PlayingCard).Compare
        Select Case Me.SortBy
            Case CardSortType.KindOnly
                Return x.CardRatedValue.CompareTo(y.CardRatedValue)
            Case CardSortType.SuitOnly
                Return x.CardType.CompareTo(y.CardType)
            Case CardSortType.SuitThenKind
                If x.CardType <> y.CardType Then Return x.CardType.CompareTo(y.CardType)
                Return x.CardRatedValue.CompareTo(y.CardRatedValue)
            Case Else
                If x.CardRatedValue <> y.CardRatedValue Then Return x.CardRatedValue.CompareTo(y.CardRatedValue)
                Return x.CardType.CompareTo(y.CardType)
        End Select
    End Function
End Class
End Namespace
