''' <summary>
''' Read and Solve: snapWindow and ReadBoard against the game stand-in, the boards' solve, and the
''' solver.
''' </summary>
Public Class BoardTests
    ''' <summary>
    ''' The game process is killed in Finally, even when the read throws, so that a later test's
    ''' title search cannot find this window.
    ''' </summary>
    Private Shared Function ReadPuzzle(puzzle As String, Optional reply As String = Nothing) As SudokuBoard
        Dim game As Process = StartGame(puzzle)
        Try
            Dim board As SudokuBoard = Nothing
            WithDialogs(reply, Sub() board = ReadGame())
            Return board
        Finally
            ' Waiting for exit after Kill makes sure the window is gone before the next StartGame
            ' or snapWindow call.
            game.Kill()
            game.WaitForExit()
        End Try
    End Function

    Private Shared Function Rendered(board As SudokuBoard) As Bitmap
        ' The pixel positions checked in these tests are relative to this 451×451 canvas.
        Dim bmp As New Bitmap(451, 451)
        board.render(bmp)
        Return bmp
    End Function

    <Fact>
    Public Sub Read_TellsStandardIrregularAndIceBoardsApart_AndDrawsThem()
        OnUi(Sub()
                 ' ReadPuzzle goes through snapWindow, which writes windowOffset on parameters, so
                 ' parameters is set first.
                 parameters = New clsParameters(MSSGame.gameSudoku)
                 Dim standard = ReadPuzzle("standard.txt")
                 Assert.IsType(Of StandardBoard10)(standard)
                 Assert.Equal(Givens("standard.txt"), Grid(standard, "value"))
                 ' The game window sits away from the screen origin, so a nonzero offset shows
                 ' that snapWindow recorded the window's position.
                 Assert.NotEqual(Point.Empty, parameters.windowOffset)

                 Dim irregular = ReadPuzzle("irregular.txt")
                 Assert.IsType(Of IrregularBoard10)(irregular)
                 Assert.Equal(Givens("irregular.txt"), Grid(irregular, "value"))
                 ' The house grid is compared with the puzzle file's lines after the first nine.
                 Assert.Equal(String.Join(vbLf, PuzzleLines("irregular.txt").Skip(9)) & vbLf, Grid(irregular, "houseNumber"))
                 ' Houses 0 and 1 meet left of cell (1, 2): a thick line; cells (1, 0) and (2, 0)
                 ' share house 0: a thin one.
                 Dim drawn = Rendered(irregular)
                 Assert.Equal(Color.Black.ToArgb, drawn.GetPixel(51, 125).ToArgb)
                 Assert.Equal(Color.White.ToArgb, drawn.GetPixel(101, 25).ToArgb)

                 Dim ice = ReadPuzzle("icebreaker.txt")
                 Assert.IsType(Of IcebreakerBoard10)(ice)
                 Assert.Equal(Givens("icebreaker.txt"), Grid(ice, "value"))
                 ' For the expected ice grid, each '#' in the first nine lines becomes 1 and every
                 ' other character becomes 0.
                 Assert.Equal(String.Join(vbLf, PuzzleLines("icebreaker.txt").Take(9).Select(Function(l) New String(l.Select(Function(c) If(c = "#"c, "1"c, "0"c)).ToArray()))) & vbLf, Grid(ice, "isIce"))
                 Assert.Equal(Color.LightBlue.ToArgb, Rendered(ice).GetPixel(5, 105).ToArgb)
             End Sub)
    End Sub

    <Fact>
    Public Sub Read_AsksWhenIceAndHousesMeet_AndWarnsWithoutAGameWindow()
        OnUi(Sub()
                 parameters = New clsParameters(MSSGame.gameSudoku)
                 ' When the prompt is answered with "2", the read gives an irregular board; when
                 ' it is cancelled, the read returns Nothing.
                 Assert.IsType(Of IrregularBoard10)(ReadPuzzle("mixed.txt", "2"))
                 Assert.Null(ReadPuzzle("mixed.txt", Nothing))
                 Dim window As Bitmap = Nothing
                 ' No game process is running here, because every ReadPuzzle above killed its own,
                 ' so snapWindow shows exactly one message and returns Nothing.
                 Dim texts = WithDialogs(Nothing, Sub() window = snapWindow(True))
                 Assert.Null(window)
                 Assert.Single(texts)
             End Sub)
    End Sub

    <Fact>
    Public Sub Read_TakesAColourOfNoDigitAsEmpty_AndScansACellAtTheImageEdge()
        ' Cell (2, 0) shows pale yellow, hue 60, at the pixel Read samples.
        Dim window As New Bitmap(540, 700)
        Using g As Graphics = Graphics.FromImage(window)
            g.Clear(Color.White)
        End Using
        ' 20 + 2 × 48 + 16 = 132 and 190 + 30 = 220, so only the pixel at (132, 220) is coloured;
        ' every other sampled pixel stays white.
        window.SetPixel(20 + 2 * 48 + 16, 190 + 30, Color.FromArgb(255, 255, 180))
        Dim board = SudokuBoard.ReadBoard(window)
        Assert.IsType(Of StandardBoard10)(board)
        Assert.Equal(String.Concat(Enumerable.Repeat("000000000" & vbLf, 9)), Grid(board, "value"))

        ' Red ink, digit 7, at (5, 5) of a cell as large as its image.
        Dim cell As New Bitmap(10, 10)
        Using g As Graphics = Graphics.FromImage(cell)
            g.Clear(Color.White)
        End Using
        cell.SetPixel(5, 5, Color.Red)
        ' The cell rectangle covers the whole image, so scanning reaches the bitmap's edges.
        Dim scan As New scanResult(cell, New Rectangle(0, 0, 10, 10))
        Assert.Equal(7, scan.symbol)
        ' FromLTRB holds the four margins around the ink: with ink at (5, 5) in a 10-pixel cell,
        ' there are 5 pixels left and above, and 10 - 5 - 1 = 4 right and below.
        Assert.Equal(Rectangle.FromLTRB(5, 5, 4, 4), scan.margins)
    End Sub

    <Fact>
    Public Sub Solve_FillsTheAnswer_AndVerifiesIt()
        OnUi(Sub()
                 parameters = New clsParameters(MSSGame.gameSudoku)
                 For Each puzzle In {"standard.txt", "irregular.txt"}
                     Dim board = ReadPuzzle(puzzle)
                     board.solve()
                     Assert.True(board.verified)
                     Assert.Equal(Answer(puzzle), Grid(board, "value"))
                     ' Givens stay black, answers are drawn red.
                     Dim drawn = Rendered(board)
                     ' The 2500 pixels are the top-left 50×50 block (column i Mod 50, row i \ 50);
                     ' at least one of them must be strongly red with little green.
                     Assert.Contains(Enumerable.Range(0, 2500).Select(Function(i) drawn.GetPixel(i Mod 50, i \ 50)), Function(c) c.R > 150 AndAlso c.G < 80)
                 Next
             End Sub)
    End Sub

    <Fact>
    Public Sub Solver_GivesMinusOne_WhenTheBoardHasNoAnswer()
        ' Two by two, one region a row: 1 at (0, 0) and 2 at (1, 1) leave (0, 1) no value.
        Dim solver As New clsIrregularSolver(True, "2" & vbLf & "0 0 1" & vbLf & "1 1 2" & vbLf & "-1" & vbLf & vbLf & "0 0  0 1" & vbLf & "1 0  1 1" & vbLf)
        ' An unsatisfiable board is expected to make runDfs return -1.
        Assert.Equal(-1, solver.runDfs(0, 0))
    End Sub
End Class
