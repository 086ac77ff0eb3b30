''' <summary>
''' Stand-in for the Sudoku game, which is not to be had here: a window titled "Microsoft Sudoku"
''' that shows a puzzle file and takes clicks as plainly as it can. It draws by the program's own
''' cell geometry (modCells) and number pads (clsParameters), in what the program's reading samples:
''' each digit a cell filled with one colour of that digit's hue, ice a light blue of hue 190, pure
''' black lines only between irregular houses, and the header point (373, 162) orange once the game
''' is over: no ice left on an ice-breaker board, no empty cell on any other.
''' Start: mono SudokuGame.exe PUZZLE-FILE ["Sudoku" | "# Puzzle"]
''' </summary>
Public Class GameForm
    Inherits Form

    Private ReadOnly hues() As Integer = {106, 172, 215, 239, 258, 330, 0, 347, 35}
    Private ReadOnly iceColor As Color = Color.FromArgb(170, 228, 240)
    Private ReadOnly endColor As Color = Color.FromArgb(&HFFF15A24)
    Private ReadOnly rects As Rectangle(,) = getAllCells(MSSBoard.brd10Standard)
    Private ReadOnly pad() As Point
    Private digits(8, 8) As Integer
    Private given(8, 8) As Boolean
    Private ice(8, 8) As Boolean
    Private houses(8, 8) As Integer
    Private ReadOnly irregular As Boolean
    Private ReadOnly iceBreaker As Boolean
    Private selected As New Point(-1, -1)

    Public Sub New(puzzleFile As String, game As String)
        Dim lines() As String = IO.File.ReadAllLines(puzzleFile)
        irregular = lines.Length >= 18
        For y = 0 To 8
            For x = 0 To 8
                Dim ch As Char = lines(y)(x)
                ice(x, y) = ch = "#"c
                If Char.IsDigit(ch) Then digits(x, y) = AscW(ch) - AscW("0"c)
                given(x, y) = digits(x, y) > 0
                If irregular Then houses(x, y) = AscW(lines(9 + y)(x)) - AscW("0"c)
                iceBreaker = iceBreaker OrElse ice(x, y)
            Next
        Next
        pad = New clsParameters(If(game = "# Puzzle", MSSGame.gameNumber, MSSGame.gameSudoku)).numberPad
        Text = "Microsoft Sudoku"
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.Manual
        Location = New Point(620, 0)
        ClientSize = New Size(540, 700)
        BackColor = Color.White
        DoubleBuffered = True
    End Sub

    Private Function isOver() As Boolean
        For y = 0 To 8
            For x = 0 To 8
                If If(iceBreaker, ice(x, y), digits(x, y) = 0) Then Return False
            Next
        Next
        Return True
    End Function

    Private Function padRect(i As Integer) As Rectangle
        Return New Rectangle(pad(i).X - 22, pad(i).Y - 22, 44, 44)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Using header As New SolidBrush(If(isOver(), endColor, Color.Gainsboro))
            g.FillRectangle(header, 0, 0, ClientSize.Width, 180)
        End Using
        g.DrawString("Sudoku stand-in", Font, Brushes.Black, 10, 10)
        g.FillRectangle(Brushes.Silver, 16, 186, 9 * 48 + 4, 9 * 48 + 4)
        Using small As New Font(FontFamily.GenericSansSerif, 9), thick As New Pen(Color.Black, 2)
            For y = 0 To 8
                For x = 0 To 8
                    Dim r As Rectangle = rects(x, y)
                    If ice(x, y) Then
                        Using b As New SolidBrush(iceColor)
                            g.FillRectangle(b, r)
                        End Using
                    ElseIf digits(x, y) > 0 Then
                        Using b As New SolidBrush(hueColor(hues(digits(x, y) - 1)))
                            g.FillRectangle(b, r)
                        End Using
                        g.DrawString(CStr(digits(x, y)), small, If(given(x, y), Brushes.Black, Brushes.White), r.Right - 14, r.Top + 2)
                    Else
                        g.FillRectangle(Brushes.White, r)
                    End If
                    If selected = New Point(x, y) Then g.DrawRectangle(Pens.Gold, r.X, r.Y, r.Width - 1, r.Height - 1)
                    ' A house wall runs through the middle of the gap to the right and below.
                    If Not irregular Then Continue For
                    If x < 8 AndAlso houses(x, y) <> houses(x + 1, y) Then g.DrawLine(thick, r.Right + 2, r.Top - 2, r.Right + 2, r.Bottom + 2)
                    If y < 8 AndAlso houses(x, y) <> houses(x, y + 1) Then g.DrawLine(thick, r.Left - 2, r.Bottom + 2, r.Right + 2, r.Bottom + 2)
                Next
            Next
        End Using
        For i = 0 To 8
            g.FillRectangle(Brushes.LightGray, padRect(i))
            g.DrawString(CStr(i + 1), Font, Brushes.Black, padRect(i).X + 14, padRect(i).Y + 12)
        Next
    End Sub

    ''' <summary>
    ''' Full saturation at value 0.8, so that Color.GetHue gives back about the hue asked for.
    ''' </summary>
    Private Shared Function hueColor(hue As Integer) As Color
        Dim f As Double = (hue Mod 60) / 60.0, v As Integer = 204
        Dim rise As Integer = CInt(v * f), fall As Integer = CInt(v * (1 - f))
        Select Case hue \ 60
            Case 0 : Return Color.FromArgb(v, rise, 0)
            Case 1 : Return Color.FromArgb(fall, v, 0)
            Case 2 : Return Color.FromArgb(0, v, rise)
            Case 3 : Return Color.FromArgb(0, fall, v)
            Case 4 : Return Color.FromArgb(rise, 0, v)
            Case Else : Return Color.FromArgb(v, 0, fall)
        End Select
    End Function

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        For y = 0 To 8
            For x = 0 To 8
                If rects(x, y).Contains(e.Location) Then selected = New Point(x, y)
            Next
        Next
        For i = 0 To 8
            If padRect(i).Contains(e.Location) AndAlso selected.X >= 0 Then write(selected.X, selected.Y, i + 1)
        Next
        Invalidate()
    End Sub

    Private Sub write(x As Integer, y As Integer, digit As Integer)
        If given(x, y) OrElse ice(x, y) Then Return
        digits(x, y) = digit
        ' Each ice cell in the same row and column breaks and turns empty.
        For i = 0 To 8
            ice(i, y) = False
            ice(x, i) = False
        Next
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' Tells a waiting test that the window is up.
        Console.WriteLine("ready")
    End Sub

    Public Shared Sub Main(args() As String)
        Application.Run(New GameForm(args(0), If(args.Length > 1, args(1), "Sudoku")))
    End Sub
End Class
