''' <summary>
''' Copies, renames, empties and deletes folder trees through System.IO and VB runtime calls, and
''' adds small path and attribute helpers. Copying runs from CreateFolderFromTemplate into the
''' renaming CopyFolder overload. That overload recurses once per sub-folder and uses
''' GetFolderFromPath, GetBaseName, GetExtension and SetFileReadOnly on each entry. The delete
''' functions first take a snapshot of the entries and then act on it, and the folder-deleting ones
''' walk the snapshot backwards. Errors from each single delete are swallowed, so one locked entry
''' does not stop the rest. No state is shared between calls, and Dispose has nothing to free.
''' </summary>
Public Class clsFilesAndFolders
    Implements IDisposable

    Enum FileFolderType
        IsUnknown
        IsFile
        IsFolder
    End Enum

    Public Function IsFileOrFolder(ByVal pathName As String) As FileFolderType
        ' The file case is checked first. When neither Exists call finds the path, the function
        ' runs off its end and returns the IsUnknown set here, which is also what a null or
        ' malformed path gives, since Exists returns False for it rather than throwing.
        IsFileOrFolder = FileFolderType.IsUnknown
        If (System.IO.File.Exists(pathName)) Then
            Return FileFolderType.IsFile
        End If

        If (System.IO.Directory.Exists(pathName)) Then
            Return FileFolderType.IsFolder
        End If
    End Function

    Public Function FormatPath(ByVal inPath As String) As String
        ' Trims, turns forward slashes into backslashes and replaces *, >, < and ? with a hyphen,
        ' so " Out/Run?1 " becomes "Out\Run-1". Other characters such as : | and " pass through
        ' unchanged, and a Nothing input throws.
        FormatPath = inPath.Trim.Replace("/", "\").Replace("*", "-").Replace(">", "-").Replace("<", "-").Replace("?", "-")
    End Function

    ''' <summary>
    ''' Builds outputPath\newFolderName as a copy of templatePath\templateFolderName, replacing
    ''' templateFolderName with newFolderName inside every file and folder name on the way. For
    ''' example, copying template "Alpha" as "Beta" turns "Alpha.ini" into "Beta.ini" and a
    ''' sub-folder "Alpha_data" into "Beta_data". It returns False after a message box when the
    ''' target exists, cannot be made, or the copy fails.
    ''' </summary>
    Public Function CreateFolderFromTemplate(ByVal templatePath As String, ByVal outputPath As String, ByVal templateFolderName As String, ByVal newFolderName As String) As Boolean
        CreateFolderFromTemplate = False
        Dim tPath As String
        Dim oPath As String
        Try
            tPath = System.IO.Path.Combine(templatePath, templateFolderName)
            oPath = System.IO.Path.Combine(outputPath, newFolderName)
            ' Refusing an existing target keeps a second run from merging into a previous copy and
            ' overwriting its files.
            If (System.IO.Directory.Exists(oPath)) Then
                MsgBox("Output folder already exists: " & oPath, vbExclamation, Application.ProductName)
                Exit Function
            End If
            System.IO.Directory.CreateDirectory(oPath)
            If (Not System.IO.Directory.Exists(oPath)) Then
                MsgBox("Output folder was not created: " & oPath, vbExclamation, Application.ProductName)
                Exit Function
            End If
            ' Passing both names through makes every level of the recursive copy apply the same
            ' rename.
            CreateFolderFromTemplate = CopyFolder(tPath, oPath, templateFolderName, newFolderName, True)
        Catch ex As Exception
            MsgBox("CopyFolderFromTemplate Execption: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recursively copies inPath into outPath, overwriting files of the same name. Where oldName
    ''' differs from newName, it renames the copied files and folders whose names contain oldName. A
    ''' missing inPath or an outPath that cannot be made returns False with no message. An exception
    ''' shows a message box and returns False, and anything already copied stays in place.
    ''' </summary>
    Public Function CopyFolder(ByVal inPath As String, ByVal outPath As String, ByVal oldName As String, ByVal newName As String, Optional ByVal MakeWritable As Boolean = True) As Boolean
        CopyFolder = False
        Dim filesArray() As String
        Dim foldersArray() As String
        Dim outFilename As String
        Dim outFileSpec As String
        Dim newFolderName As String
        Dim i As Integer
        Dim hasNewName As Boolean
        Try
            If (Not System.IO.Directory.Exists(inPath)) Then
                Exit Function
            End If
            If (Not System.IO.Directory.Exists(outPath)) Then
                System.IO.Directory.CreateDirectory(outPath)
                If (Not System.IO.Directory.Exists(outPath)) Then
                    Exit Function
                End If
            End If
            ' The comparison is exact and case-sensitive, and so are Contains and Replace below,
            ' so "alpha" does not match a name holding "Alpha".
            hasNewName = Not oldName.Equals(newName)
            filesArray = System.IO.Directory.GetFiles(inPath)
            foldersArray = System.IO.Directory.GetDirectories(inPath)
            ' On an empty folder UBound is -1, so the loop body does not run.
            For i = LBound(filesArray) To UBound(filesArray)
                ' The text after the last backslash, which here is the file's own name.
                outFilename = GetFolderFromPath(filesArray(i))
                System.IO.File.Copy(filesArray(i), System.IO.Path.Combine(outPath, outFilename), True)
                If (MakeWritable) Then
                    ' SetAttr with vbNormal clears every attribute, so copies lose any read-only,
                    ' hidden or system flag the template file had.
                    SetFileReadOnly(System.IO.Path.Combine(outPath, outFilename), False)
                End If
                If (hasNewName) Then
                    ' The match and the replacement touch only the name without its extension,
                    ' so neither the folder part nor the extension is renamed.
                    outFilename = GetBaseName(filesArray(i))
                    ' The file is copied under its old name first and then moved. With oldName
                    ' "Alpha" and newName "Beta", "Alpha_Alpha.cfg" becomes "Beta_Beta.cfg",
                    ' because Replace changes every occurrence. If that target name already
                    ' exists, File.Move throws and the whole copy ends in the catch.
                    If (outFilename.Contains(oldName)) Then
                        outFilename = System.IO.Path.Combine(outPath, GetFolderFromPath(filesArray(i)))
                        outFileSpec = System.IO.Path.Combine(outPath, GetBaseName(filesArray(i)).Replace(oldName, newName) & GetExtension(filesArray(i)))
                        System.IO.File.Move(outFilename, outFileSpec)
                    End If
                End If
            Next

            For i = LBound(foldersArray) To UBound(foldersArray)
                outFilename = GetFolderFromPath(foldersArray(i))
                outFileSpec = System.IO.Path.Combine(outPath, outFilename)
                ' The folder is created under its old name and moved afterwards, so a rename
                ' target that already exists makes Directory.Move throw. CreateDirectory on an
                ' existing folder does nothing.
                System.IO.Directory.CreateDirectory(outFileSpec)
                If (hasNewName AndAlso outFilename.Contains(oldName)) Then
                    outFilename = outFilename.Replace(oldName, newName)
                    newFolderName = System.IO.Path.Combine(outPath, outFilename)
                    System.IO.Directory.Move(outFileSpec, newFolderName)
                End If
                ' outFilename holds the renamed name here, so the contents go into the renamed folder.
                ' A failed nested copy ends this level with False as well.
                If Not CopyFolder(foldersArray(i), System.IO.Path.Combine(outPath, outFilename), oldName, newName, MakeWritable) Then Exit Function
            Next
            CopyFolder = True
            Exit Function
        Catch ex As Exception
            MsgBox("CopyFolder Exception: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does the same recursive copy as the overload above, but with no renaming and no attribute
    ''' change, so the copies keep the source's read-only flags. A read-only file already at the
    ''' target makes the overwriting File.Copy throw, which ends in the catch with False.
    ''' </summary>
    Public Function CopyFolder(ByVal inPath As String, ByVal outPath As String) As Boolean
        CopyFolder = False
        Dim filesArray() As String
        Dim foldersArray() As String
        Dim outFilename As String
        Dim i As Integer
        Try
            If (Not System.IO.Directory.Exists(inPath)) Then
                Exit Function
            End If
            If (Not System.IO.Directory.Exists(outPath)) Then
                System.IO.Directory.CreateDirectory(outPath)
                If (Not System.IO.Directory.Exists(outPath)) Then
                    Exit Function
                End If
            End If
            filesArray = System.IO.Directory.GetFiles(inPath)
            foldersArray = System.IO.Directory.GetDirectories(inPath)
            For i = LBound(filesArray) To UBound(filesArray)
                outFilename = GetFolderFromPath(filesArray(i))
                System.IO.File.Copy(filesArray(i), System.IO.Path.Combine(outPath, outFilename), True)
            Next

            For i = LBound(foldersArray) To UBound(foldersArray)
                outFilename = GetFolderFromPath(foldersArray(i))
                System.IO.Directory.CreateDirectory(System.IO.Path.Combine(outPath, outFilename))
                ' A failure below stops the remaining sibling folders and returns False at every
                ' level up.
                If Not CopyFolder(foldersArray(i), System.IO.Path.Combine(outPath, outFilename)) Then Exit Function
            Next
            CopyFolder = True
        Catch ex As Exception
            MsgBox("CopyFolder Exception: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deletes each top-level sub-folder of inPath whose full path is not in RemoveFolderList,
    ''' along with the empty folders nested in it, so the list names the folders that stay. Entries
    ''' must match the enumerated paths exactly: inPath joined with the folder name, same case, no
    ''' trailing backslash. It returns True whenever inPath exists and the list is not Nothing, even
    ''' if some folders remained.
    ''' </summary>
    Public Function DeleteFoldersByList(ByVal inPath As String, ByVal RemoveFolderList As System.Collections.Generic.List(Of String)) As Boolean
        DeleteFoldersByList = False
        If (System.IO.Directory.Exists(inPath)) Then
            If (Not IsNothing(RemoveFolderList)) Then
                ' Copying the entries into an array gives a fixed snapshot, so deleting folders
                ' during the loop does not disturb the enumeration.
                Dim folderList As New System.Collections.Generic.List(Of String)(System.IO.Directory.EnumerateDirectories(inPath, "*", System.IO.SearchOption.TopDirectoryOnly))
                Dim folderArray() As String = folderList.ToArray
                Dim i As Integer
                For i = UBound(folderArray) To LBound(folderArray) Step -1
                    If (System.IO.Directory.Exists(folderArray(i))) Then
                        If (Not RemoveFolderList.Contains(folderArray(i))) Then
                            ' Directory.Delete without the recursive flag removes only an empty
                            ' folder, so the nested empty folders are cleared first. A folder
                            ' still holding files makes the delete throw, and the empty Catch
                            ' leaves it in place.
                            DeleteSubFolders(folderArray(i))
                            Try
                                System.IO.Directory.Delete(folderArray(i))
                            Catch
                            End Try
                        End If
                    End If
                Next
                DeleteFoldersByList = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Works like DeleteFoldersByList but keeps only the folders whose exact full path is in
    ''' ExcludeList. A Nothing list keeps none, and only folders left empty by DeleteSubFolders are
    ''' actually removed. It returns True whenever inPath exists.
    ''' </summary>
    Public Function DeleteFolders(ByVal inPath As String, Optional ByVal ExcludeList As System.Collections.Generic.List(Of String) = Nothing) As Boolean
        DeleteFolders = False
        If (System.IO.Directory.Exists(inPath)) Then
            Dim folderList As New System.Collections.Generic.List(Of String)(System.IO.Directory.EnumerateDirectories(inPath, "*", System.IO.SearchOption.TopDirectoryOnly))
            Dim folderArray() As String = folderList.ToArray
            Dim i As Integer
            Dim isExcluded As Boolean = False
            For i = UBound(folderArray) To LBound(folderArray) Step -1
                If (System.IO.Directory.Exists(folderArray(i))) Then
                    If (Not IsNothing(ExcludeList)) Then
                        ' With a Nothing list, isExcluded keeps its initial False for every
                        ' folder.
                        isExcluded = ExcludeList.Contains(folderArray(i))
                    End If
                    If (Not isExcluded) Then
                        DeleteSubFolders(folderArray(i))
                        Try
                            System.IO.Directory.Delete(folderArray(i))
                        Catch
                        End Try
                    End If
                End If
            Next
            DeleteFolders = True
        End If
    End Function

    ''' <summary>
    ''' Removes the empty folders at every depth below inPath but never inPath itself. Walking the
    ''' snapshot from its end lets a folder listed after its parent be tried before that parent, so
    ''' a chain of empty folders can go in one pass. Folders holding files, and their ancestors,
    ''' stay, and the result is True whenever inPath exists.
    ''' </summary>
    Public Function DeleteSubFolders(ByVal inPath As String) As Boolean
        If (Not System.IO.Directory.Exists(inPath)) Then
            DeleteSubFolders = False
        Else
            Dim folderList As New System.Collections.Generic.List(Of String)(System.IO.Directory.EnumerateDirectories(inPath, "*", System.IO.SearchOption.AllDirectories))
            Dim folderArray() As String = folderList.ToArray
            Dim i As Integer
            For i = UBound(folderArray) To LBound(folderArray) Step -1
                If (System.IO.Directory.Exists(folderArray(i))) Then
                    Try
                        System.IO.Directory.Delete(folderArray(i))
                    Catch
                    End Try
                End If
            Next
            DeleteSubFolders = True
        End If
    End Function

    ''' <summary>
    ''' Deletes empty folders at any depth below inPath whose full path contains SearchString,
    ''' ignoring case. An empty SearchString instead hands off to DeleteFolders, which clears
    ''' top-level folders whatever their names. When StartParentPath is a prefix of a folder's path,
    ''' that prefix is left out of the search.
    ''' </summary>
    Public Function DeleteFoldersContainingString(ByVal inPath As String, ByVal SearchString As String, Optional ByVal StartParentPath As String = "") As Boolean
        If (Not System.IO.Directory.Exists(inPath)) Then
            DeleteFoldersContainingString = False
        Else
            If (SearchString.Length = 0) Then
                DeleteFoldersContainingString = DeleteFolders(inPath)
            Else
                Dim folderList As New System.Collections.Generic.List(Of String)(System.IO.Directory.EnumerateDirectories(inPath, "*", System.IO.SearchOption.AllDirectories))
                Dim folderArray() As String
                Dim i As Integer
                Dim startPathLen As Integer
                Dim hasString As Boolean
                startPathLen = StartParentPath.Length
                hasString = False
                folderArray = folderList.ToArray
                For i = UBound(folderArray) To LBound(folderArray) Step -1
                    If (System.IO.Directory.Exists(folderArray(i))) Then
                        If (startPathLen = 0) Then
                            If (InStr(folderArray(i), SearchString, CompareMethod.Text) > 0) Then
                                hasString = True
                            Else
                                hasString = False
                            End If
                        Else
                            ' The prefix test compares characters only, ignoring case. With
                            ' StartParentPath "Work\Old" (8 characters) and SearchString "old",
                            ' "Work\Old\x" has the prefix, so InStr starts at position 9, finds
                            ' nothing in "\x", and the folder stays. "Work\Old\oldlogs" matches at
                            ' position 10 and is deleted. "Work\Older\y" also passes the prefix
                            ' test.
                            If (StrComp(Strings.Left(folderArray(i), startPathLen), StartParentPath, CompareMethod.Text) = 0) Then
                                If (InStr(startPathLen + 1, folderArray(i), SearchString, CompareMethod.Text) > 0) Then
                                    hasString = True
                                Else
                                    hasString = False
                                End If
                            Else
                                If (InStr(folderArray(i), SearchString, CompareMethod.Text) > 0) Then
                                    hasString = True
                                Else
                                    hasString = False
                                End If
                            End If
                        End If
                        If (hasString) Then
                            Try
                                ' Because this delete is not recursive, a matching folder that
                                ' still has files or sub-folders throws and is kept.
                                System.IO.Directory.Delete(folderArray(i))
                            Catch
                            End Try
                        End If
                    End If
                Next
                DeleteFoldersContainingString = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Deletes files only, never folders. With RecursiveDelete set, each folder at any depth whose
    ''' exact full path is in RemoveFolderList loses every file in it and below it, while unlisted
    ''' folders are skipped. It returns False only when inPath is missing or the list is Nothing.
    ''' </summary>
    Public Function DeleteFilesFromFolderByList(ByVal inPath As String, ByVal RemoveFolderList As System.Collections.Generic.List(Of String), Optional ByVal RecursiveDelete As Boolean = True, Optional ByVal DeleteReadOnly As Boolean = True) As Boolean
        DeleteFilesFromFolderByList = False
        If (System.IO.Directory.Exists(inPath)) Then
            If (Not IsNothing(RemoveFolderList)) Then
                Dim folderList As System.Collections.Generic.List(Of String)
                If (RecursiveDelete) Then
                    folderList = New System.Collections.Generic.List(Of String)(System.IO.Directory.EnumerateDirectories(inPath, "*", System.IO.SearchOption.AllDirectories))
                    For Each d As String In folderList
                        If (RemoveFolderList.Contains(d)) Then
                            If (DeleteReadOnly) Then
                                ' SetFolderReadOnly has no error handling, so a failure here
                                ' throws out of this function.
                                SetFolderReadOnly(d, False)
                            End If
                            DeleteFilesFromFolder(d, True, DeleteReadOnly)
                        End If
                    Next
                End If
                ' Files directly in inPath are deleted whatever the list holds. Without
                ' DeleteReadOnly, read-only files make File.Delete throw and they stay.
                Dim filesList As New System.Collections.Generic.List(Of String)(System.IO.Directory.EnumerateFiles(inPath, "*.*", System.IO.SearchOption.TopDirectoryOnly))
                For Each f As String In filesList
                    If (System.IO.File.Exists(f)) Then
                        Try
                            If (DeleteReadOnly) Then
                                SetFileReadOnly(f, False)
                            End If
                            System.IO.File.Delete(f)
                        Catch
                        End Try
                    End If
                Next
                DeleteFilesFromFolderByList = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Deletes the files in inPath and, with RecursiveDelete set, in every sub-folder at any depth
    ''' except those whose exact path is in ExcludeList. No folder is removed. Exclusion covers one
    ''' folder, not its subtree: the sub-folders of an excluded folder are still enumerated and
    ''' emptied. Each nested call enumerates its own descendants again, so deep folders are visited
    ''' more than once, and File.Exists skips files already gone.
    ''' </summary>
    Public Function DeleteFilesFromFolder(ByVal inPath As String, Optional ByVal RecursiveDelete As Boolean = True, Optional ByVal DeleteReadOnly As Boolean = True, Optional ByVal ExcludeList As System.Collections.Generic.List(Of String) = Nothing) As Boolean
        DeleteFilesFromFolder = False
        If (System.IO.Directory.Exists(inPath)) Then
            Dim folderList As System.Collections.Generic.List(Of String)
            Dim inExclude As Boolean
            If (RecursiveDelete) Then
                folderList = New System.Collections.Generic.List(Of String)(System.IO.Directory.EnumerateDirectories(inPath, "*", System.IO.SearchOption.AllDirectories))
                For Each d As String In folderList
                    If (IsNothing(ExcludeList)) Then
                        inExclude = False
                    Else
                        inExclude = ExcludeList.Contains(d)
                    End If
                    If (Not inExclude) Then
                        If (DeleteReadOnly) Then
                            SetFolderReadOnly(d, False)
                        End If
                        ' ExcludeList is passed down, so a non-excluded ancestor's nested call
                        ' also leaves the excluded folder's files.
                        DeleteFilesFromFolder(d, True, DeleteReadOnly, ExcludeList)
                    End If
                Next
            End If
            ' Files directly in inPath are always deleted, because ExcludeList applies only to
            ' sub-folders.
            Dim filesList As New System.Collections.Generic.List(Of String)(System.IO.Directory.EnumerateFiles(inPath, "*.*", System.IO.SearchOption.TopDirectoryOnly))
            For Each f As String In filesList
                If (System.IO.File.Exists(f)) Then
                    Try
                        If (DeleteReadOnly) Then
                            SetFileReadOnly(f, False)
                        End If
                        System.IO.File.Delete(f)
                    Catch
                    End Try
                End If
            Next
            DeleteFilesFromFolder = True
        End If
    End Function

    ''' <summary>
    ''' Deletes files in inPath and at any depth below whose names match the pattern "*" &amp;
    ''' FileType, so ".log" gives "*.log" and an empty FileType gives "*", which removes every file.
    ''' Read-only files are not unlocked first, so File.Delete throws on them and they stay. Folders
    ''' are kept.
    ''' </summary>
    Public Function DeleteFilesFromFolderByType(ByVal inPath As String, ByVal FileType As String) As Boolean
        DeleteFilesFromFolderByType = False
        If (System.IO.Directory.Exists(inPath)) Then
            Dim filesList As New System.Collections.Generic.List(Of String)(System.IO.Directory.EnumerateFiles(inPath, "*" & FileType, System.IO.SearchOption.AllDirectories))
            For Each f As String In filesList
                If (System.IO.File.Exists(f)) Then
                    Try
                        System.IO.File.Delete(f)
                    Catch
                    End Try
                End If
            Next
            DeleteFilesFromFolderByType = True
        End If
    End Function

    ''' <summary>
    ''' Returns the text after the last backslash, so "Out\Beta\a.ini" gives "a.ini" and "Out\Beta"
    ''' gives "Beta". A trailing backslash gives "", forward slashes are not split, and a Nothing
    ''' input ends in the catch with "".
    ''' </summary>
    Public Function GetFolderFromPath(ByVal inPath As String) As String
        GetFolderFromPath = ""
        Try
            Dim strArr() As String = inPath.Split("\"c)
            GetFolderFromPath = strArr(UBound(strArr))
        Catch ex As Exception
        End Try
    End Function

    Public Function GetBaseName(ByVal inFileName As String) As String
        Try
            ' Only the last dot starts the extension, so "Out\Alpha.v2.ini" gives "Alpha.v2".
            GetBaseName = System.IO.Path.GetFileNameWithoutExtension(inFileName)
        Catch ex As Exception
            GetBaseName = ""
        End Try
    End Function

    Public Function GetExtension(ByVal inFileName As String) As String
        Try
            ' The result keeps its leading dot, as in ".ini", and is "" for a name with no
            ' extension.
            GetExtension = System.IO.Path.GetExtension(inFileName)
        Catch ex As Exception
            GetExtension = ""
        End Try
    End Function

    ''' <summary>
    ''' Creates each missing level of inPath in turn, splitting on backslashes. For
    ''' "D:\Out\Beta\Logs" the first piece "D:" is taken as is, and the loop builds "D:\Out",
    ''' "D:\Out\Beta" and "D:\Out\Beta\Logs", creating whichever is missing. CreateDirectory errors
    ''' are not caught, and the result is a final Exists check on inPath.
    ''' </summary>
    Public Function CreatePath(ByVal inPath As String) As Boolean
        If (System.IO.Directory.Exists(inPath)) Then
            Return True
        End If

        Dim strArr() As String = Split(inPath, "\")
        Dim i As Integer
        Dim LowBound As Integer
        Dim UpBound As Integer
        Dim outPath As String

        LowBound = LBound(strArr) + 1
        UpBound = UBound(strArr)
        outPath = strArr(LowBound - 1)
        For i = LowBound To UpBound
            outPath = outPath & "\" & strArr(i)
            If (Not System.IO.Directory.Exists(outPath)) Then
                System.IO.Directory.CreateDirectory(outPath)
            End If
        Next
        CreatePath = System.IO.Directory.Exists(inPath)
    End Function

    ''' <summary>
    ''' SetAttr replaces the whole attribute set: vbReadOnly leaves only read-only, and vbNormal
    ''' clears every attribute, including hidden and system. A missing file is ignored and errors
    ''' are swallowed.
    ''' </summary>
    Public Sub SetFileReadOnly(ByVal iFile As String, Optional ByVal AsReadOnly As Boolean = True)
        Try
            If (System.IO.File.Exists(iFile)) Then
                If (AsReadOnly) Then
                    SetAttr(iFile, vbReadOnly)
                Else
                    SetAttr(iFile, vbNormal)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Unlike SetFileReadOnly, this toggles only the read-only bit and keeps the other attributes.
    ''' With no error handling, a missing folder or denied access throws to the caller.
    ''' </summary>
    Public Sub SetFolderReadOnly(ByVal Foldername As String, Optional ByVal AsReadOnly As Boolean = True)
        Dim dirInfo As New System.IO.DirectoryInfo(Foldername)
        If (AsReadOnly) Then
            dirInfo.Attributes = dirInfo.Attributes Or IO.FileAttributes.ReadOnly
        Else
            dirInfo.Attributes = dirInfo.Attributes And Not IO.FileAttributes.ReadOnly
        End If
    End Sub

    Public Function IsFolderReadOnly(ByVal Foldername As String) As Boolean
        Dim dirInfo As New System.IO.DirectoryInfo(Foldername)
        ' Masks out the read-only bit, and any nonzero result means the bit is set.
        Return (dirInfo.Attributes And IO.FileAttributes.ReadOnly) > 0
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' No resources are held, so Dispose only records that it ran, and repeated calls change
        ' nothing.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
