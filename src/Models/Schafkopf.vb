' Holds game-wide state as public fields: the seat and contract label tables; the dealer and
' co-player indices, which start at -1; and the lead, declarer, round and score values. The
' constructor fills the lookup dictionaries.
Imports System
Imports System.Timers
Imports System.Windows
Imports Schafkopf_OOP.Models
Namespace Models
Class Schafkopf
    Public cardDisplayOrdinal As Dictionary(Of String, Int32) = New Dictionary(Of String, Int32)()
    Public dictSuitIdx As Dictionary(Of String, Int32) = New Dictionary(Of String, Int32)()
    Public side As String() = New String() {"North", "East", "South", "West", "ToDo"}
    Public suitContract As String() = New String() {"Shells Ꚛ Solo", "Hearts ♥", "Spades ♠ Solo", "Acorn Ⴖ Solo", "Wenz", "Call Acorn Ace", "Call Spades Ace", "Call Shells Ace", "ToDo"}
    Public fv As Dictionary(Of String, Int32) = New Dictionary(Of String, Int32)()
    Public suitRows As String() = New String() {"Ꚛ", "♥", "♠", "Ⴖ", "Wenz", "Call Acorn Ace", "Call Spades Ace", "Call Shells Ace"}
    Public iGeber As Int32 = -1
    Public iCoSpieler As Int32 = -1
    Public trumpCard As Int32 = 0
    Public leadPlayer As Int32 = 0
    Public leadSuit As Int32 = 0
    Public declarer As Int32 = 0
    Public round As Int32 = 1
    Public declarerScore As Int32 = 0
    Public defenderScore As Int32 = 0
    Public trumpCardSuit As String
    Public Sub New()
        fv.Add("A", 11)
        fv.Add("10", 10)
        fv.Add("K", 4)
        fv.Add("O", 3)
        fv.Add("U", 2)
        ' fv maps short names to points that match CardDeck's rated values, and dictSuitIdx maps
        ' each suitRows label to its index, for example Wenz to 4.
        For s As Int32 = 0 To suitRows.Length - 1
            dictSuitIdx.Add(suitRows(s), s)
        Next
    End Sub
End Class

End Namespace
