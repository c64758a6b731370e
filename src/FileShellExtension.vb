' Adds a context-menu command for every file type through the registry and uploads the chosen
' files to a server as multipart form posts. Started with no arguments, it registers that command,
' shows the upload list and fills the ID and URL boxes. Started from the menu with a path, it
' appends the path to a pipe-delimited list file, loads the list into the grid, uploads every row
' not yet marked successful, and ends the process. The ID and server URL come from a separate text
' file saved by the register button and must be read before any upload. The list file, the grid
' and the row counter m_iRow must stay in step, so each path that clears the grid resets m_iRow
' before reloading.
Imports System.IO
Public Class FileShellExtension

#Region "임시"
    Private Const FileType As String = "*"
    Private Const KeyName As String = "AlranoUpload"
    Private Const MenuText As String = "AlraNo전송"

    ''' <summary>
    ''' Each list line has the form path|yyyyMMdd|status, where status 0 is waiting, 1 is success
    ''' and 2 is failure. The file sits beside the executable.
    ''' </summary>
    Private m_FilePath As String = Application.StartupPath & "\TransList.txt"
    Private m_BarcodeArray As String()
    ''' <summary>
    ''' Index of the next grid row that FileLead fills. It only grows as rows are added, so code
    ''' that clears GV must set it back to 0.
    ''' </summary>
    Private m_iRow As Integer
    ''' <summary>
    ''' Once this is 1, uploadFile shows no more network-error boxes, so a batch of failing files
    ''' shows one message. No shown code resets it.
    ''' </summary>
    Private m_Count As Integer = 0
    Private m_URL As String
    Private m_ID As String

    ''' <summary>
    ''' Returns True after registering or unregistering and False for any other argument. Load
    ''' passes an empty string, so each plain start takes the register branch.
    ''' </summary>
    Private Function ProcessCommand(ByVal args As String) As Boolean
        If args.Length = 0 OrElse String.Compare(args(0), "-register", True) = 0 Then
            ' Get path to the executable and use it as the command to 
            ' be invoked in the shell extension.
            Dim command As String = String.Format("""{0}"" ""%L""", _
                Application.ExecutablePath)

            ' Register the shell extension.
            Register(FileType, KeyName, MenuText, command)

            Return True
        ElseIf String.Compare(args(0), "-unregister", True) = 0 Then
            ' Unregister the shell extension.
            Unregister(FileType, KeyName)

            ' Inform the user.
            MessageBox.Show(String.Format("The {0} shell extension was unregistered.", KeyName), KeyName)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Registers a shell extension on a file type.
    ''' </summary>
    ''' <param name="fileType">The file type.</param>
    ''' <param name="shellKeyName">Name of the shell key.</param>
    ''' <param name="menuText">The menu text.</param>
    ''' <param name="menuCommand">The menu command.</param>
    Public Sub Register(ByVal fileType As String, ByVal shellKeyName As String, ByVal menuText As String, ByVal menuCommand As String)
        ' The key is "*" + "\shell\AlranoUpload" under HKEY_CLASSES_ROOT, and "*" puts the entry
        ' on every file type.
        Dim keyPath As String = String.Format("{0}\shell\{1}", fileType, shellKeyName)

        ' Create the key HKEY_CLASSES_ROOT\__fileType__\shell\__shell_key_name__
        Using shellKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(keyPath)
            ' Set the menu text as the default value for the key.
            shellKey.SetValue(Nothing, menuText)
        End Using

        ' Create the key HKEY_CLASSES_ROOT\__fileType__\shell\__shell_key_name__\command
        Using shellCommandKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(String.Format("{0}\command", keyPath))
            ' Set the command as the default value for the key.
            shellCommandKey.SetValue(Nothing, menuCommand)
        End Using
    End Sub

    ''' <summary>
    ''' Unregisters a shell extension on a file type.
    ''' </summary>
    ''' <param name="fileType">The file type.</param>
    ''' <param name="shellKeyName">Name of the shell key.</param>
    Public Sub Unregister(ByVal fileType As String, ByVal shellKeyName As String)
        ' Builds the same key path as Register, so the whole entry, including its command subkey,
        ' is removed.
        Dim keyPath As String = String.Format("{0}\shell\{1}", fileType, shellKeyName)

        ' A key that is already gone, for example on a second unregister, is no error.
        Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(keyPath, False)
    End Sub

    ''' <summary>
    ''' No arguments means an interactive start. Arguments mean a launch from the shell menu, which
    ''' ends the process after uploading.
    ''' </summary>
    Private Sub FileShellExtension_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        If My.Application.CommandLineArgs.Count = 0 Then
            ProcessCommand("")
            FileLead()
            ' The result is ignored here. The call only fills the ID and URL boxes for editing.
            RegCheck()
        Else
            ' Besides the check, this loads m_ID and m_URL, which WorkProcess sends, so it must
            ' run before the upload.
            If RegCheck() = False Then
                MsgBox("ID 또는 서버URL이 등록되지 않았습니다.")
                Exit Sub
            End If

            '파일쓰기
            Dim sCount = My.Application.CommandLineArgs.Count
            Dim sString As String = ""

            ' Several arguments are joined with single spaces into one path. For example,
            ' arguments "C:\My" and "File.txt" become "C:\My File.txt".
            If sCount = 1 Then
                FileWrite(My.Application.CommandLineArgs(0))
            ElseIf sCount > 1 Then        '파일이 2개이상인경우
                For ii = 0 To sCount - 1
                    If ii <> sCount - 1 Then
                        sString = sString & My.Application.CommandLineArgs(ii) & " "
                    Else
                        sString = sString & My.Application.CommandLineArgs(ii)
                    End If
                Next
                FileWrite(sString)
            End If

            ' FileLead appends rows from the list file after any rows already in the grid.
            ' WorkProcess reads its paths from the grid, so loading must come first.
            FileLead()
            WorkProcess()
            MsgBox("파일전송이 완료되었습니다. 로그확인은 프로그램을 기동해 주십시요.")
            End
        End If

    End Sub

    ''' <summary>
    ''' Returns False when Regist.txt is missing or its first line is empty. An empty file also
    ''' gives False, since a Nothing line equals "" in VB comparison. Returns True otherwise, even
    ''' after a read error has been shown. When the file has several lines, the last one read sets
    ''' the values.
    ''' </summary>
    Private Function RegCheck() As Boolean
        Dim sPath As String = (Application.StartupPath + "\Regist.txt")

        If My.Computer.FileSystem.FileExists(sPath) Then
            Try
                Dim reader As New StreamReader(sPath)
                Dim line As String
                line = reader.ReadLine()

                If line = "" Then
                    reader.Close()
                    Return False
                End If

                While line IsNot Nothing

                    Application.DoEvents()
                    ' The ID is the text before the first space and the URL the text after it. A
                    ' line with no space makes SplitText(1) throw, which the Catch below reports.
                    Dim SplitText = Split(line, " ")
                    txtID.Text = SplitText(0)
                    txtURL.Text = SplitText(1)
                    m_ID = SplitText(0)
                    m_URL = SplitText(1)
                    line = reader.ReadLine()
                End While
                reader.Close()
            Catch ex As Exception
                MsgBox("File Lead 에러 - " & ex.ToString)
            End Try
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Appends one line with status 0 and today's date as yyyyMMdd. Writing the same path twice
    ''' gives two lines.
    ''' </summary>
    Private Sub FileWrite(ByVal sFile As String)
        If File.Exists(m_FilePath) = False Then
            ' Create returns an open stream, which is disposed at once so WriteAllText can open
            ' the file.
            File.Create(m_FilePath).Dispose()
        End If

        Dim sString As String = sFile & "|" & Format(Date.Today, "yyyyMMdd") & "|0" & vbNewLine
        My.Computer.FileSystem.WriteAllText(m_FilePath, sString, True)
    End Sub

    ''' <summary>
    ''' Turns each list line into a grid row starting at m_iRow, with column 0 holding a 1-based row
    ''' number. A status other than 0, 1 or 2 leaves column 3 empty. Any error, such as a missing
    ''' file or a line with fewer than three fields, ends the load silently and keeps the rows
    ''' already added.
    ''' </summary>
    Private Sub FileLead()
        Try
            Dim reader As New StreamReader(m_FilePath)
            Dim line As String
            line = reader.ReadLine()

            While line IsNot Nothing

                Application.DoEvents()
                Dim SplitText = Split(line, "|")
                GV.Rows.Add()
                GV.Item(0, m_iRow).Value = m_iRow + 1
                GV.Item(1, m_iRow).Value = SplitText(0)
                GV.Item(2, m_iRow).Value = SplitText(1)

                If SplitText(2) = "0" Then
                    GV.Item(3, m_iRow).Value = "대기"
                ElseIf SplitText(2) = "1" Then
                    GV.Item(3, m_iRow).Value = "성공"
                ElseIf SplitText(2) = "2" Then
                    GV.Item(3, m_iRow).Value = "실패"
                End If

                m_iRow = m_iRow + 1
                line = reader.ReadLine()
            End While
            reader.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Uploads each grid row whose status label is not the success label and whose path is not
    ''' empty, one request at a time, sharing one cookie container and the id form field. After each
    ''' upload it rewrites the matching lines in the list file, so a later run skips files already
    ''' sent.
    ''' </summary>
    Private Sub WorkProcess()
        Dim myCoo As New System.Net.CookieContainer
        Dim postData As New System.Collections.Specialized.NameValueCollection()

        postData.Add("id", m_ID)

        Dim sCount As Integer = GV.RowCount

        If sCount < 1 Then
            Exit Sub
        End If

        Try
            For ii = 0 To sCount - 1
                Application.DoEvents()
                If GV.Item(3, ii).Value <> "성공" AndAlso GV.Item(1, ii).Value <> "" Then
                    Dim sResult As String = uploadFile(myCoo, m_URL, CStr(GV.Item(1, ii).Value), "files", "", postData)
                    ' The result code is the first ':'-separated part of the reply's last '|'
                    ' field. For example, the reply "x|00:ok" gives "00". Any code other than "00"
                    ' takes the failure branch. An unlisted code leaves the grid label unchanged
                    ' but still marks the file line.
                    Dim sSplit As String() = Split(sResult, "|")
                    Dim split1 As String() = Split(sSplit(UBound(sSplit)), ":")
                    Dim GvString As String = CStr(GV.Item(1, ii).Value)
                    ' The list is read once per row, before any rewrite, so the loops below
                    ' compare against the lines as they stood at that moment.
                    Dim sLine() As String = IO.File.ReadAllLines(m_FilePath)
                    '파일업로드후 성공실패여부를 파일리스트에 아래에 else문 결과적용한다.
                    '파일업로드 00이면 정상업로드
                    Select Case split1(0)
                        Case "00"
                            GV.Item(3, ii).Value = "성공"
                        Case "11"
                            GV.Item(3, ii).Value = "파일이름없음"
                        Case "12"
                            GV.Item(3, ii).Value = "파일없음"
                        Case "51"
                            GV.Item(3, ii).Value = "서버에러"
                        Case "92"
                            GV.Item(3, ii).Value = "ID가 올바르지 않습니다."
                    End Select

                    If split1(0) = "00" Then
                        Dim use As String = ""

                        For Each line As String In sLine
                            Application.DoEvents()
                            ' Only lines whose path is this row's path are rewritten, not longer
                            ' paths that contain it.
                            Dim split2 As String() = Split(line, "|")
                            If split2(0) = GvString Then
                                If split2(2) = "0" Then
                                    ' A waiting line becomes success. A failed line is rebuilt
                                    ' from its first two fields with status 1. A line already at 1
                                    ' is written back as is.
                                    use = Replace(line, "|0", "|1")
                                ElseIf split2(2) = "2" Then
                                    use = split2(0) & "|" & split2(1) & "|1"
                                ElseIf split2(2) = "1" Then
                                    use = line
                                End If
                                Dim readText As New StreamReader(m_FilePath)
                                ' The pattern matches a whole line equal to the old text, leaving
                                ' any carriage return before the line end outside the match. Every
                                ' identical line is replaced and line endings are kept. The file
                                ' is fully read and closed before the writer truncates it.
                                Dim s = Regex.Replace(readText.ReadToEnd(), "(?m)^" & Regex.Escape(line) & "(?=\r?$)", Function(m) use)
                                readText.Close()
                                Dim write As New StreamWriter(m_FilePath)
                                write.Write(s)
                                write.Close()
                            End If
                        Next
                    Else    '실패
                        For Each line As String In sLine
                            Application.DoEvents()
                            If Split(line, "|")(0) = GvString Then
                                ' Only "|0" is replaced, so a line already marked 1 or 2 keeps its
                                ' status field after a failed upload.
                                Dim use As String = Replace(line, "|0", "|2")
                                Dim readText As New StreamReader(m_FilePath)
                                Dim s = Regex.Replace(readText.ReadToEnd(), "(?m)^" & Regex.Escape(line) & "(?=\r?$)", Function(m) use)
                                readText.Close()
                                Dim write As New StreamWriter(m_FilePath)
                                write.Write(s)
                                write.Close()
                            End If
                        Next
                    End If

                End If
            Next
            ' Empties the id field after the loop. The collection is local to this call.
            postData.Clear()
        Catch ex As Exception
            ' Any exception ends the whole batch. Rows already handled keep their new status in
            ' both the grid and the file.
            MsgBox("파일전송에 실패하였습니다. 프로그램을 기동하여 재실행 또는 관리자에게 문의해 주시기 바랍니다.")
        End Try

    End Sub

    ''' <summary>
    ''' Grows m_BarcodeArray to GV.RowCount + 1 slots, keeping its contents, and returns False if
    ''' sData is already in it. Otherwise it stores sData in the last slot and returns True. With an
    ''' empty grid it stores at index 0. For example, with RowCount 2 the array gets 3 slots and a
    ''' new value goes to index 2.
    ''' </summary>
    Private Function DoubleChk(ByVal sData As String) As Boolean
        Dim sCount As Integer = GV.RowCount

        ReDim Preserve m_BarcodeArray(sCount)

        If sCount < 1 Then
            m_BarcodeArray(0) = sData
            Return True
        End If

        Dim arrCount As Integer = m_BarcodeArray.Count

        If arrCount > 0 Then
            For ii = 0 To arrCount - 1
                Application.DoEvents()
                If m_BarcodeArray(ii) = sData Then
                    Return False
                End If
            Next
            m_BarcodeArray(arrCount - 1) = sData
        End If
        Return True
    End Function
#Region "Webform Send"
    ''' <summary>
    ''' Builds the multipart body by hand: one part per name in otherParameters, then one file part
    ''' whose filename is the full path, then the closing boundary. Returns the server's reply text,
    ''' or "" when a WebException occurs. Other exceptions, such as opening a missing file, reach
    ''' the caller.
    ''' </summary>
    Public Function uploadFile(ByVal containa As System.Net.CookieContainer, ByVal uri As String, _
   ByVal filePath As String, ByVal fileParameterName As String, ByVal contentType As String, ByVal otherParameters As Collections.Specialized.NameValueCollection) As String
        'upload 에 필요한 boundary, header 설정
        Dim boundary As String = "---------------------------" + DateTime.Now.Ticks.ToString("x")
        Dim boundarybytes As Byte()
        Dim newLine As String = Environment.NewLine
        ' Each part starts with a newline, "--" and the boundary. The leading newline ends the
        ' previous part, and before the first part it falls in the ignored preamble.
        boundarybytes = System.Text.Encoding.ASCII.GetBytes(newLine + "--" & boundary & newLine)
        'upload 할 HttpWebRequest 생성
        Dim webrequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(uri)
        webrequest.ContentType = "multipart/form-data; boundary=" & boundary
        webrequest.Method = "POST"
        webrequest.CookieContainer = containa

        webrequest.AllowAutoRedirect = True

        ' -1 means no timeout, so a slow server keeps the UI thread waiting until it answers.
        webrequest.Timeout = -1

        'response 에는 webserver 의 응답 문자열이 담긴다.
        Dim responseFromServer As Net.WebResponse = Nothing
        Dim streamResponse As String = ""

        Try

            Using requestdata As System.IO.Stream = webrequest.GetRequestStream()
                '여기는 유니코드, 유니코드로 안보내면 몹시 않됌
                Dim header = "Content-Disposition: form-data; name=""{0}""{1}{1}{2}"
                For Each key As String In otherParameters.Keys
                    Application.DoEvents()
                    requestdata.Write(boundarybytes, 0, boundarybytes.Length)
                    ' Each field part is the Content-Disposition header, a blank line, then the
                    ' value.
                    Dim formItem As String = String.Format(header, key, newLine, otherParameters(key))
                    Dim formItemBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(formItem)
                    requestdata.Write(formItemBytes, 0, formItemBytes.Length)
                Next key
                requestdata.Write(boundarybytes, 0, boundarybytes.Length)
                Dim headerTemplate = "Content-Disposition: form-data; name=""{0}""; filename=""{1}""{2}Content-Type: {3}{2}{2}"
                Dim header2 = String.Format(headerTemplate, fileParameterName, filePath, newLine, contentType)
                Dim header2bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(header2)
                requestdata.Write(header2bytes, 0, header2bytes.Length)

                Using fileStream As New System.IO.FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    ' A VB bound of 4096 gives 4097 bytes. Only bytesRead bytes are written from
                    ' each read.
                    Dim bytebuffer(4096) As Byte
                    Dim bytesRead As Integer = fileStream.Read(bytebuffer, 0, bytebuffer.Length)
                    While (bytesRead > 0)
                        Application.DoEvents()
                        requestdata.Write(bytebuffer, 0, bytesRead)
                        bytesRead = fileStream.Read(bytebuffer, 0, bytebuffer.Length)
                    End While
                End Using

                ' The closing delimiter adds "--" after the boundary to mark the end of the body.
                Dim trailer As Byte() = System.Text.Encoding.ASCII.GetBytes(newLine + "--" + boundary + "--" + newLine)
                requestdata.Write(trailer, 0, trailer.Length)
                requestdata.Close()
            End Using
            ' The request is completed and the reply fetched here. An HTTP error status raises a
            ' WebException at this call.
            responseFromServer = webrequest.GetResponse()
            Using receiveStream As Stream = responseFromServer.GetResponseStream()
                Using objReader As New StreamReader(receiveStream)
                    streamResponse = objReader.ReadToEnd()
                End Using
            End Using
        Catch ex As Net.WebException
            If m_Count = 0 Then
                MsgBox("Network 연결 및 Web서버 부분을 확인하여 주십시요.")
                m_Count += 1                '업로드되는곳에서 포문쓰는 경우 컨트롤 할 객체 1 세트
            End If
        Finally
            Try
                ' When no response was received, this is Nothing, and the resulting exception is
                ' swallowed below.
                responseFromServer.Close()
                responseFromServer = Nothing
                webrequest = Nothing
            Catch ex As Exception

            End Try
        End Try
        Return streamResponse
    End Function
#End Region

    ''' <summary>
    ''' Rewrites the list file keeping only lines whose status is not 1, then rebuilds the grid.
    ''' m_iRow is reset first because FileLead fills rows from that index. Each line must have three
    ''' fields; a blank or shorter line raises an exception out of this handler.
    ''' </summary>
    Private Sub SucessDelBtn_Click(sender As Object, e As EventArgs) Handles SucessDelBtn.Click
        Dim lines() As String = IO.File.ReadAllLines(m_FilePath)
        Dim use As String = ""

        For Each line As String In lines
            Dim sSplit As String() = Split(line, "|")
            If sSplit(2) <> "1" Then
                use = use & line & vbNewLine
            End If
        Next
        Dim write As New StreamWriter(m_FilePath)
        write.Write(use)
        write.Close()
        m_iRow = 0
        GV.Rows.Clear()
        FileLead()
    End Sub

    ''' <summary>
    ''' Empties the list file and the grid together, so the two stay in step.
    ''' </summary>
    Private Sub TotalDelBtn_Click(sender As Object, e As EventArgs) Handles TotalDelBtn.Click
        Dim write As New StreamWriter(m_FilePath)
        write.Write("")
        write.Close()
        GV.Rows.Clear()
        m_iRow = 0
    End Sub

    Private Sub ExitBtn_Click(sender As Object, e As EventArgs) Handles ExitBtn.Click
        End
    End Sub

    ''' <summary>
    ''' Overwrites Regist.txt with a single "ID URL" line, the format RegCheck splits at the first
    ''' space. The values are saved untrimmed.
    ''' </summary>
    Private Sub RegistBtn_Click(sender As Object, e As EventArgs) Handles RegistBtn.Click
        Dim sPath As String = (Application.StartupPath + "\Regist.txt")

        If File.Exists(sPath) = False Then
            File.Create(sPath).Dispose()
        End If

        ' A box holding only spaces counts as empty.
        If (Trim(txtID.Text).Length = 0) Or (Trim(txtURL.Text).Length = 0) Then
            MsgBox("ID 혹은 서버URL 값이 없습니다.")
            Exit Sub
        End If
        Dim sString As String = txtID.Text & " " & txtURL.Text
        My.Computer.FileSystem.WriteAllText(sPath, sString, False)
    End Sub

    ''' <summary>
    ''' Reloads the ID and URL from the file before retrying, so edits in the boxes count only after
    ''' they are saved. Rows already marked successful are skipped.
    ''' </summary>
    Private Sub ReTransBtn_Click(sender As Object, e As EventArgs) Handles ReTransBtn.Click
        RegCheck()
        WorkProcess()
    End Sub

    Private Sub UnRegistBtn_Click(sender As Object, e As EventArgs) Handles UnRegistBtn.Click
        ' Unregister the shell extension.
        Unregister(FileType, KeyName)

        ' Inform the user.
        MessageBox.Show(String.Format("The {0} shell extension was unregistered.", KeyName), KeyName)
    End Sub
#End Region

End Class
