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

    ''' <summary>
    ''' The descending order with the two cards swapped.
    ''' </summary>
    Function Compare(ByVal x As PlayingCard, ByVal y As PlayingCard) As Integer Implements IComparer(Of PlayingCard).Compare
        Return New CardSorterDescending(Me.SortBy).Compare(y, x)
    End Function
End Class
End Namespace
