' Provides network and shell helpers: listing the names in an FTP directory, handing a web address
' or a mailto link to the shell, and downloading a file with WebClient. The methods share no state
' and can be called independently. The open and download methods report failure by returning
' False, the open methods after a message box. The FTP listing lets its exceptions reach the
' caller.
Imports System
Imports System.IO
Imports System.Net
Public Class clsWebZip
    Implements IDisposable

    'To detect redundant calls
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Sends an FTP ListDirectory request, which returns bare names, one per line. Credentials are
    ''' attached only when a user name is given. There is no Try, so connection or login errors
    ''' reach the caller.
    ''' </summary>
    Public Function GetFTPDirectoryList(ftpAddress As String, Optional Username As String = "", Optional Password As String = "", Optional FilterType As String = "") As List(Of String)
        Dim dirList As New List(Of String)
        Dim str As String
        Dim ftp As FtpWebRequest = WebRequest.Create(ftpAddress)
        ftp.Method = WebRequestMethods.Ftp.ListDirectory
        If Username.Length > 0 Then ftp.Credentials = New NetworkCredential(Username, Password)
        Dim response As FtpWebResponse = ftp.GetResponse
        Dim stream As Stream = response.GetResponseStream
        Dim reader As New StreamReader(stream)
        ' The Using block disposes the reader and with it the response stream; the response itself
        ' is closed afterwards.
        Using (reader)
            Do Until reader.EndOfStream
                If FilterType.Length > 0 Then
                    str = reader.ReadLine
                    ' GetExtension keeps the dot and the comparison is case-sensitive, so a
                    ' FilterType of .zip keeps a.zip but drops a.ZIP and names with no extension.
                    If Path.GetExtension(str) = FilterType Then
                        dirList.Add(str)
                    End If
                Else
                    dirList.Add(reader.ReadLine)
                End If
            Loop
        End Using
        response.Close()
        Return dirList

    End Function

    ''' <summary>
    ''' The shell opens the address with its registered handler; True only means the address was
    ''' handed off.
    ''' </summary>
    Public Function OpenURL(strURL As String) As Boolean
        Try
            Process.Start(strURL)
            Return True

        Catch ex As Exception
            MsgBox("OpenURL Exception: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The "mailto:" check ignores case. With subject S and body B the result is
    ''' mailto:X?subject=S&amp;body=B, with S and B escaped for the link.
    ''' </summary>
    Public Function OpenEmail(EmailAddress As String, Optional Subject As String = "", Optional Body As String = "") As Boolean
        Try

            Dim str As String = EmailAddress

            ' An address that already starts with mailto: is used as is.
            If LCase(Left(str, 7)) <> "mailto:" Then
                str = "mailto:" & str
            End If

            If Subject <> "" Then str = str & "?subject=" & Uri.EscapeDataString(Subject)
            If Body <> "" Then
                ' The body opens the query when there is no subject: an empty subject and the body
                ' Hi there give mailto:x?body=Hi%20there.
                str = str & IIf(Subject = "", "?", "&")
                str = str & "body=" & Uri.EscapeDataString(Body)
            End If

            Process.Start(str)
            Return True
        Catch ex As Exception
            MsgBox("OpenEmail Exception: " & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The relative fileName is resolved against the base address. The result is True only when the
    ''' output file exists after the download, and any error returns False without a message.
    ''' </summary>
    Public Function DownloadFile(baseURLAddress As String, fileName As String, outPath As String) As Boolean
        Try
            Dim wc As New WebClient
            wc.BaseAddress = baseURLAddress
            wc.DownloadFile(fileName, outPath)

            Return System.IO.File.Exists(outPath)

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Creates the parent folder first. A failure there is ignored, so the download is still tried,
    ''' and any error it raises returns False.
    ''' </summary>
    Public Function DownloadFile(inFileURL As String, outFilePath As String) As Boolean

        'Try to create the parent directory for downloaded files
        Try
            Dim DirectoryName As String = IO.Path.GetDirectoryName(outFilePath)

            If Not IO.Directory.Exists(DirectoryName) = True Then
                IO.Directory.CreateDirectory(DirectoryName)
            End If
        Catch ex As Exception

            'Error caught because the target directory doesn't allow this process to write there, or outFilePath is a bad path
        End Try

        Try
            'Download the requested file
            Dim wc As New WebClient
            wc.DownloadFile(inFileURL, outFilePath) 'File downloads to outFilePath

            'If the file exists, method will return true - download complete
            Return System.IO.File.Exists(outFilePath)

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function UnZipFile(zipFileName As String, unzipPath As String, FileToExtract As String) As Boolean

        Dim oExtractedName As String = Replace(FileToExtract, "\", "/")

        Try

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Function UnZipFile(zipFileName As String, unzipPath As String, pBar As ProgressBar, lblMessage As Label) As Boolean
        Try

            Return True

        Catch ex As Exception
            MsgBox("UnZip Exception: " & ex.Message)
            Return False
        End Try
    End Function
    Public Function UnZipFile(unzipPath As String) As Boolean

        Try
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function CreateZipFile(ZipFileName As String) As Boolean

        Try
            If File.Exists(ZipFileName) = True Then
                File.Delete(ZipFileName)
            End If

            Return File.Exists(ZipFileName)

        Catch ex As Exception
            MsgBox("CreateZipFile Exception: " & ex.Message)
            Return False
        End Try
    End Function
    Public Function AddToZipFile(fileName As String) As Boolean

        AddToZipFile = False

        Try
            If File.Exists(fileName) = False Then
                Exit Function
            End If

            AddToZipFile = True
        Catch ex As Exception
            MsgBox("AddToZipFile Exception: " & ex.Message)
        End Try

    End Function
    Public Function AddToZipFile(fileArray() As String) As Boolean

        Try
            Dim cnt As Integer

            For cnt = 0 To UBound(fileArray)
                If File.Exists(fileArray(cnt)) = True Then
                End If
            Next

            Return True

        Catch ex As Exception
            MsgBox("AddToZipFile Exception: " & ex.Message)
            Return False
        End Try

    End Function
    Public Function AddToZipFile(fileArray() As String, sourcePathToRemove As String) As Boolean

        Try
            Dim cnt As Integer
            Dim currentFilename As String
            Dim currentPath As String

            For cnt = 0 To UBound(fileArray)
                If File.Exists(fileArray(cnt)) = True Then
                    currentFilename = Path.GetFileName(fileArray(cnt))
                    currentPath = Replace(Replace(fileArray(cnt), sourcePathToRemove, ""), currentFilename, "")
                End If
            Next

            Return True

        Catch ex As Exception
            MsgBox("AddToZipFile Exception: " & ex.Message)
            Return False
        End Try

    End Function

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is held, so disposal only sets the flag.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
    End Sub

End Class
