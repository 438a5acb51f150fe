' Stand-in for Visual Basic's Shell, whose version in Mono starts only the first word of the command line, so that a
' program whose path holds spaces is not found. As Windows does, this one takes the shortest run of words that names
' an existing file as the program (a bare name from the program's own folder first, then from the current folder),
' and the rest as its arguments; Mono runs a managed program itself.
Module ShellStandIn
    Private Function Found(ByVal Name As String) As String
        Dim inOwnFolder As String = IO.Path.Combine(Application.StartupPath, Name)
        If Name.IndexOfAny({"\"c, "/"c}) < 0 AndAlso IO.File.Exists(inOwnFolder) Then Return inOwnFolder
        Return If(IO.File.Exists(Name), Name, Nothing)
    End Function

    Public Function Shell(ByVal PathName As String, Optional ByVal Style As AppWinStyle = AppWinStyle.MinimizedFocus, Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1) As Integer
        Dim program As String = PathName
        Dim arguments As String = ""
        Dim position As Integer = PathName.IndexOf(" ")

        Do While position > 0
            If Found(PathName.Substring(0, position)) IsNot Nothing Then Exit Do
            position = PathName.IndexOf(" ", position + 1)
        Loop
        If position < 0 And Found(PathName) Is Nothing Then position = PathName.IndexOf(" ")
        If position > 0 Then
            program = PathName.Substring(0, position)
            arguments = PathName.Substring(position + 1)
        End If
        program = program.Replace("\", IO.Path.DirectorySeparatorChar)
        Dim located As String = Found(program)
        If located IsNot Nothing Then program = IO.Path.GetFullPath(located)
        Dim started As Process = Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False})
        If Wait Then started.WaitForExit(Timeout)
        Return started.Id
    End Function
End Module
