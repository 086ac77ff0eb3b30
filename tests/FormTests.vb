''' <summary>
''' Start, Speed and Game, and the buttons' jobs, through frmSudoku as the program makes it.
''' </summary>
Public Class FormTests
    ''' <summary>
    ''' DoEvents lets queued window messages be handled, so the form's start-up work is done before
    ''' the test inspects it.
    ''' </summary>
    Private Shared Function ShowForm() As frmSudoku
        Dim form As New frmSudoku
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ' The program's product name, under which it keeps its settings.
    Private Const Product As String = "MSSudokuWin10"

    ''' <summary>
    ''' An unset key gives the empty string.
    ''' </summary>
    Private Shared Function Setting(key As String) As String
        Return GetSetting(Product, "Settings", key, "")
    End Function

    <Fact>
    Public Sub Start_RestoresSettings_AndChangesAreSavedAndUsed()
        OnUi(Sub()
                 ' The settings are saved before the form is created, so its start-up must restore
                 ' them into both the controls and the shared parameters.
                 SaveSetting(Product, "Settings", "Speed", "150")
                 SaveSetting(Product, "Settings", "Game", "# Puzzle")
                 Using form = ShowForm()
                     Assert.True(form.TopMost)
                     Assert.Equal(150D, form.nudSpeed.Value)
                     Assert.Equal("# Puzzle", form.cmbGame.SelectedItem)
                     Assert.Equal(150, parameters.speed)
                     ' The chosen game's pad is compared with a fresh clsParameters for that game:
                     ' here the column at x = 492.
                     Assert.Equal(New clsParameters(MSSGame.gameNumber).numberPad, parameters.numberPad)

                     ' Changing the controls alone, with no button pressed, must save each setting
                     ' and update parameters at once.
                     form.nudSpeed.Value = 75
                     form.cmbGame.SelectedItem = "Sudoku"
                     Assert.Equal("75", Setting("Speed"))
                     Assert.Equal(75, parameters.speed)
                     Assert.Equal("Sudoku", Setting("Game"))
                     Assert.Equal(New clsParameters(MSSGame.gameSudoku).numberPad, parameters.numberPad)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub SolveAndFill_BeforeRead_OnlyWarn()
        OnUi(Sub()
                 Using form = ShowForm()
                     Dim texts = WithDialogs(Nothing, Sub()
                                                          form.btnSolve.PerformClick()
                                                          form.btnFill.PerformClick()
                                                      End Sub)
                     ' Fill shows the same text as Solve when no board has been read, and neither
                     ' opens any other dialog.
                     Assert.Equal({"You must read the board before solving.", "You must read the board before solving."}, texts)
                 End Using
             End Sub)
    End Sub

    ''' <summary>
    ''' Runs test on frmSudoku beside the stand-in showing puzzle, with game chosen at the least wait.
    ''' </summary>
    Private Shared Sub WithGame(puzzle As String, game As String, test As Action(Of frmSudoku))
        ' The game process is started before the form and killed in Finally, even when the test
        ' fails; WaitForExit keeps its window out of later title searches.
        Dim standIn As Process = StartGame(puzzle, game)
        Try
            ' The form runs on its own STA thread, while the game is a separate process that keeps
            ' answering clicks.
            OnUi(Sub()
                     Using form = ShowForm()
                         form.cmbGame.SelectedItem = game
                         ' At 50, each click in Fill waits only briefly.
                         form.nudSpeed.Value = 50
                         test(form)
                     End Using
                 End Sub)
        Finally
            standIn.Kill()
            standIn.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub Fill_ClicksTheAnswerIntoTheGame_OnTheChosenGamesPad()
        ' The game process draws the pad for the game it was started with, so the answer arrives
        ' only if Fill clicks the "# Puzzle" pad column at (492, 212 + i × 48), for example (492,
        ' 404) for digit 5, offset by the window's position.
        WithGame("standard.txt", "# Puzzle", Sub(form)
                                                 form.btnRead.PerformClick()
                                                 form.btnSolve.PerformClick()
                                                 form.btnFill.PerformClick()
                                                 ' The board is read back from the window after
                                                 ' filling, so every cell's value must match the
                                                 ' answer file.
                                                 Assert.Equal(Answer("standard.txt"), Grid(ReadGame(), "value"))
                                             End Sub)
    End Sub

    <Fact>
    Public Sub Fill_IceBreaker_BreaksAllIceInItsOwnOrder_UntilTheGameEnds()
        WithGame("icebreaker.txt", "Sudoku", Sub(form)
                                                 form.btnRead.PerformClick()
                                                 form.btnSolve.PerformClick()
                                                 form.btnFill.PerformClick()
                                                 ' The window is captured without being activated,
                                                 ' and the header point is then checked for the
                                                 ' colour the game shows once no ice is left.
                                                 Dim window As Bitmap = snapWindow(False)
                                                 Assert.Equal(&HFFF15A24, window.GetPixel(373, 162).ToArgb)
                                                 Dim board = SudokuBoard.ReadBoard(window)
                                                 ' Once every ice cell is broken, the window shows no
                                                 ' ice, so the board reads as a standard one.
                                                 Assert.IsType(Of StandardBoard10)(board)
                                                 ' Filling stops at the end: some cells are left empty.
                                                 Assert.Contains("0", Grid(board, "value"))
                                             End Sub)
    End Sub

    <Fact>
    Public Sub Auto_ReadsSolvesAndFillsInOneClick()
        WithGame("irregular.txt", "Sudoku", Sub(form)
                                                ' The Auto button alone must leave the window
                                                ' holding the full answer, checked by reading it
                                                ' back.
                                                form.btnAuto.PerformClick()
                                                Assert.Equal(Answer("irregular.txt"), Grid(ReadGame(), "value"))
                                            End Sub)
    End Sub
End Class
