Imports System.Net
Imports System.IO

''' <summary>
''' Copies one source to a destination file in blocks, whether the source is a local path or an HTTP
''' address. It tracks status and byte counts and raises events as it goes.
''' </summary>
Public Class FileCopy
    Private _size As Long
    ''' <summary>
    ''' Running count of bytes read in the current DownloadFile call. Progress divides it by _size.
    ''' </summary>
    Private mRead As Long
    ''' <summary>
    ''' Changed only through ChangeStatus, so every transition raises StatusChanged.
    ''' </summary>
    Private _status As DownLoadStatus
    ''' <summary>
    ''' Set only in DownloadFile's Catch. Callers read it through ErrorDescription once the status
    ''' is ErrorOccured.
    ''' </summary>
    Private _ErrorException As Exception
    Private _sourceURL As String
    Private _destPath As String
    Private _referer As String
    Private _displayText As String

    ''' <summary>
    ''' Download Status Enum
    ''' </summary>
    ''' <remarks>Used to define and track the current status of the downloader used in FPT / File Download</remarks>
    Public Enum DownLoadStatus
        Idle = 0
        Connecting
        Connected
        Downloading
        Completed
        ErrorOccured
    End Enum

    Public Sub New()
        ' Only this constructor sets Idle explicitly. The others rely on the field defaulting to
        ' 0, which is also Idle.
        _status = DownLoadStatus.Idle
    End Sub

    Public Sub New(ByVal sSourceURL As String, ByVal sDestPath As String, ByVal displayText As String)
        _sourceURL = sSourceURL
        _destPath = sDestPath
        _displayText = displayText
    End Sub

    Public Sub New(ByVal sSourceURL As String, ByVal sDestPath As String, ByVal sReferer As String, ByVal displayText As String)
        _sourceURL = sSourceURL
        _destPath = sDestPath
        _referer = sReferer
        _displayText = displayText
    End Sub

    Public Event StatusChanged As StatusChangedEventHandler
    Public Event ProgressChanged As ProgressChangedEventHandler

    Public Property SourceURL() As String
        Get
            SourceURL = _sourceURL
        End Get
        Set(ByVal Value As String)
            ' Changes are refused only while Connecting, Connected or Downloading. Idle, Completed
            ' and ErrorOccured all allow them, so an instance can be repointed and run again.
            Select Case _status
                Case DownLoadStatus.Connected, DownLoadStatus.Connecting, DownLoadStatus.Downloading
                    Throw New InvalidOperationException("SourceURL cannot be changed while download is in progress")
                Case Else
                    _sourceURL = Value
            End Select
        End Set
    End Property
    Public Property DestPath() As String
        Get
            DestPath = _destPath
        End Get
        Set(ByVal Value As String)
            Select Case _status
                Case DownLoadStatus.Connected, DownLoadStatus.Connecting, DownLoadStatus.Downloading
                    Throw New InvalidOperationException("Destination Path cannot be changed while download is in progress")
                Case Else
                    _destPath = Value
            End Select
        End Set
    End Property
    Public Property Referer() As String
        Get
            Referer = _referer
        End Get
        Set(ByVal Value As String)
            Select Case _status
                Case DownLoadStatus.Connected, DownLoadStatus.Connecting, DownLoadStatus.Downloading
                    Throw New InvalidOperationException("Referer cannot be changed while download is in progress")
                Case Else
                    _referer = Value
            End Select
        End Set
    End Property

    Public ReadOnly Property Status() As DownLoadStatus
        Get
            Status = _status
        End Get
    End Property

    Public ReadOnly Property Progress() As Double
        Get
            ' Returns a fraction, not a percentage: 2048 bytes read of 8192 gives 0.25. The zero
            ' check returns 0 where 0/0 would otherwise give NaN.
            If _size = 0 Then
                Return 0
            Else
                Return mRead / _size
            End If
        End Get
    End Property
    Public ReadOnly Property Size() As Long
        Get
            Return _size
        End Get
    End Property

    Public ReadOnly Property Downloaded() As Long
        Get
            Return mRead
        End Get
    End Property
    Public ReadOnly Property ErrorDescription() As Exception
        Get
            Return _ErrorException
        End Get
    End Property
    Private Sub ChangeStatus(ByVal NewStatus As DownLoadStatus)
        ' The old value is captured before the overwrite so handlers receive both the previous and
        ' the new status.
        Dim OldStatus As DownLoadStatus = _status
        _status = NewStatus
        RaiseEvent StatusChanged(Me, OldStatus, NewStatus)
    End Sub


    ''' <summary>
    ''' Downloads a file
    ''' </summary>
    Public Sub DownloadFile(ByVal ProcessName As String, Optional ByVal LogDir As String = "", Optional ByVal LogFile As String = "", Optional ByVal BlockSize As Integer = 4096)
        Dim lRequest As Object
        Dim lResponse As Object
        Dim bBuffer() As Byte
        Dim iBytesRead As Integer
        Dim LocalFile As Boolean = False
        Dim RStream As Stream = Nothing
        Dim fs As FileStream = Nothing
        ' These checks sit outside the Try, so missing settings throw to the caller, and status
        ' and ErrorDescription stay unchanged.
        If _sourceURL = "" Then Throw New InvalidOperationException("No Source URL specified")
        If _destPath = "" Then Throw New InvalidOperationException("No Destination Path specified")

        Try
            ChangeStatus(DownLoadStatus.Connecting)


            ' The copy counts as local only when neither path starts with HTTP after trimming,
            ' compared case-insensitively. Only then is the default 4096 block raised to 51200. An
            ' explicit size such as 8192 is kept.
            LocalFile = ((Not _sourceURL.Trim.ToUpper.StartsWith("HTTP")) And (Not _destPath.Trim.ToUpper.StartsWith("HTTP")))
            If LocalFile Then
                If BlockSize = 4096 Then
                    BlockSize = 51200
                End If
            End If

            'Setup the Request/Response objects
            Try

                'Open for Reading
                If LogDir > "" And LogFile > "" Then
                    AppendToLog(LogDir, LogFile, "Download attempt 1 (FileWebRequest): " & _sourceURL)
                End If
                ' WebRequest.Create picks the request type from the URL scheme. For an http
                ' address, the cast to FileWebRequest throws, and control moves to the HTTP
                ' fallback below.
                lRequest = CType(FileWebRequest.Create(_sourceURL), FileWebRequest)

                lResponse = CType(lRequest.GetResponse, FileWebResponse)
            Catch exAsFile As Exception
                'If Converstion to FileWebRequest failed.. try HTTP webrequest
                AppendToLog(LogDir, LogFile, "Download attempt 2 (HTTPWebRequest): " & _sourceURL)

                ' If this attempt also throws, the outer Catch records the exception and sets
                ' ErrorOccured.
                lRequest = CType(HttpWebRequest.Create(_sourceURL), HttpWebRequest)
                lResponse = CType(lRequest.GetResponse, HttpWebResponse)
            End Try

            ' HttpWebResponse reports -1 here when the server sends no length.
            _size = lResponse.ContentLength

            ChangeStatus(DownLoadStatus.Connected)

            RStream = lResponse.GetResponseStream
            ' FileMode.Create truncates any existing file at the destination.
            fs = New FileStream(_destPath, FileMode.Create, FileAccess.Write)


            ReDim bBuffer(BlockSize - 1)
            ChangeStatus(DownLoadStatus.Downloading)
            ' The first read happens before the loop, and mRead is assigned rather than added to,
            ' so each call starts its count from this block.
            iBytesRead = RStream.Read(bBuffer, 0, BlockSize)
            mRead = iBytesRead

            Do While iBytesRead > 0
                ' Raised before each block is written, with mRead already including that block.
                RaiseEvent ProgressChanged(ProcessName, Me)
                fs.Write(bBuffer, 0, iBytesRead)
                ' Read returns 0 at the end of the stream, which ends the loop. A short but
                ' non-zero read continues.
                iBytesRead = RStream.Read(bBuffer, 0, BlockSize)
                mRead += iBytesRead

            Loop
            ' Both streams are closed before Completed is raised, so its handlers see a finished,
            ' released file.
            RStream.Close()
            fs.Close()

            ChangeStatus(DownLoadStatus.Completed)

        Catch ex As Exception
            If Not RStream Is Nothing Then RStream.Close()
            Try
                ' Closing lets go of the file even when the write that failed left data it can't flush.
                If Not fs Is Nothing Then fs.Close()
            Catch
            End Try
            ' Exceptions are not rethrown. Callers learn of failure only through Status,
            ' StatusChanged or ErrorDescription.
            _ErrorException = ex
            ChangeStatus(DownLoadStatus.ErrorOccured)
        End Try
    End Sub
    ''' <summary>
    ''' The log path is LogDir and LogFile joined with no separator, so LogDir must end with one.
    ''' Returns False and prints the text to debug output when the append fails.
    ''' </summary>
    Private Function AppendToLog(ByVal LogDir As String, ByVal LogFile As String, ByVal LogText As String) As Boolean
        Dim lSuccess As Boolean = True
        Try

            Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(LogDir & LogFile, True)
            sw.WriteLine(LogText)
            sw.Close()
        Catch ex As Exception
            Debug.Print(LogText)
            lSuccess = False
        End Try
        Return lSuccess
    End Function

    Public ReadOnly Property DisplayText() As String
        Get
            Return _displayText
        End Get
    End Property
    ''' <summary>
    ''' Handlers receive the sender ByRef, together with the previous and the new status.
    ''' </summary>
    Public Delegate Sub StatusChangedEventHandler(ByRef sender As FileCopy, ByVal OldStatus As DownLoadStatus, ByVal NewStatus As DownLoadStatus)
    ''' <summary>
    ''' OwningProcess is the ProcessName passed to DownloadFile, so one handler can tell several
    ''' copies apart.
    ''' </summary>
    Public Delegate Sub ProgressChangedEventHandler(ByVal OwningProcess As String, ByRef sender As FileCopy)
End Class
