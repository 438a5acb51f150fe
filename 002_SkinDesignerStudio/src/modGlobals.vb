' Holds state and helpers shared across the designer: folder paths under the startup folder, the
' current skin name, and routines that bring media into the application's own folder tree. The
' Normalise functions turn a chosen image, sound or skin path into a short path relative to
' Application.StartupPath. They build it with GenericLocation and GetFileNameOnly, create folders
' with EnsureFilePathExists and, for images and sounds, copy the source file there.
' NormaliseImageLocation reads m_SkinName, so that must be set first. A second group checks the
' mouse against a control's edges, with the Test handlers sharing two drag flags across a down,
' move, up sequence.
Imports System.IO
Imports CalraTra.Skinner

Module modGlobals
    Public Enum SkinDesignType
        Skin_FullSkin = 0
        Skin_Popup = 1
    End Enum

    Public Const TLBMAIN_HEIGHT As Integer = 42

    Public strLanguageDirectory As String = Application.StartupPath & "\Languages"
    Public strSkinDirectory As String = Application.StartupPath & "\Skins"
    Public strDefinitionDirectory As String = Application.StartupPath & "\Definitions"

    Public bFormReset As Boolean = False
    Public bSkinLoading As Boolean = False
    Public m_SkinName As String = ""

    Public m_BufferedObject As SkinComponent = Nothing
    Public g_ApplicationName As String = ""
    Public g_MainWindowName As String = ""
    Public g_PopupWindowName As String = ""


    ''' <summary>
    ''' Clears the list first so repeated calls don't duplicate entries. It then registers each
    ''' component of Skin.WindowLayout under its ObjectName.
    ''' </summary>
    Public Sub LoadObjectProperties(ByRef Skin As Skinner, ByRef PropertiesWindow As frmObjectProperties, ByVal strCaption As String)

        Dim dSkinComponent As SkinComponent
        PropertiesWindow.cmbObjectList.Items.Clear()
        For Each dSkinComponent In Skin.WindowLayout
            PropertiesWindow.AddComponent(dSkinComponent.ObjectName, dSkinComponent)
        Next
        PropertiesWindow.Text = strCaption & " Skin Object Properties"

    End Sub

    ''' <summary>
    ''' Limits used by the Test handlers. Width and height never drop below 35 and 20 pixels while
    ''' dragging. Margin is the band in pixels either side of an edge that counts as grabbing it.
    ''' </summary>
    Const minLength As Integer = 35
    Const minHeight As Integer = 20
    Const margin As Integer = 3

    ''' <summary>
    ''' Set by TestMouseDown and cleared by Test_MouseUp. While either flag is set, Test_MouseMove
    ''' resizes instead of updating the cursor.
    ''' </summary>
    Dim mouseDownForWidth As Boolean = False, mouseDownForHeight As Boolean = False

    ''' <summary>
    ''' True only when the mouse Y is exactly on the bottom edge and X lies between left and right
    ''' inclusive, the mouse taken in the coordinates of the control's parent.
    ''' </summary>
    Public Function DoSizeHeight(ByVal Sender As Object) As Boolean
        Dim blnResult As Boolean = False
        ' Sender is late-bound, so it must expose Parent, Left, Top, Width and Height. The mouse
        ' is converted to parent coordinates because Left and Top are measured there.
        Dim dMousePos As Point = Sender.Parent.PointToClient(System.Windows.Forms.Control.MousePosition)
        Dim dStartPoint As New Point(Sender.left, Sender.top + Sender.height)
        Dim dEndPoint As New Point(Sender.left + Sender.width, Sender.top + Sender.height)
        If dMousePos.Y = dStartPoint.Y And dMousePos.X >= dStartPoint.X And dMousePos.X <= dEndPoint.X Then
            blnResult = True
        Else
            blnResult = False
        End If
        Return blnResult
    End Function
    ''' <summary>
    ''' True only when the mouse X is exactly on the right edge and Y lies between top and bottom
    ''' inclusive, the mouse taken in the coordinates of the control's parent.
    ''' </summary>
    Public Function DoSizeWidth(ByVal Sender As Object) As Boolean
        Dim blnResult As Boolean = False
        Dim dMousePos As Point = Sender.Parent.PointToClient(System.Windows.Forms.Control.MousePosition)
        Dim dStartPoint As New Point(Sender.left + Sender.width, Sender.top)
        Dim dEndPoint As New Point(Sender.left + Sender.width, Sender.top + Sender.height)
        If dMousePos.X = dStartPoint.X And dMousePos.Y >= dStartPoint.Y And dMousePos.Y <= dEndPoint.Y Then
            blnResult = True
        Else
            blnResult = False
        End If
        Return blnResult
    End Function
    Private Sub TestMouseDown(ByVal sender As Object, _
                           ByVal e As MouseEventArgs)

        ' With Width 100 and margin 3, a press at X from 97 to 103 starts a width drag. If both
        ' flags end up set, the diagonal cursor wins.
        If e.X >= sender.width - margin And e.X <= sender.Width + margin Then
            mouseDownForWidth = True
            sender.Cursor = Cursors.SizeWE
        End If

        If e.Y >= sender.Height - margin And _
            e.Y <= sender.Height + margin Then
            mouseDownForHeight = True
            sender.Cursor = Cursors.SizeNS
        End If

        If mouseDownForWidth = True And mouseDownForHeight = True Then
            sender.Cursor = Cursors.SizeNWSE
        End If

    End Sub

    Private Sub Test_MouseMove(ByVal sender As Object, _
                                ByVal e As MouseEventArgs)

        If mouseDownForWidth Then
            ' e.X is relative to the control, so it is used as the new width directly. An e.X of
            ' 20 gives a width of 35.
            sender.Width = IIf(e.X < minLength, minLength, e.X)
        End If

        If mouseDownForHeight Then
            sender.Height = IIf(e.Y < minHeight, minHeight, e.Y)
        End If

        ' While nothing is being dragged, the cursor previews which edge a press would grab, with
        ' the corner taking priority over either single edge.
        If mouseDownForWidth = False And mouseDownForHeight = False Then

            If e.X >= sender.Width - margin And e.Y >= sender.Height - margin Then
                sender.Cursor = Cursors.SizeNWSE
            Else
                If e.X >= sender.Width - margin Then
                    sender.Cursor = Cursors.SizeWE
                Else
                    If e.Y >= sender.Height - margin Then
                        sender.Cursor = Cursors.SizeNS
                    Else
                        sender.Cursor = Cursors.Default
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub Test_MouseUp(ByVal sender As Object, _
                            ByVal e As MouseEventArgs)
        ' Clearing both flags ends any drag, so later moves only update the cursor.
        mouseDownForWidth = False
        mouseDownForHeight = False
        sender.Cursor = Cursors.Default
    End Sub

    Public Function NormaliseImageLocation(ByVal ImageFileName As String) As String
        Dim strReturnLocation As String = ""

        ' Take the Image name and filter to our own standard

        strReturnLocation = GenericLocation(Application.StartupPath & "\Skins", GetFileNameOnly(m_SkinName))
        ' With m_SkinName "C:\Data\MySkin.lyt" and image "D:\pics\logo.png", GenericLocation gives
        ' "Skins\MySkin" and the result is "Skins\MySkin\logo.png".
        strReturnLocation = strReturnLocation & "\" & GetFileNameOnly(ImageFileName)

        If strReturnLocation > "" Then
            EnsureFilePathExists(Application.StartupPath & "\" & strReturnLocation)
            ' The copy happens only when the source exists and the destination does not yet, so a
            ' same-named file already in the skin folder is kept rather than overwritten.
            If System.IO.File.Exists(ImageFileName) = True And System.IO.File.Exists(Application.StartupPath & "\" & strReturnLocation) = False Then
                System.IO.File.Copy(ImageFileName, Application.StartupPath & "\" & strReturnLocation, True)
            End If
        End If
        Return strReturnLocation
    End Function

    Public Function NormaliseSoundLocation(ByVal SoundFileName As String) As String
        Dim strReturnLocation As String = ""

        ' Take the Sound name and filter to our own standard

        strReturnLocation = GenericLocation(Application.StartupPath & "\", "")
        strReturnLocation = strReturnLocation & GetFileNameOnly(SoundFileName)

        If strReturnLocation > "" Then
            EnsureFilePathExists(Application.StartupPath & "\" & strReturnLocation)
            ' The case-insensitive comparison, whatever the separators, stops a file from being copied
            ' onto itself. Any other existing copy is overwritten.
            If SoundFileName.Replace("/", "\").ToUpper <> (Application.StartupPath & "\" & strReturnLocation).Replace("/", "\").ToUpper Then
                If System.IO.File.Exists(SoundFileName) = True Then
                    System.IO.File.Copy(SoundFileName, Application.StartupPath & "\" & strReturnLocation, True)
                End If
            End If
        End If

        Return strReturnLocation
    End Function
    Public Function NormaliseSkinLocation(ByVal SkinFileName As String) As String
        Dim strReturnLocation As String = ""

        ' Take the Skin and filter to our own standard
        strReturnLocation = GenericLocation(Application.StartupPath & "\Skins\" & SkinFileName, "")
        If strReturnLocation.EndsWith("\") = False Then
            strReturnLocation = strReturnLocation & "\"
        End If

        If strReturnLocation > "" Then
            ' The trailing "\" makes EnsureFilePathExists create the skin folder itself, for
            ' example Skins\MySkin, and not just its parent.
            EnsureFilePathExists(Application.StartupPath & "\Skins\" & strReturnLocation)
        End If

        Return strReturnLocation

    End Function
    ''' <summary>
    ''' Returns the last "\"-separated segment, plus "\" and FileName when FileName is non-empty.
    ''' "C:\App\Skins" with "Red" gives "Skins\Red", while "C:\App\" with no FileName gives an empty
    ''' string.
    ''' </summary>
    Public Function GenericLocation(ByVal SkinDirectoryLocation As String, Optional ByVal FileName As String = "") As String
        Dim strResult As String = SkinDirectoryLocation
        Dim strInBits() As String = strResult.Split("\")
        Dim strPrimaryItem As String = strInBits(strInBits.GetUpperBound(0))

        If FileName > "" Then
            strPrimaryItem = strPrimaryItem & "\" & FileName
        End If
        Return strPrimaryItem

    End Function
    ''' <summary>
    ''' Keeps the last "\" segment and removes every ".LYT" and ".LYP" found anywhere in it,
    ''' ignoring case. "C:\x\Red.lyt" gives "Red", and a name with no "\" is treated whole.
    ''' </summary>
    Public Function GetFileNameOnly(ByVal FilePath As String) As String

        Dim strInBits() As String = FilePath.Split("\")
        Dim strReturn As String

        ' Any failure in the replacements is ignored, and the last segment is returned as it
        ' stands.
        Try

            strInBits(strInBits.GetUpperBound(0)) = Replace(strInBits(strInBits.GetUpperBound(0)), ".LYT", "", 1, -1, CompareMethod.Text)
            strInBits(strInBits.GetUpperBound(0)) = Replace(strInBits(strInBits.GetUpperBound(0)), ".LYP", "", 1, -1, CompareMethod.Text)
        Catch ex As Exception
        End Try

        strReturn = strInBits(strInBits.GetUpperBound(0))

        Return strReturn

    End Function
    Public Sub EnsureFilePathExists(ByVal FullPathAndFileName As String)

        Dim strInBits() As String = FullPathAndFileName.Split("\")
        Dim strPath As String = ""
        ' The loop stops one short of the last piece, treating it as the file name. "C:\a\b\f.wav"
        ' creates "C:\a\" and "C:\a\b\" as needed. When the path ends in "\" the last piece is
        ' empty, so every folder is made.
        For i As Long = LBound(strInBits) To UBound(strInBits) - 1
            strPath = strPath & strInBits(i) & "\"
            If System.IO.Directory.Exists(strPath) = False Then
                ' Creation errors are ignored, so this routine never reports a folder it could not
                ' make.
                Try
                    IO.Directory.CreateDirectory(strPath)
                Catch ex As Exception
                End Try
            End If
        Next

    End Sub

End Module
