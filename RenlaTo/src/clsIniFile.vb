''' <summary>
''' Reads and writes single INI values through the Windows profile-string API. The file path is
''' passed on every call, so the class holds no file state. The ANSI variants are bound, so text is
''' converted to the system code page.
''' </summary>
Public Class clsIniFile
    Implements IDisposable

    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Public Function GetINIString(ByVal iniFile As String, ByVal SectionName As String, ByVal keyName As String, ByVal defalutValue As String) As String
        ' The 500-character buffer means a longer value comes back cut short. A missing key,
        ' section or file returns defalutValue.
        Dim retVal As New System.Text.StringBuilder(500)
        GetPrivateProfileString(SectionName, keyName, defalutValue, retVal, retVal.Capacity, iniFile)
        GetINIString = retVal.ToString
    End Function

    Public Function SetINIString(ByVal iniFile As String, ByVal SectionName As String, ByVal keyName As String, ByVal keyValue As String) As Boolean
        Try
            ' A Nothing keyValue removes the key, and a Nothing keyName removes the whole section.
            ' The API returns zero when nothing was written.
            SetINIString = (WritePrivateProfileString(SectionName, keyName, keyValue, iniFile) <> 0)
        Catch ex As Exception
            SetINIString = False
        End Try
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region


End Class
