Namespace Models
    ''' <summary>
    ''' The four suits. The numbers are the suit ids used throughout: suitRows, the game-type combo
    ''' index and the trump id.
    ''' </summary>
    Public Enum CardType
        Ring = 0
        Heart = 1
        Spade = 2
        Acorn = 3
    End Enum

    ''' <summary>
    ''' Each number is the card's points, except Seven to Nine, which score 0.
    ''' </summary>
    Public Enum CardValue
        Under = 2
        Over = 3
        King = 4
        Seven = 7
        Eight = 8
        Nine = 9
        Ten = 10
        Ace = 11
    End Enum

    ''' <summary>
    ''' The seats. NONE lies outside the seat numbers.
    ''' </summary>
    Public Enum CardOwner
        North = 0
        East = 1
        South = 2
        West = 3
        NONE = -1
    End Enum

    ''' <summary>
    ''' The suits as PlayingCard.Color numbers. The names equal those of CardType.
    ''' </summary>
    Public Enum Color
        Ring = 100
        Heart = 200
        Spade = 300
        Acorn = 400
    End Enum

    Public Enum GameMode
        Sauspiel
        Wenz
        Farbsolo
        Solo
        AssenSpiel
    End Enum

    Public Enum GameState
        FirstCardInTrick
        AnotherCardInTrick
        SpielAus
    End Enum
End Namespace
