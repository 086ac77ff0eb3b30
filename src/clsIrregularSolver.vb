' Solves an irregular Sudoku with n regions of n cells each. Values are stored by region and slot,
' and tables map that layout to rows and columns. The constructor parses the puzzle text into
' these tables. runDfs then fills the empty cells by backtracking, using the two check functions.
' ToString prints the board row by row and shows -1 for any cell still empty.
Imports System.Text
Public Class clsIrregularSolver
    Dim n As Integer
    ''' <summary>
    ''' Values indexed by region then slot; -1 marks an empty cell.
    ''' </summary>
    Dim boardByRegion As List(Of List(Of Integer))
    ''' <summary>
    ''' For each row and column, the region and slot of that cell, as X and Y.
    ''' </summary>
    Dim boardByRow As List(Of List(Of Point))
    ''' <summary>
    ''' Inverse of boardByRow: for each region and slot, the row and column, as X and Y.
    ''' </summary>
    Dim regionToRowCol As List(Of List(Of Point))
    ''' <summary>
    ''' True for clue cells, which runDfs never changes.
    ''' </summary>
    Dim filled As List(Of List(Of Boolean))
    ''' <summary>
    ''' Empty cells hold -1, so they never clash with a guess from 1 to n.
    ''' </summary>
    Public Function checkValidInRegion(guess As Integer, region As List(Of Integer)) As Boolean
        For i As Integer = 0 To region.Count - 1
            If region(i) = guess Then Return False
        Next
        Return True
    End Function
    Public Function checkValidInRowCol(guess As Integer, row As Integer, col As Integer, boardByRegion As List(Of List(Of Integer)), boardByRow As List(Of List(Of Point))) As Boolean
        Dim pointList As List(Of Point) = boardByRow(row)
        ' Each row has n cells, so this count also bounds the column scan below.
        For i As Integer = 0 To pointList.Count - 1
            If boardByRegion(pointList(i).X)(pointList(i).Y) = guess Then Return False
        Next
        For i As Integer = 0 To pointList.Count - 1
            ' Row i at column col walks down the column; both loops read values through the region
            ' table.
            If boardByRegion(boardByRow(i)(col).X)(boardByRow(i)(col).Y) = guess Then Return False
        Next
        Return True
    End Function
    Public Sub New(silent As Boolean, inputString As String)
        ' Lines end in vbCrLf or, under Mono, vbLf; a trailing vbCr converts like a space.
        Dim allLines() As String = inputString.Split(vbLf)
        n = allLines(0)
        boardByRegion = New List(Of List(Of Integer))
        For i As Integer = 0 To n - 1
            boardByRegion.Add(New List(Of Integer))
            For j As Integer = 0 To n - 1
                boardByRegion(i).Add(-1)
            Next
        Next
        boardByRow = New List(Of List(Of Point))
        For i As Integer = 0 To n - 1
            boardByRow.Add(New List(Of Point))
            For j As Integer = 0 To n - 1
                boardByRow(i).Add(New Point(-1, -1))
            Next
        Next
        regionToRowCol = New List(Of List(Of Point))
        For i As Integer = 0 To n - 1
            regionToRowCol.Add(New List(Of Point))
            For j As Integer = 0 To n - 1
                regionToRowCol(i).Add(New Point(-1, -1))
            Next
        Next
        filled = New List(Of List(Of Boolean))
        For i As Integer = 0 To n - 1
            filled.Add(New List(Of Boolean))
            For j As Integer = 0 To n - 1
                filled(i).Add(False)
            Next
        Next

        Dim line As Integer = 1
        ' Clue lines hold "region slot value", and a region of -1 ends the clues.
        While allLines(line) <> Nothing
            Dim temp() As String = allLines(line).Split(" ")
            Dim region As Integer = temp(0)
            If region <> -1 Then
                Dim slot As Integer = temp(1)
                Dim value As Integer = temp(2)
                boardByRegion(region)(slot) = value
                filled(region)(slot) = True
            Else
                Exit While
            End If
            line += 1
        End While
        For i As Integer = 0 To n - 1
            ' line still points at the -1 line, so adding 2 skips it and one more line before the
            ' n layout rows of "region slot" pairs.
            Dim temp() As String = allLines(line + i + 2).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            For j As Integer = 0 To n - 1
                Dim region As Integer = temp(j * 2)
                Dim slot As Integer = temp(j * 2 + 1)
                boardByRow(i)(j) = New Point(region, slot)
                ' Filling the inverse table in the same pass keeps both mappings consistent.
                regionToRowCol(region)(slot) = New Point(i, j)
            Next
        Next

    End Sub
    ''' <summary>
    ''' Returns 0 once every region is filled and -1 if no value fits here. Cells are visited region
    ''' by region and slot by slot; for n=4, region 1 slot 3 is followed by region 2 slot 0.
    ''' </summary>
    Public Function runDfs(region As Integer, jth As Integer) As Integer
        Dim regionLength As Integer = boardByRegion.Count
        If region >= regionLength Then
            Return 0
        End If

        If filled(region)(jth) Then
            If jth < regionLength - 1 Then
                Return runDfs(region, jth + 1)
            Else
                Return runDfs(region + 1, 0)
            End If
        End If
        For i As Integer = 1 To regionLength
            If checkValidInRegion(i, boardByRegion(region)) AndAlso checkValidInRowCol(i, regionToRowCol(region)(jth).X, regionToRowCol(region)(jth).Y, boardByRegion, boardByRow) Then
                boardByRegion(region)(jth) = i
                If jth < regionLength - 1 Then
                    ' A 0 from deeper means the whole board is solved, so the placed value is
                    ' kept.
                    If runDfs(region, jth + 1) = 0 Then
                        Return 0
                    End If
                ElseIf runDfs(region + 1, 0) = 0 Then
                    Return 0
                End If
                ' Undo before trying the next value so the checks don't see a rejected guess.
                boardByRegion(region)(jth) = -1
            End If
        Next

        Return -1
    End Function
    Public Overrides Function ToString() As String
        Dim t As New StringBuilder()
        For i As Integer = 0 To n - 1
            For j As Integer = 0 To n - 1
                ' Row i, column j is read through its region and slot.
                t.Append("|" & boardByRegion(boardByRow(i)(j).X)(boardByRow(i)(j).Y))
            Next
            t.AppendLine("|")
        Next
        Return t.ToString()
    End Function
End Class
