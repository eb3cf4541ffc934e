' Wraps network and archive tasks: listing an FTP folder, opening a URL or a prefilled mailto link
' through the shell, downloading files with WebClient, and reading and writing zip archives with
' the Ionic.Zip library. The archive built by CreateZipFile is kept in myZip, so the AddToZipFile
' overloads and the one-argument UnZipFile must run after it, and each add saves the archive to
' disk. Every extraction first passes through EntryStaysInFolder, which skips any entry whose path
' would land outside the chosen folder. Most failures return False, some after showing a message
' box.
Imports Ionic.Zip
Imports System.Threading

Public Class clsWebZip
    Implements IDisposable

    ''' <summary>
    ''' Set only by CreateZipFile. The add methods and the one-argument UnZipFile rely on it, and
    ''' Dispose releases it.
    ''' </summary>
    Dim myZip As ZipFile

#Region "FTP Functions"

    '--- This function gets the directory of and files in a place on the FTP site
    '--- Set password to blank
    '--- No filter returns all files and directories
    Public Function GetFTPDirectoryList(ftpAddress As String, Optional Username As String = "", Optional Password As String = "", Optional FilterType As String = "") As List(Of String)
        ' There is no Try block here, so a bad address or a server error throws to the caller.
        ' FilterType is compared with an extension that includes its dot, so pass .zip, not zip.
        Dim myList As New List(Of String)
        Dim strLine As String

        Dim request As System.Net.FtpWebRequest = System.Net.WebRequest.Create(ftpAddress)
        request.Method = System.Net.WebRequestMethods.Ftp.ListDirectory

        ' If required by the FTP server, provide credentials
        If Username.Length > 0 Then request.Credentials = New System.Net.NetworkCredential(Username, Password)

        ' Get the FTP server's response stream and a reader
        Dim response As System.Net.FtpWebResponse = request.GetResponse()
        Dim responseStream As IO.Stream = response.GetResponseStream()
        Using reader As New IO.StreamReader(responseStream)

            ' Read each line in the response stream and add it to the Listing property.
            Do Until reader.EndOfStream
                If FilterType.Length > 0 Then
                    strLine = reader.ReadLine
                    ' Example: with FilterType .zip, the line data.zip is kept, while a folder
                    ' name with no extension has an empty extension and is dropped.
                    If IO.Path.GetExtension(strLine) = FilterType Then myList.Add(strLine)
                Else
                    myList.Add(reader.ReadLine)
                End If
            Loop

        End Using

        ' The response is closed after the Using block, which has already closed the reader and
        ' its stream.
        response.Close()

        Return myList
    End Function

#End Region


    Public Function OpenURL(strURL As String) As Boolean
        Try
            ' The shell opens the address with its registered handler, such as the default browser
            ' for an http address.
            System.Diagnostics.Process.Start(strURL)

            Return True
        Catch ex As Exception
            MsgBox("OpenURL Exception: " & ex.Message)
            Return False
        End Try
    End Function

    '--- Creates an Outlook email with recipient already attached
    '--- Calling function simple needs to send it
    '--- Subject and Body are optional
    Public Function OpenEmail(EmailAddress As String, Optional Subject As String = "", Optional Body As String = "") As Boolean
        Try
            Dim strTemp As String = EmailAddress
            ' The mailto: prefix is added unless the address already starts with it in any letter
            ' case.
            If LCase(Left(strTemp, 7)) <> "mailto:" Then strTemp = "mailto:" & strTemp
            If Subject <> "" Then
                strTemp = strTemp & "?subject=" & Uri.EscapeDataString(Subject)
            End If
            If Body <> "" Then
                ' The body joins with & after a subject and with ? when it stands alone, e.g.
                ' mailto:X?subject=S&body=B or mailto:X?body=B. Both values are escaped, so
                ' characters such as &, # or line breaks stay in the link.
                strTemp = strTemp & IIf(Subject = "", "?", "&")
                strTemp = strTemp & "body=" & Uri.EscapeDataString(Body)
            End If

            ' The shell opens the default mail program with a new message; nothing is sent by this
            ' code.
            System.Diagnostics.Process.Start(strTemp)

            Return True
        Catch ex As Exception
            MsgBox("OpenEmail Exception: " & ex.Message)
            Return False
        End Try
    End Function

    '--- Call this one for base address and a file name
    Public Function DownloadFile(baseURLAddress As String, fileName As String, outPath As String) As Boolean
        ' fileName is resolved as a relative URI against BaseAddress. Success means the output
        ' file exists afterwards, and any error returns False.
        Try
            Dim httpClient As New Net.WebClient
            httpClient.BaseAddress = baseURLAddress
            httpClient.DownloadFile(fileName, outPath)
            Return System.IO.File.Exists(outPath)
        Catch ex As Exception
            Return False
        End Try
    End Function

    '--- Call this one for full file path
    Public Function DownloadFile(inFileURL As String, outFilePath As String) As Boolean
        Try
            ' Creates the target folder first. A failure here is ignored, and the download then
            ' fails on its own and returns False.
            Dim outPath As String = IO.Path.GetDirectoryName(outFilePath)
            If Not IO.Directory.Exists(outPath) Then IO.Directory.CreateDirectory(outPath)
        Catch ex As Exception

        End Try

        Try
            Dim httpClient As New Net.WebClient
            httpClient.DownloadFile(inFileURL, outFilePath)
            Return System.IO.File.Exists(outFilePath)
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region "Unzip Functions"
    '--- Unzips a specific file in an existing zip
    Public Function UnZipFile(zipFileName As String, unzipPath As String, FileToExtract As String) As Boolean
        ' Entry names inside the archive use forward slashes, so backslashes in FileToExtract are
        ' converted before the case-insensitive match. The method returns True even when no entry
        ' matched or the matched entry was skipped for leaving the folder.
        Dim strFile As String
        strFile = Replace(FileToExtract, "\", "/")

        Try
            Using zip As ZipFile = ZipFile.Read(zipFileName)
                Dim e As ZipEntry
                For Each e In zip
                    If StrComp(e.FileName, strFile, vbTextCompare) = 0 Then
                        If Not EntryStaysInFolder(unzipPath, e.FileName) Then Exit For
                        e.Extract(unzipPath, ExtractExistingFileAction.OverwriteSilently)
                        Thread.Sleep(2)
                        Exit For
                    End If
                Next
            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '--- Unzips all in existing zip with a progress bar
    Public Function UnZipFile(zipFileName As String, unzipPath As String, pBar As ProgressBar, lblMessage As Label) As Boolean
        Try
            Using zip As ZipFile = ZipFile.Read(zipFileName)
                ' ProgressBarUpdate is later called once per entry, before the folder check, so
                ' skipped entries still advance the bar.
                modMain.myDialogs.ProgressBarSetup(pBar, 0, zip.Count + 2, 1, Nothing, "")
                Dim e As ZipEntry
                For Each e In zip
                    Dim strUnzip As String = IO.Path.GetFileName(e.FileName)
                    ' The label shows only the file part of the entry name, without its folders.
                    lblMessage.Text = "Unzipping: " & strUnzip
                    modMain.myDialogs.ProgressBarUpdate(pBar, Nothing, "")
                    If Not EntryStaysInFolder(unzipPath, e.FileName) Then Continue For
                    e.Extract(unzipPath, ExtractExistingFileAction.OverwriteSilently)
                    Thread.Sleep(2)

                    '--- Kludge to get rid of funky file
                    If StrComp(strUnzip, "_placeholder_", vbTextCompare) = 0 Then
                        ' An entry whose file part is _placeholder_, in any letter case, is
                        ' extracted and then deleted, so it does not stay in the folder.
                        strUnzip = IO.Path.Combine(unzipPath, e.FileName)
                        If IO.File.Exists(strUnzip) Then IO.File.Delete(strUnzip)
                    End If
                Next
            End Using

            Return True
        Catch ex As Exception
            MsgBox("UnZip Exception: " & ex.Message)
            Return False
        End Try
    End Function

    '--- Unzips all in existing zip
    Public Function UnZipFile(unzipPath As String) As Boolean
        Try
            ' Reopens the archive from disk by myZip's name, so it reads only what has been saved.
            ' Without a prior CreateZipFile, myZip is Nothing and the call returns False.
            Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(myZip.Name)
                Dim e As ZipEntry
                For Each e In zip
                    If Not EntryStaysInFolder(unzipPath, e.FileName) Then Continue For
                    e.Extract(unzipPath, ExtractExistingFileAction.OverwriteSilently)
                    Thread.Sleep(2)
                Next
            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function EntryStaysInFolder(unzipPath As String, entryName As String) As Boolean
        ' Both paths are resolved to full form, and an empty unzipPath means the current folder.
        Dim basePath As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(unzipPath), ".", unzipPath))
        ' The trailing separator stops a sibling folder such as C:\out2 from passing as inside
        ' C:\out.
        If Not basePath.EndsWith(IO.Path.DirectorySeparatorChar.ToString) Then basePath &= IO.Path.DirectorySeparatorChar.ToString
        Dim targetPath As String = IO.Path.GetFullPath(IO.Path.Combine(basePath, entryName.Replace("/"c, IO.Path.DirectorySeparatorChar)))
        ' Example: with base C:\out\, the entry ../x.txt resolves to C:\x.txt, fails the prefix
        ' test and is skipped, while a/b.txt resolves to C:\out\a\b.txt and passes.
        Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function
#End Region

#Region "Zip Functions"
    Public Function CreateZipFile(ZipFileName As String) As Boolean
        Try
            ' Any existing file is deleted and an empty archive is saved at once, which fixes its
            ' name so later adds can call Save without a path.
            If System.IO.File.Exists(ZipFileName) Then System.IO.File.Delete(ZipFileName)
            myZip = New ZipFile

            myZip.Save(ZipFileName)

            Return System.IO.File.Exists(ZipFileName)
        Catch ex As Exception
            MsgBox("CreateZipFile Exception: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing file returns False without an error. Otherwise the file is added and the archive
    ''' is rewritten at once.
    ''' </summary>
    Public Function AddToZipFile(fileName As String) As Boolean
        AddToZipFile = False

        Try
            If System.IO.File.Exists(fileName) Then
                myZip.AddFile(fileName)
                myZip.Save()
                AddToZipFile = True
            End If
        Catch ex As Exception
            MsgBox("AddToZipFile Exception: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Missing files are skipped silently, and all found files are written in one Save. An empty
    ''' array has UBound -1, so the loop does not run and the archive is just saved again.
    ''' </summary>
    Public Function AddToZipFile(fileArray() As String) As Boolean
        Try
            Dim i As Integer
            For i = 0 To UBound(fileArray)
                If System.IO.File.Exists(fileArray(i)) Then
                    myZip.AddFile(fileArray(i))
                End If
            Next
            myZip.Save()

            Return True
        Catch ex As Exception
            MsgBox("AddToZipFile Exception: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function AddToZipFile(fileArray() As String, sourcePathToRemove As String) As Boolean
        Try
            Dim strShortFileName As String
            Dim strRelativeFileName As String
            Dim i As Integer
            For i = 0 To UBound(fileArray)
                If System.IO.File.Exists(fileArray(i)) Then
                    strShortFileName = IO.Path.GetFileName(fileArray(i))
                    ' Example: C:\src\sub\a.txt with sourcePathToRemove C:\src\ becomes sub\a.txt,
                    ' and removing a.txt then leaves sub\, which is the folder the entry is stored
                    ' under in the archive. Replace removes every occurrence of each string, not
                    ' only a leading or trailing one.
                    strRelativeFileName = Replace(fileArray(i), sourcePathToRemove, "")
                    strRelativeFileName = Replace(strRelativeFileName, strShortFileName, "")
                    myZip.AddFile(fileArray(i), strRelativeFileName)
                End If
            Next
            myZip.Save()

            Return True
        Catch ex As Exception
            MsgBox("AddToZipFile Exception: " & ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' Releases the archive object held since CreateZipFile; the saved file on disk stays
            ' in place.
            If myZip IsNot Nothing Then myZip.Dispose()
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub
#End Region

End Class
