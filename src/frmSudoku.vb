''' <summary>
''' Runs a read, solve and fill cycle against another window. Read captures it with snapWindow,
''' parses it with SudokuBoard.ReadBoard and shows a 451 by 451 rendering in pbBoard. Solve solves
''' curBoard and renders it again. Fill captures the window again and calls curBoard.fill with
''' parameters.windowOffset. Auto chains the three steps, and Load builds the shared parameters
''' object from saved settings.
''' </summary>
Public Class frmSudoku
    ''' <summary>
    ''' Stays Nothing until a read succeeds, and Solve and Fill refuse to run without it.
    ''' </summary>
    Dim curBoard As SudokuBoard
    ''' <summary>
    ''' Set last in Load, so speed values applied while loading are not saved back.
    ''' </summary>
    Dim formLoaded As Boolean = False
    Dim windowOffset As Point

    Private Sub btnRead_Click(sender As System.Object, e As System.EventArgs) Handles btnRead.Click
        Dim window As Bitmap = snapWindow(True)
        If window Is Nothing Then Exit Sub

        curBoard = SudokuBoard.ReadBoard(window)
        window.Dispose()
        If curBoard Is Nothing Then Exit Sub
        Dim board As New Bitmap(451, 451)
        curBoard.render(board)
        pbBoard.Width = board.Width
        pbBoard.Height = board.Height
        ' The old image is disposed only after it is replaced, so the PictureBox never holds a
        ' disposed bitmap.
        Dim obmp = pbBoard.Image
        pbBoard.Image = board
        If obmp IsNot Nothing Then obmp.Dispose()
        pbBoard.Refresh()
    End Sub

    Private Sub btnSolve_Click(sender As System.Object, e As System.EventArgs) Handles btnSolve.Click
        If curBoard Is Nothing Then
            MsgBox("You must read the board before solving.")
            Exit Sub
        End If
        curBoard.solve()
        curBoard.render(pbBoard.Image)
        Dim board As New Bitmap(451, 451)
        curBoard.render(board)
        pbBoard.Width = board.Width
        pbBoard.Height = board.Height
        Dim obmp = pbBoard.Image
        pbBoard.Image = board
        If obmp IsNot Nothing Then obmp.Dispose()
        pbBoard.Refresh()
    End Sub

    Private Sub btnFill_Click(sender As System.Object, e As System.EventArgs) Handles btnFill.Click
        If curBoard Is Nothing Then
            MsgBox("You must read the board before solving.")
            Exit Sub
        End If
        ' The capture is disposed at once: fill goes on only if it succeeded.
        Dim window As Bitmap = snapWindow(False)
        If window Is Nothing Then Exit Sub
        window.Dispose()
        curBoard.fill(parameters.windowOffset)
    End Sub

    Private Sub btnAuto_Click(sender As System.Object, e As System.EventArgs) Handles btnAuto.Click
        ' Cleared first, so a failed read stops the chain instead of reusing an earlier board.
        curBoard = Nothing
        btnRead_Click(sender, e)
        If curBoard Is Nothing Then Exit Sub
        btnSolve_Click(sender, e)
        ' Filling happens only when the solver marked the board verified.
        If Not curBoard.verified Then Exit Sub
        btnFill_Click(sender, e)
    End Sub

    Private Sub frmSudoku_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' An insert-after handle of -1 is HWND_TOPMOST, which keeps this form above the game
        ' window.
        Call SetWindowPos(Me.Handle, New IntPtr(-1), Me.Left, Me.Top, Me.Width, Me.Height, 0)

        nudSpeed.Value = GetSetting(Application.ProductName, "Settings", "Speed", 100)

        cmbGame.SelectedItem = GetSetting(Application.ProductName, "Settings", "Game", "Sudoku")

        ' Any game other than "Sudoku" maps to gameNumber.
        parameters = New clsParameters(IIf(cmbGame.SelectedItem = "Sudoku", MSSGame.gameSudoku, MSSGame.gameNumber))
        parameters.speed = nudSpeed.Value

        formLoaded = True
    End Sub

    Private Sub nudSpeed_ValueChanged(sender As System.Object, e As System.EventArgs) Handles nudSpeed.ValueChanged
        If parameters Is Nothing Then Exit Sub
        If formLoaded Then SaveSetting(Application.ProductName, "Settings", "Speed", nudSpeed.Value)
        parameters.speed = nudSpeed.Value
    End Sub

    Private Sub cmbGame_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbGame.SelectedIndexChanged
        ' During Load, setting SelectedItem fires this before parameters exists, so it exits
        ' without saving.
        If parameters Is Nothing Then Exit Sub
        SaveSetting(Application.ProductName, "Settings", "Game", cmbGame.SelectedItem)
        parameters.update(IIf(cmbGame.SelectedItem = "Sudoku", MSSGame.gameSudoku, MSSGame.gameNumber))
    End Sub
End Class
