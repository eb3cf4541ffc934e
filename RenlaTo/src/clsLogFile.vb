' Writes a plain-text diagnostic log and keeps a stack of routine names for error reports. A
' caller opens the file with OpenFile_ForWrite, may add the banner with WriteHeader, then writes
' lines and errors, and ends with CloseFile_ForWrite, which adds a footer before closing.
' CallStackPush and CallStackPop bracket each routine, and the names held in between are printed
' by WriteError; in verbose mode each push and pop also writes a start or end marker. One open
' flag and one file name serve both the read and write paths, so only one file should be open at a
' time and the close call must match the open call. The Boolean methods catch their own exceptions
' and report failure by returning False.
Imports System.IO

Public Class clsLogFile
    Implements IDisposable
    ''' <summary>
    ''' Output stream, set only by OpenFile_ForWrite; the write methods other than WriteLine assume
    ''' it is set and fall into their Catch when it is Nothing.
    ''' </summary>
    Private tsOut As StreamWriter = Nothing
    Private tsIn As StreamReader = Nothing
    ''' <summary>
    ''' True after a successful open in either direction; both close methods clear it in their
    ''' Finally blocks, and IsOpen reports it.
    ''' </summary>
    Private tsIsOpen As Boolean = False
    ''' <summary>
    ''' Path of the current file: set by the open methods, written into the header, cleared on a
    ''' successful close.
    ''' </summary>
    Private mvarFileName As String = ""
    ''' <summary>
    ''' Collection used as a stack; it is 1-based, so the newest name sits at index Count.
    ''' </summary>
    Private myCallStack As New Collection
    ''' <summary>
    ''' On by default, so push and pop write markers until IsVerbose is set to False.
    ''' </summary>
    Private verboseMode As Boolean = True

    'To detect redundant calls
    Private disposedValue As Boolean = False

    Public Property IsVerbose() As Boolean
        Get
            Return verboseMode
        End Get
        Set(ByVal value As Boolean)
            verboseMode = value
        End Set
    End Property

#Region " File open/close "


    ''' <summary>
    ''' Writes a footer and closes the writer only when the open flag is set; returns True whenever
    ''' no exception occurred, including when nothing was open.
    ''' </summary>
    Friend Function CloseFile_ForWrite() As Boolean
        CloseFile_ForWrite = False

        Try
            If tsIsOpen = True Then
                tsOut.WriteLine("")
                tsOut.WriteLine("")
                tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
                tsOut.WriteLine("End of log file for: " & My.Application.Info.Title & ", Version: " & My.Application.Info.Version.ToString)
                tsOut.WriteLine(vbTab & "Date: " & Now.ToLongDateString)
                tsOut.WriteLine(vbTab & "Time: " & Now.ToLongTimeString)
                tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
                tsOut.WriteLine("")
                tsOut.Close()
            End If

            mvarFileName = ""
            CloseFile_ForWrite = True

        Catch ex As Exception
            'error closing file
        Finally
            ' The Finally resets the state even after an error, so a later open starts fresh.
            tsIsOpen = False
            tsOut = Nothing
        End Try


    End Function
    ''' <summary>
    ''' Closes the reader if the shared open flag is set; like the write close, it always clears the
    ''' flag and drops the reader.
    ''' </summary>
    Friend Function CloseFile_ForRead() As Boolean
        CloseFile_ForRead = False

        Try
            If tsIsOpen = True Then
                tsIn.Close()
            End If
            mvarFileName = ""
            CloseFile_ForRead = True
        Catch ex As Exception
            'error closings files
        Finally
            tsIsOpen = False
            tsIn = Nothing
        End Try


    End Function
    ''' <summary>
    ''' With no name, builds a time-stamped name in the TEMP folder; otherwise uses the given name
    ''' as is. Any existing file is deleted first, so each open starts an empty log. On failure it
    ''' returns False, leaves no writer and does not set the open flag.
    ''' </summary>
    Friend Function OpenFile_ForWrite(Optional fileName As String = "") As Boolean
        OpenFile_ForWrite = False
        Try
            If Len(fileName) = 0 Then
                'Get the directory for temp files to open log file
                Dim strDate As String
                Dim strTime As String
                ' The date is written as month/day/year whatever the culture. A date with month 3
                ' and day 7 becomes yyyy-03-07.
                Dim theDate() As String = Split(Now.ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture), "/")
                ' Two-digit month and day give a year-month-day stamp that sorts by date.
                If Len(theDate(0)) = 1 Then theDate(0) = "0" & theDate(0)
                If Len(theDate(1)) = 1 Then theDate(1) = "0" & theDate(1)
                strDate = theDate(2) & "-" & theDate(0) & "-" & theDate(1)
                ' Windows does not allow colons in file names, so they become ^: a time such as
                ' 14:05:09 gives the application title followed by _yyyy-03-07_14^05^09.log.
                strTime = Replace(Now.ToLongTimeString, ":", "^")
                mvarFileName = Environment.GetEnvironmentVariable("TEMP") & "\" & My.Application.Info.Title & "_" & strDate & "_" & strTime & ".log"
            Else
                mvarFileName = fileName
            End If

            If File.Exists(mvarFileName) Then File.Delete(mvarFileName)
            tsOut = New StreamWriter(mvarFileName)
            tsIsOpen = True
            OpenFile_ForWrite = True
        Catch ex As Exception
            tsOut = Nothing
        End Try

    End Function
    ''' <summary>
    ''' By default uses the application title plus .log in TEMP, without the date and time parts
    ''' that OpenFile_ForWrite adds. A missing file returns False and leaves the open flag as it
    ''' was.
    ''' </summary>
    Friend Function OpenFile_ForRead(Optional fileName As String = "") As Boolean
        OpenFile_ForRead = False
        Try
            If Len(fileName) = 0 Then
                mvarFileName = Environment.GetEnvironmentVariable("TEMP") & "\" & My.Application.Info.Title & ".log"
            Else
                mvarFileName = fileName
            End If

            If File.Exists(mvarFileName) Then
                tsIn = New StreamReader(mvarFileName)
                tsIsOpen = True
                OpenFile_ForRead = True
            Else
                tsIn = Nothing
            End If
        Catch ex As Exception
            tsIn = Nothing
        End Try

    End Function
#End Region

#Region " Writting to log file "

    ''' <summary>
    ''' Writes the opening banner and a system information block, and needs OpenFile_ForWrite first.
    ''' An unset environment variable prints as its label followed by nothing.
    ''' </summary>
    Public Function WriteHeader() As Boolean
        WriteHeader = False
        Try
            tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
            tsOut.WriteLine("Log file for: " & My.Application.Info.Title & ", Version: " & My.Application.Info.Version.ToString)
            tsOut.WriteLine(vbTab & "Name: " & mvarFileName)
            tsOut.WriteLine(vbTab & "Date: " & Now.ToLongDateString)
            tsOut.WriteLine(vbTab & "Time: " & Now.ToLongTimeString)
            tsOut.WriteLine(vbTab & "User: " & Environment.UserName)
            tsOut.WriteLine(vbTab & "Computer: " & My.Computer.Name)
            tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
            tsOut.WriteLine("")
            tsOut.WriteLine("")
            tsOut.WriteLine("''''''''''''''''''''''''''''''''''''''''''''''''''''''''")
            tsOut.WriteLine("'''''''''''''''''' System Information ''''''''''''''''''")
            tsOut.WriteLine("''''''''''''''''''''''''''''''''''''''''''''''''''''''''")
            tsOut.WriteLine("Operating System: " & My.Computer.Info.OSFullName)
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
            'Error writing header in log file
        End Try


    End Function
    ''' <summary>
    ''' Only writes a separator and the given name into the current log; it does not open, close or
    ''' switch any file.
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
    ''' The only write method that checks for a missing writer first, so the call-stack markers
    ''' return False quietly before a file is opened.
    ''' </summary>
    Public Function WriteLine(ByVal strLine As String) As Boolean

        WriteLine = False
        If Not tsOut Is Nothing Then
            Try
                tsOut.WriteLine(strLine)
                WriteLine = True
            Catch ex As Exception
                'error writing to log file
            End Try
        End If

    End Function
    Public Function WriteError(ByVal exMessage As String, Optional ClassName As String = "", Optional SubFuncName As String = "") As Boolean
        Dim Item As String

        WriteError = False

        Try
            tsOut.WriteLine("")
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("                          ERROR")
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("")
            tsOut.WriteLine("Exception: " & exMessage)
            tsOut.WriteLine("Call Stack:")
            ' A Collection enumerates in the order items were added, so the outermost routine
            ' prints first: after pushes of Main then Load, Main is listed above Load.
            For Each Item In myCallStack
                tsOut.WriteLine(vbTab & Item)
            Next
            tsOut.WriteLine("")
            tsOut.WriteLine("")
            tsOut.WriteLine(Now.ToLongTimeString)
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("")
            WriteError = True
        Catch ex As Exception
            'Error writing error to log file
        End Try

    End Function
#End Region

#Region " Call Stack "
    ''' <summary>
    ''' Adds the name as the newest entry; each push needs a matching CallStackPop, or the name
    ''' stays in later error reports.
    ''' </summary>
    Public Sub CallStackPush(ByVal strName As String)

        myCallStack.Add(strName)
        If verboseMode Then
            WriteLine("")
            WriteLine("Routine Start ->> " & strName)
        End If
    End Sub

    Public Function CallStackPop() As String
        Dim strRet As String
        ' On an empty stack Count is 0, the index is out of range and the call throws, so pop only
        ' after a push.
        strRet = myCallStack(myCallStack.Count)
        myCallStack.Remove(myCallStack.Count)
        If verboseMode Then
            WriteLine("Routine End ->> " & strRet)
            WriteLine("")
        End If
        CallStackPop = strRet

    End Function
    ''' <summary>
    ''' Returns the newest name without removing it; the same empty-stack rule as CallStackPop
    ''' applies.
    ''' </summary>
    Public Function CallStackPeek() As String

        CallStackPeek = myCallStack(myCallStack.Count)

    End Function
    Public Function CallStackCount() As Integer

        CallStackCount = myCallStack.Count

    End Function
#End Region

#Region " Properites to get "
    Public ReadOnly Property IsOpen As Boolean
        Get
            Return tsIsOpen
        End Get
    End Property
#End Region

#Region " IDisposable Support "

    ''' <summary>
    ''' Closes the streams, so buffered output reaches the file, but does not write the footer.
    ''' Call CloseFile_ForWrite first for the footer.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeat calls do nothing; disposing does not clear the open flag or the
        ' file name.
        If Not Me.disposedValue Then
            If tsOut IsNot Nothing Then tsOut.Close()
            If tsIn IsNot Nothing Then tsIn.Close()
            tsIn = Nothing
            tsOut = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() _
        Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
