Public Enum MSSBoard
    brd10Standard
    brd10Irregular
    brd10Icebreaker
End Enum

Module modCells
    Dim cellRects(8, 8) As Rectangle
    Dim crInit As Boolean = False

    Public Function getCellRect(ByVal x As Integer, ByVal y As Integer, _
                                brd As MSSBoard) As Rectangle
        If Not crInit Then initCellRect(brd)
        Return cellRects(x, y)
    End Function

    Public Function getAllCells(brd As MSSBoard) As Rectangle(,)
        If Not crInit Then initCellRect(brd)
        ' Returns the shared array itself, so a caller's changes affect every later lookup.
        Return cellRects
    End Function

    Private Sub initCellRect(brd As MSSBoard)
        ' The three boards share one layout: 44-pixel cells 4 pixels apart, under the header band.
        ' cellRects(column, row) is in the coordinates of the window capture.
        For x = 0 To 8
            For y = 0 To 8
                cellRects(x, y) = New Rectangle(20 + x * 48, 190 + y * 48, 44, 44)
            Next
        Next
        crInit = True
    End Sub

    Public Sub mouseClick(ByVal x As Integer, ByVal y As Integer, _
                          ByVal delay As Integer)

        SetCursorPos(x, y)
        System.Threading.Thread.Sleep(25)
        'left button down and up
        mouse_event(6, x, y, 0, 0)
        System.Threading.Thread.Sleep(delay)

    End Sub

End Module
