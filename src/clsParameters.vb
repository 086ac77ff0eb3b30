''' <summary>
''' The game whose window is read and filled: Sudoku, or # Puzzle with its number pad elsewhere.
''' </summary>
Public Enum MSSGame
    gameSudoku
    gameNumber
End Enum

''' <summary>
''' What Fill needs of the game: the wait after each click, where its window lies on the screen,
''' and where that game's number pad lies in the window.
''' </summary>
Public Class clsParameters
    Public speed As Integer
    Public windowOffset As Point
    ''' <summary>
    ''' The centre of the pad button for digit d is at index d - 1, in window coordinates.
    ''' </summary>
    Public numberPad(8) As Point

    Public Sub New(game As MSSGame)
        update(game)
    End Sub

    Public Sub update(game As MSSGame)
        For i = 0 To 8
            If game = MSSGame.gameSudoku Then
                ' A row under the board.
                numberPad(i) = New Point(42 + i * 48, 662)
            Else
                ' A column right of the board.
                numberPad(i) = New Point(492, 212 + i * 48)
            End If
        Next
    End Sub
End Class
