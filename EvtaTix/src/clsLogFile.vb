''' <summary>
''' Writes a plain-text log made of a header block, free lines, error blocks and a footer, and keeps
''' a stack of routine names that error blocks print. A caller opens with OpenFile_ForWrite, writes
''' WriteHeader and then lines, and finishes with CloseFile_ForWrite. All writing goes through the
''' single writer tsOut; WriteLine checks for it first, and the other write methods return False
''' from their Try block when no file is open. CallStackPush and CallStackPop bracket a routine and
''' log its start and end while verbose mode is on, and WriteError prints the stack oldest first. A
''' reader stream can be opened instead, and it shares the same open flag and file name.
''' </summary>
Public Class clsLogFile
    Implements IDisposable

    Private tsOut As System.IO.StreamWriter
    Private tsIn As System.IO.StreamReader
    ''' <summary>
    ''' One flag serves both streams: each open method sets it and either close method clears it, so
    ''' closing one kind of session also marks the other as closed.
    ''' </summary>
    Private tsIsOpen As Boolean
    Private mvarFileName As String
    ''' <summary>
    ''' Routine names in push order. The VB Collection is 1-based, so the newest name sits at index
    ''' Count.
    ''' </summary>
    Private myCallStack As Collection
    Private verboseMode As Boolean


#Region "Start of Base Class Functions"


    Public Sub New()
        tsIn = Nothing
        tsOut = Nothing
        tsIsOpen = False
        mvarFileName = ""
        myCallStack = New Collection
        ' Verbose mode is on by default, so every push and pop writes a start or end line until
        ' IsVerbose is set to False.
        verboseMode = True
    End Sub

    Public Property IsVerbose() As Boolean
        Get
            Return verboseMode
        End Get
        Set(ByVal value As Boolean)
            verboseMode = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the footer and closes the writer only when the open flag is set. It returns True
    ''' whenever no exception occurs, even if nothing was open, and the Finally block clears the
    ''' flag and the writer in every case.
    ''' </summary>
    Friend Function CloseFile_ForWrite() As Boolean
        CloseFile_ForWrite = False
        Try
            If tsIsOpen = True Then
                tsOut.WriteLine("")
                tsOut.WriteLine("")
                tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
                tsOut.WriteLine("End of log file for: " & My.Application.Info.Title & ", Version: " & My.Application.Info.Version.ToString)
                tsOut.WriteLine("" & vbTab & "Date: " & Now.ToLongDateString())
                tsOut.WriteLine("" & vbTab & "Time: " & Now.ToLongTimeString)
                tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
                tsOut.WriteLine("")
                tsOut.Close()
            End If
            ' Cleared even when nothing was open, so the stored name and IsOpen both read as
            ' closed afterwards.
            mvarFileName = ""
            CloseFile_ForWrite = True
        Catch ex As Exception

        Finally
            tsIsOpen = False
            tsOut = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Closes the reader only when the shared flag is set, returns True unless closing throws, and
    ''' always clears the flag and the reader in Finally.
    ''' </summary>
    Friend Function CloseFile_ForRead() As Boolean
        CloseFile_ForRead = False
        Try
            If tsIsOpen Then
                tsIn.Close()
            End If
            mvarFileName = ""
            CloseFile_ForRead = True
        Catch ex As Exception

        Finally
            tsIsOpen = False
            tsIn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' With no name given, builds a time-stamped name in the TEMP folder. Any failure returns False
    ''' and leaves tsOut as Nothing, with the flag unchanged.
    ''' </summary>
    Friend Function OpenFile_ForWrite(Optional ByVal fileName As String = "") As Boolean
        Dim strDate As String
        Dim strTime As String
        Dim theDate() As String

        OpenFile_ForWrite = False

        Try
            If Len(fileName) = 0 Then
                ' The date is written as month/day/year whatever the culture. Month 3 and day 7 are
                ' padded to 03 and 07, giving year-03-07, so the names sort by date.
                theDate = Split(Now.ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture), "/")
                If Len(theDate(0)) = 1 Then theDate(0) = "0" & theDate(0)
                If Len(theDate(1)) = 1 Then theDate(1) = "0" & theDate(1)
                strDate = theDate(2) & "-" & theDate(0) & "-" & theDate(1)
                ' Colons cannot appear in Windows file names, so a long time such as 9:05:31 AM
                ' becomes 9^05^31 AM in the name.
                strTime = Replace(Now.ToLongTimeString, ":", "^")

                ' The result has the form TEMP\Title_yyyy-MM-dd_time.log, with TEMP taken from the
                ' environment variable and Title from the application info.
                mvarFileName = Environment.GetEnvironmentVariable("TEMP") & "\" & My.Application.Info.Title & "_" & strDate & "_" & strTime & ".log"
            Else
                mvarFileName = fileName
            End If

            ' Any earlier file with this name is removed first, so the new log starts empty.
            If System.IO.File.Exists(mvarFileName) Then System.IO.File.Delete(mvarFileName)

            tsOut = New System.IO.StreamWriter(mvarFileName)
            tsIsOpen = True
            OpenFile_ForWrite = True

        Catch ex As Exception
            tsOut = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The default read name is TEMP\Title.log, with no date or time in it, so it never matches a
    ''' name that OpenFile_ForWrite builds by default; pass a file name to read a written log. A
    ''' missing file returns False without raising an error.
    ''' </summary>
    Friend Function OpenFile_ForRead(Optional ByVal fileName As String = "") As Boolean
        OpenFile_ForRead = False

        Try
            If Len(fileName) = 0 Then
                mvarFileName = Environment.GetEnvironmentVariable("TEMP") & "\" & My.Application.Info.Title & ".log"
            Else
                mvarFileName = fileName
            End If


            If System.IO.File.Exists(mvarFileName) = True Then
                tsIn = New System.IO.StreamReader(mvarFileName)
                tsIsOpen = True
                OpenFile_ForRead = True
            Else
                tsIn = Nothing
            End If
        Catch ex As Exception
            tsIn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Call right after OpenFile_ForWrite. Any failure, including having no open writer, returns
    ''' False, and lines already written before the failure stay in the file.
    ''' </summary>
    Public Function WriteHeader() As Boolean
        WriteHeader = False

        Try
            tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
            tsOut.WriteLine("Log file for: " & My.Application.Info.Title & ", Version: " & My.Application.Info.Version.ToString)
            tsOut.WriteLine("" & vbTab & "Name: " & mvarFileName)
            tsOut.WriteLine("" & vbTab & "Date: " & Now.ToLongDateString())
            tsOut.WriteLine("" & vbTab & "Time: " & Now.ToLongTimeString)
            tsOut.WriteLine("" & vbTab & "User: " & Environment.UserName)
            tsOut.WriteLine("" & vbTab & "Computer: " & My.Computer.Name)
            tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
            tsOut.WriteLine("")
            tsOut.WriteLine("")
            tsOut.WriteLine("''''''''''''''''''''''''''''''''''''''''''''''''''''''''")
            tsOut.WriteLine("'''''''''''''''''' System Information ''''''''''''''''''")
            tsOut.WriteLine("''''''''''''''''''''''''''''''''''''''''''''''''''''''''")
            tsOut.WriteLine("Operating System: " & My.Computer.Info.OSFullName)
            ' Both memory values are written as raw byte counts, exactly as My.Computer.Info
            ' returns them.
            tsOut.WriteLine("Physical Memory: " & My.Computer.Info.TotalPhysicalMemory.ToString)
            tsOut.WriteLine("Available Memory: " & My.Computer.Info.AvailablePhysicalMemory.ToString)
            tsOut.WriteLine("Number of Processors = " & Environment.GetEnvironmentVariable("NUMBER_OF_PROCESSORS"))
            tsOut.WriteLine("Temp Folder = " & Environment.GetEnvironmentVariable("TEMP"))
            tsOut.WriteLine("All Users Profile = " & Environment.GetEnvironmentVariable("ALLUSERSPROFILE"))
            tsOut.WriteLine("Application Data = " & Environment.GetEnvironmentVariable("APPDATA"))
            tsOut.WriteLine("Local Application Data = " & Environment.GetEnvironmentVariable("LOCALAPPDATA"))
            tsOut.WriteLine("''''''''''''''''''''''''''''''''''''''''''''''''''''''''")
            tsOut.WriteLine("")
            tsOut.WriteLine("")

            WriteHeader = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Only writes a separator that records the file name; the log keeps writing to the same file.
    ''' </summary>
    Public Function ChangeFile(ByVal FileName As String) As Boolean
        ChangeFile = False
        Try
            tsOut.WriteLine("-----------------------------------------------------------------------------------")
            tsOut.WriteLine("")
            tsOut.WriteLine("Opening File: " & FileName)
            tsOut.WriteLine("")

            ChangeFile = True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The only write method that checks for a writer first, so push and pop calls made before a
    ''' file is open write nothing and raise no error.
    ''' </summary>
    Public Function WriteLine(ByVal strLine As String) As Boolean
        WriteLine = False
        If tsOut IsNot Nothing Then
            Try
                tsOut.WriteLine(strLine)

                WriteLine = True
            Catch ex As Exception

            End Try
        End If
    End Function

    Public Function WriteError(ByVal exMessage As String, Optional ByVal ClassName As String = "", Optional ByVal SubFuncName As String = "") As Boolean
        WriteError = False

        Try
            Dim strTemp As String

            tsOut.WriteLine("")
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("                          ERROR")
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("")
            tsOut.WriteLine("Exception: " & exMessage)
            tsOut.WriteLine("Call Stack:")

            ' Collection enumeration starts at index 1, so the outermost routine prints first and
            ' the current routine prints last.
            For Each strTemp In myCallStack
                tsOut.WriteLine(vbTab & strTemp)
            Next
            tsOut.WriteLine("")
            tsOut.WriteLine("")
            tsOut.WriteLine(Now.ToLongTimeString)
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("")

            WriteError = True
        Catch ex As Exception

        End Try
    End Function

    Public Sub CallStackPush(ByVal strName As String)
        ' Adding at the end keeps the newest name at index Count, which is where Pop and Peek
        ' read.
        myCallStack.Add(strName)
        If verboseMode Then
            WriteLine("")
            WriteLine("Routine Start ->> " & strName)
        End If
    End Sub

    ''' <summary>
    ''' Removes and returns the last pushed name. On an empty stack, Item(0) throws, so each pop
    ''' must follow a matching push.
    ''' </summary>
    Public Function CallStackPop() As String
        CallStackPop = ""
        Dim myVal As String = myCallStack.Item(myCallStack.Count)
        ' Example: with A and then B pushed, Count is 2, so B is returned and A remains.
        myCallStack.Remove(myCallStack.Count)
        If verboseMode Then
            WriteLine("Routine End ->> " & myVal)
            WriteLine("")
        End If

        Return myVal
    End Function

    ''' <summary>
    ''' Returns the newest name without removing it, and follows the same empty-stack rule as
    ''' CallStackPop.
    ''' </summary>
    Public Function CallStackPeek() As String
        CallStackPeek = ""

        Return myCallStack.Item(myCallStack.Count)
    End Function

    Public Function CallStackCount() As Integer
        CallStackCount = myCallStack.Count
    End Function

    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return tsIsOpen
        End Get
    End Property
#End Region

#Region "IDisposable Support"
    ' To detect redundant calls
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)

        ' The streams are closed here, so buffered output reaches the file, but no footer is
        ' written. Call the matching CloseFile method first for the footer.
        If Not Me.disposedValue Then
            If tsOut IsNot Nothing Then tsOut.Close()
            If tsIn IsNot Nothing Then tsIn.Close()
            tsIn = Nothing
            tsOut = Nothing
        End If
        ' Set after the first call, so any later Dispose call does nothing.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
