' Gives a list control the Explorer visual style and turns on double buffering through uxtheme and
' user32 calls, only on OS major version 6 or later, and ignores any failure.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Devices

Public Class ListViewTheme
    Public Const LVM_SETEXTENDEDLISTVIEWSTYLE As Integer = &H1000 + 54

    Public Const TVS_EX_DOUBLEBUFFER As Integer = &H10000


    Public Declare Unicode Function SetWindowTheme Lib "uxtheme" (ByVal hWnd As IntPtr, ByVal textSubAppName As String, ByVal textSubIdList As String) As Integer
    Public Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr


    ''' <summary>
    ''' listctrl is late bound, so any object exposing Handle works; an object without one throws,
    ''' and the error is swallowed.
    ''' </summary>
    Public Shared Sub SetTheme(ByVal listctrl As Object)
        Try
            ' Val reads the major version and stops at the second dot, so "10.0.19045.0" gives 10.
            If Val(My.Computer.Info.OSVersion) >= 6 Then
                SetWindowTheme(listctrl.Handle, "explorer", Nothing)
                SendMessage(listctrl.Handle, LVM_SETEXTENDEDLISTVIEWSTYLE, TVS_EX_DOUBLEBUFFER, TVS_EX_DOUBLEBUFFER)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
