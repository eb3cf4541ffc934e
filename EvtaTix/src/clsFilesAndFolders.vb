Option Explicit On
Option Strict On
Option Infer Off

Imports System.IO
''' <summary>
''' Stateless helpers for copying, renaming and deleting folder trees. Several methods report
''' failure through a Boolean or a message box rather than an exception.
''' </summary>
Public Class clsFilesAndFolders
    Implements IDisposable

    ' File and Folder location enumeration
    Public Enum FileFolderType
        IsUnknown = 0
        IsFile = 1
        IsFolder = 2
    End Enum

    ' Check if pathName is a file or folder
    Public Function IsFileOrFolder(ByVal pathName As String) As FileFolderType
        ' File is tested first. A null, empty or malformed path matches neither test and gives
        ' IsUnknown.
        Select Case True
            Case File.Exists(pathName)
                Return FileFolderType.IsFile
            Case Directory.Exists(pathName)
                Return FileFolderType.IsFolder
            Case Else
                Return FileFolderType.IsUnknown
        End Select
    End Function

    Public Function FormatPath(inPath As String) As String

        Dim temp As String

        ' Trim runs first, so a null inPath throws here. Example: " docs/a?b " becomes "docs\a-b".
        temp = inPath.Trim
        temp = temp.Replace("/", "\")
        temp = temp.Replace("*", "-")
        temp = temp.Replace(">", "-")
        temp = temp.Replace("<", "-")
        temp = temp.Replace("?", "-")

        Return temp
    End Function

    ' Copy all files from templateFolder & all subfolder & all sub-subfolder, etc. to newFolder and rename all instances of templateFolderName to newFolderName
    Public Function CreateFolderFromTemplate(templatePath As String, outputPath As String, templateFolderName As String, newFolderName As String) As Boolean
        ' Defaults
        CreateFolderFromTemplate = False

        Try
            Dim templateFolder As String = Path.Combine(templatePath, templateFolderName)
            Dim newFolder As String = Path.Combine(outputPath, newFolderName)
            ' An existing output folder is refused so a template copy is never merged into earlier
            ' content.
            If Directory.Exists(newFolder) Then
                MsgBox(("Output folder already exists: " & newFolder), MsgBoxStyle.Exclamation, Application.ProductName)
                Exit Function
            End If

            ' Make sure we can create the output folder and it actually exists.
            Directory.CreateDirectory(newFolder)
            If Directory.Exists(newFolder) = False Then
                MsgBox(("Output folder was not created: " & newFolder), MsgBoxStyle.Exclamation, Application.ProductName)
                Exit Function
            End If

            ' The template folder is only checked inside CopyFolder. If it is missing, False comes
            ' back and the empty output folder created above stays.
            CreateFolderFromTemplate = CopyFolder(templateFolder, newFolder, templateFolderName, newFolderName)
        Catch ex As Exception
            ' Any error is shown to the user and the function returns False.
            MsgBox("CopyFolderFromTemplate Execption: " & ex.Message)
        End Try

    End Function
    ' Copy all files from one folder & all subfolder & all sub-subfolder, etc. to another folder
    ' Rename oldName folders/files to newName; Initiator will give warning if folder exist
    ' Make all files in outPath writable (Not ReadOnly)
    Public Function CopyFolder(ByVal inPath As String, ByVal outPath As String, ByVal oldName As String, ByVal newName As String, Optional ByVal MakeWritable As Boolean = True) As Boolean
        ' Defaults
        CopyFolder = False

        Try
            ' Sanity check on input parameters; make sure inpath exists; make sure outpath exist, create if necessary.
            If Directory.Exists(inPath) Then
                If Directory.Exists(outPath) = False Then
                    Directory.CreateDirectory(outPath)
                    ' if outpath was not created, we better bail
                    If Directory.Exists(outPath) = False Then
                        Exit Function
                    End If
                End If
            Else
                Exit Function
            End If

            ' The comparison is case-sensitive, so names that differ only in case still trigger
            ' renaming.
            Dim doRename As Boolean = (oldName.Equals(newName) = False)

            Dim outFilename As String, outFileSpec As String
            Dim inFiles() As String = Directory.GetFiles(inPath)
            Dim inFolders() As String = Directory.GetDirectories(inPath)
            ' For an empty array UBound is -1 and LBound 0, so the loop body does not run.
            Dim LowBound As Integer = LBound(inFiles)
            Dim UpBound As Integer = UBound(inFiles)
            Dim i As Integer

            ' process files
            For i = LowBound To UpBound
                outFilename = GetFolderFromPath(inFiles(i))


                ' Each file is copied under its original name first, overwriting any file of that
                ' name, and is renamed afterwards.
                File.Copy(inFiles(i), Path.Combine(outPath, outFilename), True)
                If MakeWritable Then
                    SetFileReadOnly(Path.Combine(outPath, outFilename), False)
                End If

                If doRename Then
                    ' Only the base name is tested and renamed, so neither the folder part nor the
                    ' extension changes.
                    outFilename = GetBaseName(inFiles(i))
                    If outFilename.Contains(oldName) Then
                        outFileSpec = Path.Combine(outPath, GetFolderFromPath(inFiles(i)))
                        outFilename = Path.Combine(outPath, outFilename.Replace(oldName, newName) & GetExtension(inFiles(i)))
                        ' File.Move throws if the renamed file already exists. The Catch then
                        ' stops processing at this level and returns False.
                        File.Move(outFileSpec, outFilename)
                    End If
                End If
            Next i

            ' process sub-directories
            Dim temppath As String
            LowBound = LBound(inFolders)
            UpBound = UBound(inFolders)
            ' Nested levels get the caller's MakeWritable. A failure below shows its own message,
            ' and this level then returns False as well.
            For i = LowBound To UpBound
                outFilename = Me.GetFolderFromPath(inFolders(i))
                temppath = Path.Combine(outPath, outFilename)

                ' Create directory
                Directory.CreateDirectory(temppath)
                If doRename Then
                    If outFilename.Contains(oldName) Then
                        ' Every occurrence is replaced. Example: oldName "Base" and newName "Job"
                        ' turn "Base_Base" into "Job_Job".
                        outFilename = outFilename.Replace(oldName, newName)
                        outFileSpec = Path.Combine(outPath, outFilename)
                        Directory.Move(temppath, outFileSpec)
                    End If
                End If

                ' Copying files to sub-directory
                If Not CopyFolder(inFolders(i), Path.Combine(outPath, outFilename), oldName, newName, MakeWritable) Then Exit Function

            Next i
            ' Sanity checks
            CopyFolder = True
        Catch ex As Exception
            MsgBox("CopyFolder Exception: " & ex.Message)
        End Try
    End Function

    ' Copy all files from a folder & all subfolder & all sub-subfolder, etc. to another folder
    Public Function CopyFolder(ByVal inPath As String, ByVal outPath As String) As Boolean
        ' Defaults
        CopyFolder = False

        ' This is the same walk as the renaming overload, without renaming and without changing
        ' file attributes. Existing files in outPath are overwritten.
        Try
            ' Sanity check on input parameters; make sure inpath exists; make sure outpath exist, create if necessary.
            If Directory.Exists(inPath) Then
                If Directory.Exists(outPath) = False Then
                    Directory.CreateDirectory(outPath)
                    ' if outpath was not created, we better bail
                    If Directory.Exists(outPath) = False Then
                        Exit Function
                    End If
                End If
            Else
                Exit Function
            End If

            Dim outFilename As String
            Dim inFiles() As String = Directory.GetFiles(inPath)
            Dim inFolders() As String = Directory.GetDirectories(inPath)
            Dim LowBound As Integer = LBound(inFiles)
            Dim UpBound As Integer = UBound(inFiles)
            Dim i As Integer

            ' process files
            For i = LowBound To UpBound

                outFilename = GetFolderFromPath(inFiles(i))

                File.Copy(inFiles(i), Path.Combine(outPath, outFilename), True)
            Next i

            ' process sub-directories
            LowBound = LBound(inFolders)
            UpBound = UBound(inFolders)
            ' A failed nested copy fails this level too.
            For i = LowBound To UpBound
                outFilename = Me.GetFolderFromPath(inFolders(i))

                ' Create directory
                Directory.CreateDirectory(Path.Combine(outPath, outFilename))

                ' Copying files to sub-directory
                If Not CopyFolder(inFolders(i), Path.Combine(outPath, outFilename)) Then Exit Function
            Next i
            ' Sanity checks
            CopyFolder = True
        Catch ex As Exception
            MsgBox("CopyFolder Exception: " & ex.Message)
        End Try
    End Function

    Public Function DeleteFolders(ByVal inPath As String) As Boolean

        ' Return False until folder is deleted.
        DeleteFolders = False

        If Directory.Exists(inPath) = False Then
            Exit Function
        End If

        ' Iterate from longest path to shortest path. Avoid files in folders.
        Dim j As Integer
        ' A folder is listed before anything inside it, so walking the array backwards visits
        ' children before their parents.
        Dim subFolderList As New List(Of String)(Directory.EnumerateDirectories(inPath, "*", SearchOption.AllDirectories))
        Dim subFolderArray As String() = subFolderList.ToArray
        For j = UBound(subFolderArray) To LBound(subFolderArray) Step -1
            If Directory.Exists(subFolderArray(j)) Then
                Try
                    ' This delete is not recursive: only folders that are empty by now are
                    ' removed. Folders still holding files stay and the error is ignored. inPath
                    ' itself is never in the list and is kept.
                    Directory.Delete(subFolderArray(j))
                Catch
                End Try
            End If
        Next j

        ' True means only that inPath existed, not that any folder was removed.
        DeleteFolders = True
    End Function
    ''' <summary>
    ''' Removes empty subfolders whose path contains SearchString, ignoring case. When a folder
    ''' starts with StartParentPath, only the part after that prefix is searched, so a match inside
    ''' the parent path itself does not count.
    ''' </summary>
    Public Function DeleteFoldersContainingString(ByVal inPath As String, ByVal SearchString As String, Optional ByVal StartParentPath As String = "") As Boolean

        ' Return False until folder is deleted.
        If Directory.Exists(inPath) = False Then
            DeleteFoldersContainingString = False
            Exit Function
        End If

        ' If no string provided; then delete all folders of inpath
        If SearchString.Length = 0 Then
            DeleteFoldersContainingString = DeleteFolders(inPath)
            Exit Function
        End If

        Dim j As Integer
        Dim subFolderList As New List(Of String)(Directory.EnumerateDirectories(inPath, "*", SearchOption.AllDirectories))

        Dim boolFound As Boolean = False
        Dim parentPathLen As Integer = StartParentPath.Length
        Dim subFolderArray As String() = subFolderList.ToArray
        For j = UBound(subFolderArray) To LBound(subFolderArray) Step -1
            If Directory.Exists(subFolderArray(j)) Then
                If parentPathLen = 0 Then
                    ' The full path is searched, so subfolders of a matching folder match as well.
                    ' They come first in the backward walk, so the matching parent can be removed
                    ' once they are gone.
                    If InStr(subFolderArray(j), SearchString, CompareMethod.Text) > 0 Then
                        boolFound = True
                    Else
                        boolFound = False
                    End If
                ElseIf StrComp(Microsoft.VisualBasic.Left(subFolderArray(j), parentPathLen), StartParentPath, CompareMethod.Text) = 0 Then
                    ' InStr is 1-based, so parentPathLen + 1 is the first character after the
                    ' prefix. Example: with StartParentPath "C:\Out\Temp" (11 chars) and
                    ' SearchString "temp", "C:\Out\Temp\A" is kept and "C:\Out\Temp\A\temp2" is
                    ' removed.
                    If InStr(parentPathLen + 1, subFolderArray(j), SearchString, CompareMethod.Text) > 0 Then
                        boolFound = True
                    Else
                        boolFound = False
                    End If
                ElseIf InStr(subFolderArray(j), SearchString, CompareMethod.Text) > 0 Then
                    boolFound = True
                Else
                    boolFound = False
                End If
                If boolFound Then
                    Try
                        Directory.Delete(subFolderArray(j))
                    Catch
                        ' exception prevent directory delete that is in use.
                    End Try
                End If
            End If
        Next j
        DeleteFoldersContainingString = True
    End Function

    ' Get rid of all files in inPath and its subfolders
    ' Return True if the folder exists; false if it does not
    Public Function DeleteFilesFromFolder(ByVal inPath As String) As Boolean

        DeleteFilesFromFolder = False

        If Directory.Exists(inPath) = False Then
            Exit Function
        End If

        ' The list is built before deleting, so the enumeration does not run over a changing tree.
        Dim filesList As New List(Of String)(Directory.EnumerateFiles(inPath, "*.*", SearchOption.AllDirectories))
        For Each strFile As String In filesList
            If File.Exists(strFile) Then
                Try
                    ' Locked or read-only files make File.Delete throw; they are skipped silently.
                    ' Folders are left in place.
                    File.Delete(strFile)
                Catch
                End Try
            End If
        Next

        DeleteFilesFromFolder = True
    End Function
    Public Function DeleteFilesFromFolderByType(ByVal inPath As String, ByVal FileType As String) As Boolean
        DeleteFilesFromFolderByType = False

        If Directory.Exists(inPath) = False Then
            Exit Function
        End If

        ' FileType is appended to "*", so ".bak" gives "*.bak". A three-character extension
        ' pattern also matches longer extensions that start with it, such as ".bakx".
        Dim filesList As New List(Of String)(Directory.EnumerateFiles(inPath, "*" + FileType, SearchOption.AllDirectories))
        For Each strFile As String In filesList
            If File.Exists(strFile) Then
                Try
                    File.Delete(strFile)
                Catch
                End Try
            End If
        Next

        DeleteFilesFromFolderByType = True

    End Function


    ' Given a path, return its last part (the folder or file name).
    Public Function GetFolderFromPath(ByVal inPath As String) As String
        Dim strArr() As String
        GetFolderFromPath = ""
        Try
            ' Only backslash separates parts, and a trailing backslash gives "". Example:
            ' "C:\a\b.txt" gives "b.txt". A null path fails inside the Try and also gives "".
            strArr = inPath.Split("\"c)
            GetFolderFromPath = strArr(UBound(strArr))
        Catch ex As Exception

        End Try
    End Function
    Public Function GetBaseName(ByVal inFileName As String) As String
        Try
            GetBaseName = Path.GetFileNameWithoutExtension(inFileName)
        Catch ex As Exception
            GetBaseName = ""
        End Try
    End Function
    Public Function GetExtension(ByVal inFileName As String) As String
        Try
            ' Only the last extension is returned. Example: "pkg.tar.zip" gives ".zip". Invalid
            ' path characters make the call throw, which turns into "".
            GetExtension = Path.GetExtension(inFileName)
        Catch ex As Exception
            GetExtension = ""
        End Try
    End Function

    ''' <summary>
    ''' Builds the path one segment at a time, starting from the first part such as "C:". Example:
    ''' "C:\a\b" creates "C:\a" and then "C:\a\b". Errors are not caught here.
    ''' </summary>
    Public Function CreatePath(ByVal inPath As String) As Boolean
        Dim i As Integer = 0
        Dim LowBound As Integer = 0
        Dim UpBound As Integer = 0
        Dim outPath As String

        If Directory.Exists(inPath) Then
            Return True
        End If

        Dim strArr() As String = Strings.Split(inPath, "\")
        LowBound = LBound(strArr) + 1
        UpBound = UBound(strArr)

        outPath = strArr(LowBound - 1)
        For i = LowBound To UpBound
            outPath = outPath & "\" & strArr(i)
            ' A segment that already exists as a file is left untouched.
            If (File.Exists(outPath) = False) AndAlso (Directory.Exists(outPath) = False) Then
                Directory.CreateDirectory(outPath)
            End If
        Next i

        ' True only when the full path exists at the end.
        Return Directory.Exists(inPath)
    End Function

    Public Sub SetFileReadOnly(ByVal iFile As String, Optional ByVal AsReadOnly As Boolean = True)
        Try
            If File.Exists(iFile) Then
                If (AsReadOnly = True) Then
                    ' SetAttr replaces all attributes. vbReadOnly leaves ReadOnly as the only
                    ' flag, and vbNormal also clears Hidden, System and Archive. A missing file or
                    ' any error is ignored.
                    SetAttr(iFile, vbReadOnly)
                Else
                    SetAttr(iFile, vbNormal)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' sets the folder to normal (not ReadOnly) or ReadOnly;
    Public Sub SetFolderReadOnly(ByVal Foldername As String, Optional ByVal AsReadOnly As Boolean = True)
        Dim dirInfo As DirectoryInfo = New DirectoryInfo(Foldername)
        ' Or and And Not change only the ReadOnly bit and keep the folder's other attributes.
        ' Errors are not caught here.
        If (AsReadOnly = True) Then
            dirInfo.Attributes = dirInfo.Attributes Or FileAttributes.ReadOnly
        Else
            dirInfo.Attributes = dirInfo.Attributes And Not FileAttributes.ReadOnly
        End If
    End Sub

    ' Determines if the Folder is Read Only
    Public Function IsFolderReadOnly(ByVal Foldername As String) As Boolean
        Dim dirInfo As DirectoryInfo = New DirectoryInfo(Foldername)
        ' Only the ReadOnly bit is tested.
        Return (dirInfo.Attributes And FileAttributes.ReadOnly) > 0
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls
    ''' <summary>
    ''' The class holds no resources; Dispose only records that it ran.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
