' Shows a playing card as a toggle button whose look comes from CardTemplates. When CardValue or
' CardTemplates changes, a dependency-property callback picks the template that matches CardValue.
' The class also sorts cards by CardType and then CardValue, and counts a card's points.
' GetCardValue gives each card a ranking number for a game mode, and TrickContent compares these
' numbers to find the card that wins a trick. The flag properties are plain properties that the
' card itself never reads.
Imports System.Windows
Imports System.Windows.Controls

Namespace Models
Public Class PlayingCard
    Inherits System.Windows.Controls.Primitives.ToggleButton
    Implements System.IComparable(Of PlayingCard)

    Public Property CardRatedValue As Integer


    Public Property CardSymbol As String
    Public Property CardShortName As String
    Public Property Color As Integer

    Public Property IsAlreadyPlayed As Boolean
    Public Property IsPlayedTwice As Boolean
    Public Property IsHighestCardInColor As Boolean
    Public Property IsPlayableThrowMeAwayCard As Boolean
    Public Property IsPlayableSchmearCard As Boolean
    Public Property IsHighestPlayableTrumpCard As Boolean
    Public Property IsLowestPlayableTrumpCard As Boolean


    Shared Sub New()
        ' Since the default style key is not inherited,
        ' we need to define the metadata for default style key explicitly
        ' so that the instance of PlayingCard can be put into the default style.
        DefaultStyleKeyProperty.OverrideMetadata(GetType(PlayingCard), New FrameworkPropertyMetadata(GetType(PlayingCard)))
    End Sub

    ''' <summary>
    ''' A Nothing card always sorts below any card. Cards are grouped by CardType first, then
    ''' ordered by CardValue within a type, so sorting a hand keeps each type together.
    ''' </summary>
    Public Function CompareTo(other As PlayingCard) As Integer Implements IComparable(Of PlayingCard).CompareTo
        ' Vergleiche Typ, dann Wert.
        If other Is Nothing Then Return 1
        If Me.CardType <> other.CardType Then Return Me.CardType.CompareTo(other.CardType)
        Return Me.CardValue.CompareTo(other.CardValue)
    End Function


    ''' <summary>
    ''' CardValue and CardTemplates register UpdateTemplate as their change callback, so changing
    ''' either one selects the template again. CardOwner and CardType have no callback. The default
    ''' CardTemplateCollection is a single instance that every card shares until it gets its own.
    ''' </summary>
    Private Shared CardOwnerProperty As DependencyProperty = DependencyProperty.Register(
          "CardOwner", GetType(CardOwner), GetType(PlayingCard), New PropertyMetadata(CardOwner.North))

    Private Shared CardTypeProperty As DependencyProperty = DependencyProperty.Register(
          "CardType", GetType(CardType), GetType(PlayingCard), New PropertyMetadata(CardType.Acorn))

    Private Shared CardValueProperty As DependencyProperty = DependencyProperty.Register(
           "CardValue", GetType(CardValue), GetType(PlayingCard), New PropertyMetadata(CardValue.Seven, AddressOf UpdateTemplate))

    Private Shared CardTemplatesProperty As DependencyProperty = DependencyProperty.Register(
     "CardTemplates", GetType(CardTemplateCollection), GetType(PlayingCard), New PropertyMetadata(New CardTemplateCollection(), AddressOf UpdateTemplate))


    Public Property CardOwner As CardOwner
        Get
            Return CType(GetValue(CardOwnerProperty), CardOwner)
        End Get
        Set(ByVal value As CardOwner)
            SetValue(CardOwnerProperty, value)
        End Set
    End Property


    Public Property CardType As CardType
        Get
            Return CType(GetValue(CardTypeProperty), CardType)
        End Get
        Set(ByVal value As CardType)
            SetValue(CardTypeProperty, value)
        End Set
    End Property


    Public Property CardValue As CardValue
        Get
            Return CType(GetValue(CardValueProperty), CardValue)
        End Get
        Set(ByVal value As CardValue)
            SetValue(CardValueProperty, value)
        End Set
    End Property


    Public Property CardTemplates As CardTemplateCollection
        Get
            Return CType(GetValue(CardTemplatesProperty), CardTemplateCollection)
        End Get
        Set(ByVal value As CardTemplateCollection)
            SetValue(CardTemplatesProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' Scans the templates in order and takes the first one whose Value equals CardValue. If
    ''' nothing matches, or the collection is Nothing, Template becomes Nothing.
    ''' </summary>
    Private Sub UpdateTemplate()
        Dim templates As CardTemplateCollection = Me.CardTemplates
        Dim template As ControlTemplate = Nothing

        If templates IsNot Nothing Then
            For Each ct As CardTemplate In templates
                If ct.Value = Me.CardValue Then
                    template = ct.Template
                    Exit For
                End If
            Next
        End If

        Me.Template = template

    End Sub


    ''' <summary>
    ''' Shared bridge from the property system to the instance method. Changes to CardValue and to
    ''' CardTemplates both arrive here and are handled the same way.
    ''' </summary>
    Private Shared Sub UpdateTemplate(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim c As PlayingCard = TryCast(d, PlayingCard)
        c.UpdateTemplate()
    End Sub


    ''' <summary>
    ''' Seven, Eight and Nine score 0. Any other value scores the enum's own integer, so a card's
    ''' points depend on the number given to each CardValue member.
    ''' </summary>
    Public Function GetPoints() As Integer
        If Me.CardValue = CardValue.Seven OrElse Me.CardValue = CardValue.Eight OrElse Me.CardValue = CardValue.Nine Then
            Return 0
        Else
            Return CInt(Me.CardValue)
        End If
    End Function


    Public Function IsTrump(gameType As GameMode, trump As Color) As Boolean
    End Function


    ''' <summary>
    ''' Joins the short name and the symbol with a space. AddCard uses this text in its
    ''' duplicate-card message.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return CardShortName & " " & CardSymbol
    End Function


    ''' <summary>
    ''' The result is a rank, and IsCardLower treats the higher number as the stronger card.
    ''' firstCard is the led card. Game modes other than the three handled here leave the rank at 0.
    ''' </summary>
    Public Function GetCardValue(gameType As GameMode, trump As Color, Optional firstCard As PlayingCard = Nothing) As Integer
        ' firstCard muss erkannte erste gelegte Karte sein - ansonsten "Null"
        Dim sichtbarerWert As Integer = 0
        Dim sichtbareFigur As Integer = CInt(Me.CardValue)

        Try
            Select Case gameType

                Case GameMode.Sauspiel
                    ' Figures 2 and 3 outrank everything else in any color through 1000 × figure +
                    ' Color. For example, figure 3 with Color 1 gives 3001, and figure 2 with
                    ' Color 1 gives 2001.
                    If sichtbareFigur = 2 OrElse sichtbareFigur = 3 Then
                        sichtbarerWert = 1000 * sichtbareFigur + Me.Color
                    ElseIf Me.Color = trump AndAlso sichtbareFigur = 4 Then
                        sichtbarerWert = 545 + sichtbareFigur
                    ElseIf Me.Color = trump Then
                        sichtbarerWert = 500 + 5 * sichtbareFigur
                    ElseIf firstCard IsNot Nothing AndAlso Me.Color <> firstCard.Color Then
                        sichtbarerWert = 0
                    ElseIf sichtbareFigur = 4 Then
                        sichtbarerWert = Me.Color + 45 + sichtbareFigur
                    Else
                        sichtbarerWert = Me.Color + 5 * sichtbareFigur
                    End If

                ' In Wenz only figure 2 gets the top band, and trump is never read. Figure 3 is
                ' ranked like figure 4, with the 45 bonus, inside the led color.
                Case GameMode.Wenz
                    If sichtbareFigur = 2 Then
                        sichtbarerWert = 1000 * sichtbareFigur + Me.Color
                    ElseIf firstCard IsNot Nothing AndAlso Me.Color <> firstCard.Color Then
                        sichtbarerWert = 0
                    ElseIf sichtbareFigur = 4 OrElse sichtbareFigur = 3 Then
                        sichtbarerWert = Me.Color + 45 + sichtbareFigur
                    Else
                        sichtbarerWert = Me.Color + 5 * sichtbareFigur
                    End If

                ' Same ranking rules as the Sauspiel branch.
                Case GameMode.Farbsolo
                    If sichtbareFigur = 2 OrElse sichtbareFigur = 3 Then
                        sichtbarerWert = 1000 * sichtbareFigur + Me.Color
                    ElseIf Me.Color = trump AndAlso sichtbareFigur = 4 Then
                        sichtbarerWert = 545 + sichtbareFigur
                    ElseIf Me.Color = trump Then
                        sichtbarerWert = 500 + 5 * sichtbareFigur
                    ElseIf firstCard IsNot Nothing AndAlso Me.Color <> firstCard.Color Then
                        sichtbarerWert = 0
                    ElseIf sichtbareFigur = 4 Then
                        sichtbarerWert = Me.Color + 45 + sichtbareFigur
                    Else
                        sichtbarerWert = Me.Color + 5 * sichtbareFigur
                    End If

            End Select
            Return sichtbarerWert
        Catch ex As Exception
            ' After an exception the function ends without a Return, so Visual Basic returns 0.
            MessageBox.Show($"{System.Environment.NewLine}{ex.ToString}")
            System.Diagnostics.Debug.Print($"{System.Environment.NewLine}{ex.ToString}")
        End Try

    End Function

End Class
End Namespace
