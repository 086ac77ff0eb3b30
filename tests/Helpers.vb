Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's code on a UI thread against the game stand-in, answers its dialogs and reads
''' its boards.
''' </summary>
Module Helpers
    Public ReadOnly Root As String = FindRoot()

    Private Function FindRoot() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.Directory.Exists(IO.Path.Combine(dir, "stubs", "puzzles"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Return dir
    End Function

    Public Function PuzzleLines(name As String) As String()
        Return IO.File.ReadAllLines(IO.Path.Combine(Root, "stubs", "puzzles", name))
    End Function

    ''' <summary>
    ''' Runs action on a thread of its own, as the program's UI thread, and fails as it fails.
    ''' </summary>
    Public Sub OnUi(action As Action)
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    action()
                                Catch ex As Exception
                                    failure = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>
    ''' Starts the game stand-in showing a puzzle of stubs/puzzles, and waits for its window. A
    ''' stand-in that ends before its window is up, as one did once on a CI machine, is started once
    ''' more; a second end fails with what it printed.
    ''' </summary>
    Public Function StartGame(puzzle As String, Optional game As String = "Sudoku") As Process
        Dim info As New ProcessStartInfo("mono", $"""{IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SudokuGame.exe")}"" ""{Root}/stubs/puzzles/{puzzle}"" ""{game}""")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Dim errors As New Text.StringBuilder
        For attempt = 1 To 2
            Dim p As Process = Process.Start(info)
            AddHandler p.ErrorDataReceived, Sub(sender, e) errors.AppendLine(e.Data)
            p.BeginErrorReadLine()
            If p.StandardOutput.ReadLine() = "ready" Then
                Thread.Sleep(300)
                Return p
            End If
            p.WaitForExit()
            Thread.Sleep(1000)
        Next
        Throw New Exception("The game stand-in ended before its window was up:" & vbLf & errors.ToString)
    End Function

    ''' <summary>
    ''' Runs action while a timer answers each dialog it opens: reply goes into an InputBox, which
    ''' Nothing cancels; a message box is closed. Gives the dialogs' texts.
    ''' </summary>
    Public Function WithDialogs(reply As String, action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                       If Not f.Modal Then Continue For
                                       Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       If field IsNot Nothing Then
                                           texts.Add(field.GetValue(f))
                                           f.Close()
                                           Continue For
                                       End If
                                       texts.Add(f.Controls.OfType(Of Label).First().Text)
                                       If reply Is Nothing Then
                                           f.Close()
                                       Else
                                           f.Controls.OfType(Of TextBox).First().Text = reply
                                           CType(f.AcceptButton, Button).PerformClick()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return texts
    End Function

    ''' <summary>
    ''' One field of every cell of a board, row by row, a line a row: "value", "houseNumber" or
    ''' "isIce" (as 1 or 0).
    ''' </summary>
    Public Function Grid(board As SudokuBoard, member As String) As String
        Dim cells As Array = GetType(SudokuBoard).GetField("cells", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(board)
        Dim sb As New Text.StringBuilder
        For y = 0 To 8
            For x = 0 To 8
                Dim cell As Object = cells.GetValue(x, y)
                Dim v As Object = cell.GetType().GetField(member).GetValue(cell)
                sb.Append(If(TypeOf v Is Boolean, If(v, 1, 0), CInt(v)))
            Next
            sb.Append(vbLf)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The grid of a puzzle file's first nine lines, as Grid writes values: ice and empty are 0.
    ''' </summary>
    Public Function Givens(puzzle As String) As String
        Return String.Join(vbLf, PuzzleLines(puzzle).Take(9)).Replace("."c, "0"c).Replace("#"c, "0"c) & vbLf
    End Function

    Public Function Answer(puzzle As String) As String
        Return String.Join(vbLf, PuzzleLines(puzzle.Replace(".txt", ".answer"))) & vbLf
    End Function

    ''' <summary>
    ''' Reads the board the stand-in shows now, as frmSudoku's Read does.
    ''' </summary>
    Public Function ReadGame() As SudokuBoard
        Return SudokuBoard.ReadBoard(snapWindow(True))
    End Function
End Module
