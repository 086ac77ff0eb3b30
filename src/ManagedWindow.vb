''' <summary>
''' Holds one native window's handle, title text, native class name and owning process, set through
''' the properties or all at once by the four-argument constructor. ToString joins them with " —- "
''' separators and adds the process name only when an owning process is set. Title and ClassName
''' start as empty strings, Handle at zero and OwningProcess at Nothing.
''' </summary>
Public Class ManagedWindow

#Region " Properties "
    Private _Title As String = String.Empty
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    Private _Handle As IntPtr
    Public Property Handle() As IntPtr
        Get
            Return _Handle
        End Get
        Set(ByVal value As IntPtr)
            _Handle = value
        End Set
    End Property

    Private _OwningProcess As Process
    Public Property OwningProcess() As Process
        Get
            Return _OwningProcess
        End Get
        Set(ByVal value As Process)
            _OwningProcess = value
        End Set
    End Property

    Private _ClassName As String = String.Empty
    Public Property ClassName() As String
        Get
            Return _ClassName
        End Get
        Set(ByVal value As String)
            _ClassName = value
        End Set
    End Property

#End Region

#Region " Construction "
    ''' <summary>
    ''' Leaves every field at its default, so ToString gives a zero handle and empty text.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stores the arguments unchecked, so a Nothing title or class name replaces the empty-string
    ''' defaults.
    ''' </summary>
    Sub New(ByVal Hwnd As IntPtr, ByVal TitleText As String, _
            ByVal Owner As Process, ByVal NativeClassName As String)
        _Handle = Hwnd
        _Title = TitleText
        _OwningProcess = Owner
        _ClassName = NativeClassName
    End Sub
#End Region

#Region " ToString Override "
    Public Overrides Function ToString() As String
        ' With handle 1234, class "Button" and title "OK", this gives "1234 —- Button —- OK". With
        ' no owner, ProcessName is never read.
        If Me.OwningProcess Is Nothing Then
            Return Me.Handle.ToString & " —- " & _
            Me.ClassName & " —- " & _
            Me.Title
        Else
            Return Me.Handle.ToString & " —- " & _
            Me.ClassName & " —- " & _
            Me.Title & " —- " & _
            Me.OwningProcess.ProcessName
        End If

    End Function
#End Region

End Class
