''' <summary>
''' Reads one cell: the symbol from ink hue, and the gap between each edge of rect and the first ink
''' found, the whole width or height where none is.
''' </summary>
Public Class scanResult
    Public symbol As Integer
    Public margins As Rectangle

    Public Shared Function getSymbol(hue As Decimal) As Integer
        ' Slot 0 is never tested because the loop starts at 1. The entry 0 also matches hues just
        ' under 360, since hue wraps around: hue 358 gives 360 - 358 = 2 < 2.6, so it returns 7.
        Dim hues() As Decimal = {-999, 106, 172, 215, 239, 258, 330, 0, 347, 35, 190}
        For i = 1 To 10
            If Math.Abs(hue - hues(i)) < 2.6D OrElse _
                    (hues(i) = 0 AndAlso (360 - hue) < 2.6D) Then
                Return i
            End If
        Next
        ' No hue lies within 2.6 degrees of any entry.
        Return -1
    End Function

    Public Sub New()
        symbol = -1
    End Sub

    Public Sub New(bmp As Bitmap, rect As Rectangle)
        symbol = -1
        Dim l, r, t, b As Integer
        ' Each starts one step past its scan, which means no ink found.
        l = rect.Right : r = rect.Left - 1 : t = rect.Bottom : b = rect.Top - 1

        Dim i, j As Integer
        ' Scans columns from the left edge to the middle. A pixel counts as ink when it is not
        ' opaque white (ToArgb -1) and its brightness is under 0.85.
        For i = rect.Left To CInt((rect.Right + rect.Left) / 2)
            For j = rect.Top To rect.Bottom - 1
                Dim col = bmp.GetPixel(i, j)
                If col.ToArgb <> -1 AndAlso col.GetBrightness < 0.85 Then
                    l = i
                    Dim sym = getSymbol(col.GetHue)
                    If sym = -1 Then Debugger.Break()
                    ' Every edge hit must agree on the symbol. The first hit sets it and later
                    ' hits only check it.
                    If symbol >= 0 AndAlso symbol <> sym Then Debugger.Break()
                    If symbol = -1 Then symbol = sym
                    Exit For
                End If
            Next
            If l < rect.Right Then Exit For
        Next

        For i = rect.Right - 1 To CInt((rect.Right + rect.Left) / 2) Step -1
            For j = rect.Top To rect.Bottom - 1
                Dim col = bmp.GetPixel(i, j)
                If col.ToArgb <> -1 AndAlso col.GetBrightness < 0.85 Then
                    r = i
                    Dim sym = getSymbol(col.GetHue)
                    If sym = -1 Then Debugger.Break()
                    If symbol >= 0 AndAlso symbol <> sym Then Debugger.Break()
                    If symbol = -1 Then symbol = sym
                    Exit For
                End If
            Next
            If r >= rect.Left Then Exit For
        Next

        For j = rect.Top To CInt((rect.Top + rect.Bottom) / 2)
            For i = rect.Left To rect.Right - 1
                Dim col = bmp.GetPixel(i, j)
                If col.ToArgb <> -1 AndAlso col.GetBrightness < 0.85 Then
                    t = j
                    Dim sym = getSymbol(col.GetHue)
                    If sym = -1 Then Debugger.Break()
                    If symbol >= 0 AndAlso symbol <> sym Then Debugger.Break()
                    If symbol = -1 Then symbol = sym
                    Exit For
                End If
            Next
            If t < rect.Bottom Then Exit For
        Next

        For j = rect.Bottom - 1 To CInt((rect.Top + rect.Bottom) / 2) Step -1
            For i = rect.Left To rect.Right - 1
                Dim col = bmp.GetPixel(i, j)
                If col.ToArgb <> -1 AndAlso col.GetBrightness < 0.85 Then
                    b = j
                    Dim sym = getSymbol(col.GetHue)
                    If sym = -1 Then Debugger.Break()
                    If symbol >= 0 AndAlso symbol <> sym Then Debugger.Break()
                    If symbol = -1 Then symbol = sym
                    Exit For
                End If
            Next
            If b >= rect.Top Then Exit For
        Next

        ' Margins are distances, not coordinates. With rect.Left 100 and ink first at column 112,
        ' the left margin is 12. Right and Bottom are exclusive, so the last pixels inside are one
        ' less.
        margins = Rectangle.FromLTRB(l - rect.Left, t - rect.Top, rect.Right - 1 - r, rect.Bottom - 1 - b)
    End Sub
End Class
