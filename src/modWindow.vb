Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' The user32 calls the program makes, the settings it shares, and the capture of the game window.
''' </summary>
Module modWindow
    Public parameters As clsParameters

    ''' <summary>
    ''' Sequential layout keeps the fields in the order Left, Top, Right, Bottom, which is the order
    ''' GetWindowRect fills them.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure RECT
        Public Left, Top, Right, Bottom As Integer
    End Structure

    ''' <summary>
    ''' EnumWindows calls this once per top-level window; returning True asks it to go on to the
    ''' next one.
    ''' </summary>
    Public Delegate Function EnumWindowsProc(hWnd As IntPtr, lParam As IntPtr) As Boolean

    Declare Function SetWindowPos Lib "user32" (hWnd As IntPtr, hWndInsertAfter As IntPtr, X As Integer, Y As Integer, cx As Integer, cy As Integer, uFlags As Integer) As Boolean
    Declare Function SetCursorPos Lib "user32" (X As Integer, Y As Integer) As Boolean
    Declare Sub mouse_event Lib "user32" (dwFlags As Integer, dx As Integer, dy As Integer, dwData As Integer, dwExtraInfo As Integer)
    Declare Function EnumWindows Lib "user32" (lpEnumFunc As EnumWindowsProc, lParam As IntPtr) As Boolean
    Declare Function GetWindowText Lib "user32" (hWnd As IntPtr, lpString As StringBuilder, nMaxCount As Integer) As Integer
    Declare Function GetClassName Lib "user32" (hWnd As IntPtr, lpClassName As StringBuilder, nMaxCount As Integer) As Integer
    Declare Function GetWindowThreadProcessId Lib "user32" (hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    Declare Function GetWindowRect Lib "user32" (hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
    Declare Function SetForegroundWindow Lib "user32" (hWnd As IntPtr) As Boolean

    ''' <summary>
    ''' Captures the game's window from the screen and keeps its position in
    ''' parameters.windowOffset; Nothing, after a message, when no game window is open.
    ''' </summary>
    Public Function snapWindow(activate As Boolean) As Bitmap
        Dim windows As New List(Of ManagedWindow)
        ' The callback runs synchronously for every top-level window, so the list is complete when
        ' EnumWindows returns; titles and class names longer than the 256-character buffers come
        ' back cut short.
        EnumWindows(Function(hWnd, lParam)
                        Dim title As New StringBuilder(256), className As New StringBuilder(256)
                        GetWindowText(hWnd, title, title.Capacity)
                        GetClassName(hWnd, className, className.Capacity)
                        Dim pid As Integer = 0
                        GetWindowThreadProcessId(hWnd, pid)
                        Dim owner As Process = Nothing
                        ' A pid of 0 means no owner was found; a process that exits between the
                        ' two calls raises ArgumentException, and owner then stays Nothing.
                        If pid <> 0 Then
                            Try
                                owner = Process.GetProcessById(pid)
                            Catch ex As ArgumentException
                                ' The process has exited.
                            End Try
                        End If
                        windows.Add(New ManagedWindow(hWnd, title.ToString, owner, className.ToString))
                        Return True
                    End Function, IntPtr.Zero)

        ' Only an exact, case-sensitive title match counts, and Find takes the first one in
        ' enumeration order.
        Dim game As ManagedWindow = windows.Find(Function(w) w.Title = "Microsoft Sudoku")
        If game Is Nothing Then
            MsgBox("The game's window was not found. Start the game first.")
            Return Nothing
        End If
        ' CopyFromScreen copies whatever is visible at the rectangle, so activating first keeps
        ' other windows from appearing in the capture.
        If activate Then SetForegroundWindow(game.Handle)

        Dim r As RECT
        GetWindowRect(game.Handle, r)
        ' The size comes from the window rectangle: a borderless 540×700 window at (620, 0) gives
        ' the rectangle (620, 0)-(1160, 700) and a 540×700 bitmap.
        Dim bmp As New Bitmap(r.Right - r.Left, r.Bottom - r.Top)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(r.Left, r.Top, 0, 0, bmp.Size)
        End Using
        ' Board and pad positions are read in window coordinates, so this offset turns them into
        ' screen positions; for example, pad point (42, 662) plus (620, 0) gives (662, 662).
        parameters.windowOffset = New Point(r.Left, r.Top)
        Return bmp
    End Function
End Module
