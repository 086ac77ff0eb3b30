''' <summary>
''' Holds a 9×9 Sudoku grid that is read from a game screenshot, solved, checked, drawn and then
''' typed back into the game with simulated mouse clicks. ReadBoard samples one pixel per cell to
''' get its symbol and scans the gaps between cells for black border pixels. From the ice and border
''' counts it picks a mode, or asks the user, and builds one of three derived boards; each derived
''' constructor fills cells and cellRects. solve turns the board into solver input through ToString,
''' copies the solver's answers into non-given cells, and sets verified from column, row and house
''' checks. fill then clicks each answer in using cellRects, while the icebreaker board enters one
''' chosen move at a time and rescans the ice between moves.
''' </summary>
Public MustInherit Class SudokuBoard
#Region "Constants"
    ''' <summary>
    ''' ReadBoard starts from smUnknown and keeps it only when the ice and border counts match none
    ''' of the other three values, which triggers the manual prompt.
    ''' </summary>
    Protected Enum SudokuMode
        smUnknown = 0
        smStandard = 1
        smIrregular = 2
        smIceBreaker = 3
    End Enum
    Protected Enum SudokuRegionType
        srtColumn = 0
        srtRow = 1
        srtHouse = 2
    End Enum
    ''' <summary>
    ''' Each side is its own bit, so one cell's border value is an Or of up to four sides; a cell
    ''' with black gaps to its right and below holds 4 Or 8 = 12, and housefill tests single sides
    ''' with And.
    ''' </summary>
    Protected Enum borderSides
        brdLeft = 1
        brdTop = 2
        brdRight = 4
        brdBottom = 8
    End Enum
#End Region

#Region "Classes"
    ''' <summary>
    ''' A value of 0 means empty. fixed marks a given, and solve overwrites only cells that are not
    ''' fixed.
    ''' </summary>
    Protected Class sudokuCell
        ' Property value for cell
        Public value As Byte
        Public houseNumber As Byte
        Public fixed As Boolean
        Public availMask As UInt16
        Public column As SudokuRegion
        Public row As SudokuRegion
        Public house As SudokuRegion
        Public isIce As Boolean = False

        ''' <summary>
        ''' IrregularBoard10 passes 9 as the house here, a number no real house 0–8 takes, so
        ''' identifyHouses can tell which cells are not yet assigned.
        ''' </summary>
        Public Sub New(_value As Byte, _houseNumber As Byte)
            value = _value
            houseNumber = _houseNumber
            fixed = _value > 0
        End Sub

        Public Sub New(_value As Byte, _x As Byte, _y As Byte)
            value = _value
            ' Numbers the 3×3 boxes row by row: x=4, y=7 gives (7\3)*3 + 4\3 = 6 + 1 = 7.
            houseNumber = (_y \ 3) * 3 + (_x \ 3)
            fixed = _value > 0
        End Sub
    End Class

    Protected Class SudokuRegion
        'Property type of region
        Public type As SudokuRegionType
        Public index As Byte
        Public cells As New List(Of sudokuCell)
        Public usedMask As UInt16

        Public Sub New(_type As SudokuRegionType, _index As Byte)
            type = _type
            index = _index
        End Sub

        ''' <summary>
        ''' Compares every pair of cells, so nine cells take 36 comparisons. Only a nonzero value is
        ''' ever compared, so empty cells never cause a failure. A region with gaps but no repeated
        ''' digit passes, and so does a region of zero or one cells, since the outer loop does not
        ''' run.
        ''' </summary>
        Public Function verify() As Boolean

            For i As Integer = 0 To cells.Count - 2
                If cells(i).value = 0 Then Continue For
                For j As Integer = i + 1 To cells.Count - 1
                    If cells(i).value = cells(j).value Then Return False
                Next
            Next

            Return True
        End Function
    End Class
#End Region

#Region "Members"
    Protected mode As SudokuMode
    Protected cellRects(8, 8) As Rectangle
    ''' <summary>
    ''' Indexed (column x, row y), both 0–8; derived constructors create every entry.
    ''' </summary>
    Protected cells(8, 8) As sudokuCell
    Public verified As Boolean
#End Region

#Region "Contructors"
    Public Sub New()
        ' Do nothing for now
    End Sub

    ''' <summary>
    ''' Expects at least 81 comma-separated numbers in row order, read at index x + y*9, so x=2, y=1
    ''' reads entry 11. Too few entries or a non-numeric entry throws. Houses are the standard 3×3
    ''' boxes.
    ''' </summary>
    Public Sub New(board As String)
        Dim values() As String = board.Split(","c)
        For y = 0 To 8
            For x = 0 To 8
                cells(x, y) = New sudokuCell(CByte(values(x + y * 9)), x, y)
            Next
        Next
    End Sub
#End Region

#Region "Initialization"
    ''' <summary>
    ''' Returns Nothing when the prompt is cancelled or answered with anything but 1, 2 or 3. The
    ''' cell rectangles used for sampling come from the standard layout whatever mode is later
    ''' chosen.
    ''' </summary>
    Shared Function ReadBoard(bmp As Bitmap) As SudokuBoard
        Dim mode As SudokuMode = SudokuMode.smUnknown
        Dim brdCells As Rectangle(,) = getAllCells(MSSBoard.brd10Standard)
        Dim icePixels, borderPixels, x As Integer
        Dim symbols(8, 8) As Integer
        Dim borders(8, 8) As Integer
        For x = 0 To 8
            For y = 0 To 8
                borders(x, y) = 0
                symbols(x, y) = 0
            Next
        Next
        For x = 0 To 8
            For y = 0 To 8
                ' Dette er det første indrykkede bogstavs plads der sammenligner
                Dim r As Rectangle = brdCells(x, y)
                Dim p As Color = bmp.GetPixel(r.X + 16, r.Y + 30)
                ' ToArgb of opaque white is -1, so a white sample pixel means an empty cell. Any
                ' other colour is mapped by hue: -1 stops in the debugger and is read as an empty
                ' cell, and 10 is counted as ice.
                If p.ToArgb() <> -1 Then
                    Dim symbol As Integer = scanResult.getSymbol(p.GetHue())
                    If symbol = -1 Then Debugger.Break() : symbol = 0
                    ' Counts ice cells, not pixels: each cell adds at most one.
                    If symbol = 10 Then icePixels += 1
                    symbols(x, y) = symbol
                Else
                    symbols(x, y) = 0
                End If
            Next
        Next

        ' For every gap between neighbouring cells, scans across it at the cell's centre line. The
        ' first opaque black pixel sets the matching side flag on both cells and ends that scan,
        ' so each of the 144 gaps (72 across, 72 down) adds at most one to borderPixels.
        For x = 0 To 8
            For y = 0 To 8
                If x < 8 Then
                    ' CInt rounds a half to the even number: Top 10 and Bottom 43 give 26.5, which
                    ' becomes 26.
                    Dim scanY As Integer = CInt((brdCells(x, y).Top + brdCells(x, y).Bottom) / 2)
                    Dim scanX1 As Integer = brdCells(x, y).Right
                    Dim scanX2 As Integer = brdCells(x + 1, y).Left
                    For dx As Integer = scanX1 To scanX2
                        Dim p As Color = bmp.GetPixel(dx, scanY)
                        ' Only exact opaque black counts; dark anti-aliased pixels do not set a
                        ' border.
                        If p.ToArgb = &HFF000000 Then
                            borders(x, y) = borders(x, y) Or borderSides.brdRight
                            borders(x + 1, y) = borders(x + 1, y) Or borderSides.brdLeft
                            borderPixels += 1
                            Exit For
                        End If
                    Next
                End If
                If y < 8 Then
                    Dim scanX As Integer = CInt((brdCells(x, y).Left + brdCells(x, y).Right) / 2)
                    Dim scanY1 As Integer = brdCells(x, y).Bottom
                    Dim scanY2 As Integer = brdCells(x, y + 1).Top
                    For dy As Integer = scanY1 To scanY2
                        Dim p As Color = bmp.GetPixel(scanX, dy)
                        If p.ToArgb = &HFF000000 Then
                            borders(x, y) = borders(x, y) Or borderSides.brdBottom
                            borders(x, y + 1) = borders(x, y + 1) Or borderSides.brdTop
                            borderPixels += 1
                            Exit For
                        End If
                    Next
                End If
            Next
        Next

        ' The three tests cannot all be true, so at most one sets the mode. For example, 1–35
        ' border gaps with no ice, or ice together with any border, fits none of them and leaves
        ' smUnknown.
        If icePixels = 0 And borderPixels = 0 Then mode = SudokuMode.smStandard
        If borderPixels >= 36 And icePixels = 0 Then mode = SudokuMode.smIrregular
        If icePixels > 0 And borderPixels = 0 Then mode = SudokuMode.smIceBreaker
        If mode = SudokuMode.smUnknown Then
            Dim msg As String = "Unknown board type [" & CStr(icePixels) & " ice," & CStr(borderPixels) & " irr], to manually select:" & vbCrLf & "1) Standard" & vbCrLf & "2) Irregular" & vbCrLf & "3) Icebreaker"
            Dim selMode As String = InputBox(msg)
            If selMode = "1" Then
                mode = SudokuMode.smStandard
            ElseIf selMode = "2" Then
                mode = SudokuMode.smIrregular
            ElseIf selMode = "3" Then
                mode = SudokuMode.smIceBreaker
            Else
                Return Nothing
            End If
        End If

        Dim myBoard As SudokuBoard = Nothing

        ' Only the irregular board needs the border flags, because it builds its houses from them.
        Select Case mode
            Case SudokuMode.smStandard
                myBoard = New StandardBoard10(bmp, symbols)
            Case SudokuMode.smIrregular
                myBoard = New IrregularBoard10(bmp, symbols, borders)
            Case SudokuMode.smIceBreaker
                myBoard = New IcebreakerBoard10(bmp, symbols)
        End Select

        Return myBoard
    End Function
#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns early when no cells have been built yet. The whole image is painted white first, so
    ''' anything already in it is erased before the grid and digits are drawn.
    ''' </summary>
    Public Overridable Sub render(img As Image)

        If cells(0, 0) Is Nothing Then Return

        ' "\" divides as Integer and drops the rest. One pixel is held back so the closing line at
        ' cs*9 stays inside the image; a 451-pixel square gives cs = 50.
        Dim cs As Integer = Math.Min((img.Width - 1) \ 9, (img.Height - 1) \ 9)
        Dim g As Graphics = Graphics.FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)

        ' Tegn gitter
        For x = 0 To 9
            g.DrawLine(Pens.Black, cs * x, 0, cs * x, cs * 9)
        Next
        For y = 0 To 9
            g.DrawLine(Pens.Black, 0, cs * y, cs * 9, cs * y)
        Next

        ' Udfyld celler
        For y = 0 To 8
            For x = 0 To 8
                ' Each cell's rectangle starts one pixel past a grid line and is cs-1 wide, so
                ' with cs = 50 and x = 2 it runs from 101 to 149, just before the line at 150.
                renderCell(cells(x, y), New Rectangle(x * cs + 1, y * cs + 1, cs - 1, cs - 1), g)
            Next
        Next

        ' Ryd brushes
        g.Dispose()
    End Sub
    ''' <summary>
    ''' Givens are drawn in black and solver answers in red, and empty cells draw nothing. The font
    ''' size is 60% of the rectangle height in points, so a height of 49 gives 29.4.
    ''' </summary>
    Protected Overridable Sub renderCell(cell As sudokuCell, rect As Rectangle, g As Graphics)
        ' Draw number
        If cell.value > 0 Then
            Dim font As Font = New Font("Arial", rect.Height * 0.6)
            Dim stringFormat As New StringFormat
            stringFormat.Alignment = StringAlignment.Center
            stringFormat.LineAlignment = StringAlignment.Center
            If cell.fixed Then
                g.DrawString(cell.value, font, Brushes.Black, rect, stringFormat)
            Else
                g.DrawString(cell.value, font, Brushes.Red, rect, stringFormat)
            End If
            stringFormat.Dispose()
            font.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Runs an external SudokuSolver.exe from the assembly's folder, writing the board text to its
    ''' standard input and reading its standard output. It also copies that text to the clipboard.
    ''' When clsIrregularSolver succeeds on the same input and its text differs, execution stops in
    ''' the debugger. Only the external output is then parsed, split on vbCrLf alone.
    ''' </summary>
    Public Sub solve_old()

        Dim board10 As String = Me.ToString
        Clipboard.SetText(board10)
        Dim basePath As String = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        Dim p As New Process()
        p.StartInfo.FileName = basePath & "\SudokuSolver.exe"
        p.StartInfo.CreateNoWindow = True
        p.StartInfo.RedirectStandardInput = True
        p.StartInfo.RedirectStandardOutput = True
        p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        p.StartInfo.WorkingDirectory = basePath
        p.StartInfo.UseShellExecute = False
        p.Start()
        p.StandardInput.Write(board10)
        p.WaitForExit()
        Dim res As String = p.StandardOutput.ReadToEnd
        p.Dispose()

        Dim mySolver As New clsIrregularSolver(True, board10)
        If mySolver.runDfs(0, 0) = 0 Then
            Dim res2 As String = mySolver.ToString
            If res <> res2 Then
                Debugger.Break()
            End If
        End If


        Dim lines() As String = res.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim row(8) As String
        For y = 0 To 8
            row = lines(y).Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
            For x = 0 To 8
                If Not cells(x, y).fixed Then cells(x, y).value = CByte(row(x))
            Next
        Next

        If Not verify() Then
            MsgBox("Verification failed!")
            verified = False
        Else
            verified = True
        End If
    End Sub

    ''' <summary>
    ''' A nonzero result from runDfs(0, 0) counts as failure: a message is shown, and both the cells
    ''' and verified stay as they were. ToString carries a house number for every cell, so one
    ''' solver serves standard, irregular and icebreaker boards alike.
    ''' </summary>
    Public Sub solve()

        Dim board10 As String = Me.ToString
        Dim mySolver As New clsIrregularSolver(True, board10)
        If mySolver.runDfs(0, 0) <> 0 Then
            MsgBox("Couldn't solve.")
            Exit Sub
        End If
        Dim res As String = mySolver.ToString
        ' The solver text must give nine lines, each splitting on "|" into at least nine values.
        ' The line index is y and the field index is x. Lines end in vbCrLf or, under Mono, vbLf.
        Dim lines() As String = res.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim row(8) As String
        For y = 0 To 8
            row = lines(y).Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
            For x = 0 To 8
                ' Givens are never overwritten, and a non-numeric field makes CByte throw.
                If Not cells(x, y).fixed Then cells(x, y).value = CByte(row(x))
            Next
        Next

        ' The solver's values stay in the cells even when verification fails.
        If Not verify() Then
            MsgBox("Verification failed!")
            verified = False
        Else
            verified = True
        End If
    End Sub

    ''' <summary>
    ''' Clicks each answered cell that is not a given into the game window at offset: the cell,
    ''' then its number on the game's number pad.
    ''' </summary>
    Public Overridable Sub fill(offset As Point)
        For y = 0 To 8
            For x = 0 To 8
                If Not cells(x, y).fixed AndAlso cells(x, y).value > 0 Then enterCell(x, y, offset)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Clicks the centre of the cell's screen rectangle, moved by offset, and then the pad button
    ''' for the digit: value 1 uses numberPad(0). Callers pass only cells whose value is above 0. A
    ''' rectangle at X 100 that is 41 wide is clicked at offset.X + 120.
    ''' </summary>
    Protected Sub enterCell(x As Integer, y As Integer, offset As Point)
        Dim rect As Rectangle = cellRects(x, y)
        mouseClick(offset.X + rect.X + rect.Width \ 2, offset.Y + rect.Y + rect.Height \ 2, parameters.speed)
        Dim pad As Point = parameters.numberPad(cells(x, y).value - 1)
        mouseClick(offset.X + pad.X, offset.Y + pad.Y, parameters.speed)
    End Sub

    ''' <summary>
    ''' Builds the solver input. The first line is "9". Next comes one "house index value" line per
    ''' given, in row order, where index is the cell's position within its house counted in that
    ''' same order. Then come "-1", a blank line, and a nine-line grid of "house index" pairs
    ''' separated by two spaces. In a standard board, cell (4,0) is the second cell of house 1, so a
    ''' given 5 there prints "1 1 5".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As New Text.StringBuilder
        Dim hu As New Text.StringBuilder
        sb.AppendLine(9)
        Dim counters(8) As Integer
        For i = 0 To 8
            counters(i) = 0
        Next
        For y = 0 To 8
            For x = 0 To 8
                Dim c As sudokuCell = cells(x, y)
                If c.fixed Then
                    ' The counter is read here, before it is incremented below, and it rises for
                    ' every cell, not only givens. The index in a given's line therefore matches
                    ' that cell's entry in the grid.
                    sb.AppendLine($"{c.houseNumber} {counters(c.houseNumber)} {c.value}")
                End If
                If x > 0 Then
                    hu.Append("  ")
                End If
                hu.Append($"{c.houseNumber} {counters(c.houseNumber)}")
                counters(c.houseNumber) += 1
            Next
            hu.AppendLine()
        Next
        sb.AppendLine("-1")
        sb.AppendLine()
        sb.Append(hu.ToString)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Builds fresh regions from the current cells on each call: nine columns, nine rows, and nine
    ''' houses grouped by houseNumber. Irregular boards are therefore checked against their own
    ''' houses. It stops at the first region with a repeated digit; empty cells never fail.
    ''' </summary>
    Private Function verify() As Boolean

        ' Create regions 
        Dim columns As New List(Of SudokuRegion)
        Dim rows As New List(Of SudokuRegion)
        Dim houses As New List(Of SudokuRegion)

        For i As Integer = 0 To 8
            columns.Add(New SudokuRegion(SudokuRegionType.srtColumn, CByte(i)))
            rows.Add(New SudokuRegion(SudokuRegionType.srtRow, CByte(i)))
            houses.Add(New SudokuRegion(SudokuRegionType.srtHouse, CByte(i)))
        Next

        For y As Integer = 0 To 8
            For x As Integer = 0 To 8
                columns(x).cells.Add(cells(x, y))
                rows(y).cells.Add(cells(x, y))
                houses(cells(x, y).houseNumber).cells.Add(cells(x, y))
            Next
        Next

        For i As Integer = 0 To 8
            If Not columns(i).verify Then Return False
            If Not rows(i).verify Then Return False
            If Not houses(i).verify Then Return False
        Next
        Return True
    End Function
#End Region
End Class

#Region "Derived classes"
Public Class StandardBoard10
    Inherits SudokuBoard
    Public Sub New(bmp As Bitmap, symbols As Integer(,))
        ' The bitmap is not read here; the cell values come from the symbols already sampled, and
        ' 0 stays an empty, non-given cell.
        cellRects = getAllCells(MSSBoard.brd10Standard)
        For y = 0 To 8
            For x = 0 To 8
                cells(x, y) = New sudokuCell(symbols(x, y), x, y)
            Next
        Next
    End Sub
End Class


Public Class IrregularBoard10
    Inherits SudokuBoard


    Private Class irregularHouse
        Private number As Byte
        Private hue As Decimal
        Private bgColor As Color
        Public Sub New(_number As Byte)
            number = _number
        End Sub
    End Class

    Private houses(8) As irregularHouse
    Private lastHouse As Integer = -1

    ''' <summary>
    ''' Cells are created with house 9 before identifyHouses runs, because that marker is how it
    ''' finds unassigned cells.
    ''' </summary>
    Public Sub New(bmp As Bitmap, symbols As Integer(,), borders As Integer(,))
        cellRects = getAllCells(MSSBoard.brd10Irregular)
        For y = 0 To 8
            For x = 0 To 8
                cells(x, y) = New sudokuCell(symbols(x, y), 9)
            Next
        Next

        identifyHouses(borders)

        For i = 0 To 8
            houses(i) = New irregularHouse(i)
        Next

    End Sub

    Public Sub identifyHouses(borders As Integer(,))
        ' Houses are numbered in the column-major order of their first cell. More than nine
        ' enclosed areas give numbers above 8, which overrun the nine-entry lists in verify and
        ' ToString.
        Dim nextHouse As Integer = 0
        For x = 0 To 8
            For y = 0 To 8
                ' Each cell still at 9 starts a new flood fill. With the standard 3×3 borders,
                ' (0,0) gets house 0, (0,3) house 1, (0,6) house 2 and (3,0) house 3, unlike the
                ' row-order numbering of the standard constructor, where (3,0) is house 1.
                If cells(x, y).houseNumber = 9 Then
                    housefill(x, y, borders, nextHouse)
                    nextHouse += 1
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Recursive depth-first fill. A neighbour is entered only while it is still 9 and this cell
    ''' has no border flag on that side. ReadBoard sets each gap's flag on both cells, so testing
    ''' only the current cell's flags is enough. The recursion can go up to 81 calls deep.
    ''' </summary>
    Private Sub housefill(c As Integer, r As Integer, borders As Integer(,), houseNumber As Integer)
        ' Assigning the house before recursing stops cells from being revisited, so the fill ends.
        cells(c, r).houseNumber = houseNumber

        If c > 0 AndAlso cells(c - 1, r).houseNumber = 9 AndAlso (borders(c, r) And borderSides.brdLeft) = 0 Then
            housefill(c - 1, r, borders, houseNumber)
        End If
        If r > 0 AndAlso cells(c, r - 1).houseNumber = 9 AndAlso (borders(c, r) And borderSides.brdTop) = 0 Then
            housefill(c, r - 1, borders, houseNumber)
        End If
        If c < 8 AndAlso cells(c + 1, r).houseNumber = 9 AndAlso (borders(c, r) And borderSides.brdRight) = 0 Then
            housefill(c + 1, r, borders, houseNumber)
        End If
        If r < 8 AndAlso cells(c, r + 1).houseNumber = 9 AndAlso (borders(c, r) And borderSides.brdBottom) = 0 Then
            housefill(c, r + 1, borders, houseNumber)
        End If

    End Sub

    ''' <summary>
    ''' Draws the base grid and digits first, then a 3-pixel line wherever neighbouring cells have
    ''' different houses. The cell size uses the same formula as the base, so the lines fall on the
    ''' thin grid lines. Each shared edge is drawn from both of its cells at the same coordinates.
    ''' </summary>
    Public Overrides Sub render(img As Image)
        MyBase.render(img)

        ' draw guides
        Dim g As Graphics = Graphics.FromImage(img)
        Dim gridPen As New Pen(Color.Black, 3)
        Dim cs As Integer = Math.Min((img.Width - 1) \ 9, (img.Height - 1) \ 9)
        For x = 0 To 8
            For y = 0 To 8
                Dim rect As New Rectangle(cs * x, cs * y, cs, cs)
                ' left borders
                If x > 0 AndAlso cells(x - 1, y).houseNumber <> cells(x, y).houseNumber Then
                    g.DrawLine(gridPen, New Point(rect.Left, rect.Top), New Point(rect.Left, rect.Bottom))
                End If
                'top
                If y > 0 AndAlso cells(x, y - 1).houseNumber <> cells(x, y).houseNumber Then
                    g.DrawLine(gridPen, New Point(rect.Left, rect.Top), New Point(rect.Right, rect.Top))
                End If
                'right
                If x < 8 AndAlso cells(x + 1, y).houseNumber <> cells(x, y).houseNumber Then
                    g.DrawLine(gridPen, New Point(rect.Right, rect.Top), New Point(rect.Right, rect.Bottom))
                End If
                'bottom
                If y < 8 AndAlso cells(x, y + 1).houseNumber <> cells(x, y).houseNumber Then
                    g.DrawLine(gridPen, New Point(rect.Left, rect.Bottom), New Point(rect.Right, rect.Bottom))
                End If
            Next
        Next
        gridPen.Dispose()
        g.Dispose()
    End Sub

End Class


Public Class IcebreakerBoard10
    Inherits SudokuBoard

    Public ice(8, 8) As Boolean

    ''' <summary>
    ''' Symbol 10 marks ice. An ice cell starts empty and not fixed, and the ice array mirrors isIce
    ''' so getBestMove and rescanIce can index it directly.
    ''' </summary>
    Public Sub New(bmp As Bitmap, symbols As Integer(,))
        cellRects = getAllCells(MSSBoard.brd10Icebreaker)
        For y = 0 To 8
            For x = 0 To 8
                If symbols(x, y) = 10 Then
                    cells(x, y) = New sudokuCell(0, x, y)
                Else
                    cells(x, y) = New sudokuCell(symbols(x, y), x, y)
                End If
                cells(x, y).isIce = symbols(x, y) = 10
                ice(x, y) = cells(x, y).isIce
            Next
        Next
    End Sub

    ''' <summary>
    ''' Averages the hue over a strip three pixels high across the cell's middle, starting a quarter
    ''' of the width in and half the width wide. Both loops include Right and Bottom, so
    ''' (Width+1)*(Height+1) pixels are summed, which matches the divisor: a 40×40 cell at (100,200)
    ''' samples x 110–130 and y 219–222, 84 pixels. The cell counts as ice when the average is
    ''' within 4 of 189.
    ''' </summary>
    Private Function testIceCell(bmp As Bitmap, x As Integer, y As Integer) As Boolean
        Dim rect As Rectangle = cellRects(x, y)
        Dim inner As New Rectangle(rect.X + rect.Width * 0.25, rect.Y + rect.Height \ 2 - 1, rect.Width \ 2, 3)
        Dim hue As Decimal = 0
        For x2 = inner.Left To inner.Right
            For y2 = inner.Top To inner.Bottom
                Dim p As Color = bmp.GetPixel(x2, y2)
                hue += p.GetHue
            Next
        Next
        hue /= (inner.Width + 1) * (inner.Height + 1)
        Return Math.Abs(hue - 189) < 4
    End Function

    ''' <summary>
    ''' The light-blue fill is painted before the base draws the digit, so the digit stays visible
    ''' on top.
    ''' </summary>
    Protected Overrides Sub renderCell(cell As sudokuCell, rect As Rectangle, g As Graphics)
        If cell.isIce Then
            Dim b As Brush = New SolidBrush(Color.LightBlue)
            g.FillRectangle(b, rect)
            b.Dispose()
        End If
        MyBase.renderCell(cell, rect, g)
    End Sub

    ''' <summary>
    ''' Enters the move getBestMove picks, then rescans the ice, until the game shows its end or
    ''' no move is left. An entered cell is marked fixed, so it is not picked again.
    ''' </summary>
    Public Overrides Sub fill(offset As Point)
        Do
            Dim move As Point = getBestMove()
            ' getBestMove gives Point(0, 0) when nothing is left to pick.
            Dim cell As sudokuCell = cells(move.X, move.Y)
            ' Ends the loop when the picked cell has nothing to enter, is still ice, or was
            ' already entered.
            If cell.value = 0 OrElse cell.isIce OrElse cell.fixed Then Exit Do
            enterCell(move.X, move.Y, offset)
            ' Marking the cell fixed keeps it out of later candidate lists; the loop continues
            ' only while rescanIce returns True.
            cell.fixed = True
        Loop While rescanIce()
    End Sub

    ''' <summary>
    ''' Prefers the cell whose row and column hold the most ice. A candidate with 2 ice cells in its
    ''' row and 1 in its column goes into bucket 3. Within a bucket the first cell found wins,
    ''' scanning columns left to right and each top to bottom. Bucket 0 is never returned.
    ''' </summary>
    Private Function getBestMove() As Point
        Dim movelist(16) As List(Of Point)
        For i = 0 To 16
            movelist(i) = New List(Of Point)
        Next

        For x = 0 To 8
            For y = 0 To 8
                Dim cell As sudokuCell = cells(x, y)
                ' Candidates are filled cells that are neither fixed nor ice. They are bucketed by
                ' the ice count along their row and column, which is 16 at most.
                If cell.value > 0 And (Not cell.isIce) And (Not cell.fixed) Then
                    Dim matches As Integer = 0
                    For i = 0 To 8
                        If ice(i, y) Then matches += 1
                        If ice(x, i) Then matches += 1
                    Next
                    movelist(matches).Add(New Point(x, y))
                End If
            Next
        Next

        For i = 16 To 1 Step -1
            If movelist(i).Count > 0 Then
                Return movelist(i)(0)
            End If
        Next

    End Function

    ''' <summary>
    ''' Takes a fresh snapshot and returns False, stopping fill, when there is none or when one
    ''' fixed pixel shows the end-of-game colour. Otherwise it retests each cell still marked as ice
    ''' and only ever clears ice, never sets it. Each snapshot taken is disposed on both paths.
    ''' </summary>
    Private Function rescanIce() As Boolean
        Dim snapshot As Bitmap = snapWindow(False)
        If snapshot Is Nothing Then Return False

        ' Read at fixed snapshot coordinates; the fill offset is not applied here.
        Dim hdr As Color = snapshot.GetPixel(373, 162)
        Dim headerColor As Integer = hdr.ToArgb
        If headerColor = &HFFF15A24 Then
            ' This indicates end of game.
            snapshot.Dispose()
            Return False
        End If


        For x = 0 To 8
            For y = 0 To 8
                If ice(x, y) Then
                    ' solve gave ice cells values, since they are not fixed, so a cell cleared
                    ' here becomes a candidate for getBestMove. It also lowers the ice count of
                    ' the cells in its row and column.
                    If Not testIceCell(snapshot, x, y) Then
                        ice(x, y) = False
                        cells(x, y).isIce = False
                    End If
                End If
            Next
        Next


        snapshot.Dispose()
        Return True
    End Function

End Class
#End Region
