Imports System.Security.Claims
Imports System.Security.Principal

''' <summary>
''' Tells whether the process runs with administrator rights, or could be elevated to them. A
''' Module, so callers may name it or not.
''' </summary>
Module clsAdminCheck
    Private Const ADMINISTRATORS_SID As String = "S-1-5-32-544"

    ''' <summary>
    ''' True when the current identity is in the Administrator role. False when it cannot be read.
    ''' </summary>
    Public Function IsRunningAsAdmin() As Boolean
        Try
            Return New WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True for an administrator whose process holds the limited token that UAC gives: there the
    ''' Administrators group is present for deny only, so the process could be elevated.
    ''' </summary>
    Public Function CanElevateToAdmin() As Boolean
        Try
            If IsRunningAsAdmin() Then Return False
            Return WindowsIdentity.GetCurrent().Claims.Any(Function(c) c.Type = ClaimTypes.DenyOnlySid AndAlso c.Value = ADMINISTRATORS_SID)
        Catch
            Return False
        End Try
    End Function
End Module
