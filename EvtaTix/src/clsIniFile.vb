Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text
''' <summary>
''' Reads and writes key values in INI files through the Win32 profile APIs. iniFile should be a
''' full path; a bare file name is looked up in the Windows folder.
''' </summary>
Public Class clsIniFile
    Implements IDisposable

    ' points to kernel32.dll dynamic link library
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32.dll" _
    Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String,
    ByVal lpKeyName As String, ByVal lpDefault As String,
    ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer,
    ByVal lpFileName As String) As Integer

    ' points to kernel32.dll dynamic link library
    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32.dll" _
    Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String,
    ByVal lpKeyName As String, ByVal lpString As String,
    ByVal lpFileName As String) As Integer


    ' Used to retrieve a string from a .ini file
    Public Function GetINIString(ByVal iniFile As String, ByVal SectionName As String,
                                 ByVal keyName As String, ByVal defalutValue As String) As String
        ' The stringbuilder provides space in which to store data returned. Size of string space is specified as 500 char s
        Dim sb As New StringBuilder(500)

        ' Ansi marshalling converts text through the system code page, so characters outside it
        ' are not kept. Values longer than 499 characters are cut off, and a missing section or
        ' key gives defalutValue.
        GetPrivateProfileString(SectionName, keyName, defalutValue, sb, sb.Capacity, iniFile)

        ' Return the String representation of the stringBuilder
        Return sb.ToString()
    End Function

    ' Used to write a string to the .ini file
    Public Function SetINIString(ByVal iniFile As String, ByVal SectionName As String,
                                 ByVal keyName As String, ByVal keyValue As String) As Boolean
        Try
            ' A keyValue of Nothing deletes the key, and a keyName of Nothing deletes the whole
            ' section. The API returns zero when nothing was written.
            Return WritePrivateProfileString(SectionName, keyName, keyValue, iniFile) <> 0

        Catch ex As Exception
            Return False
        End Try
    End Function


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls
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
    End Sub
#End Region


End Class
