' Switches a window's title bar between dark and light rendering through the desktop window
' manager. UseImmersiveDarkMode reads the OS build number from the registry and picks the
' attribute ID that build accepts. It reports success only when the native call returns zero.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices


Public Class DarkModeHelper
    Const DWMWA_USE_IMMERSIVE_DARK_MODE_BEFORE_20H1 As Integer = 19
    Const DWMWA_USE_IMMERSIVE_DARK_MODE As Integer = 20

    <DllImport("dwmapi.dll")>
    Private Shared Function DwmSetWindowAttribute(hwnd As IntPtr, attr As Integer, ByRef attrValue As Integer, attrSize As Integer) As Integer
    End Function

    Public Shared Function UseImmersiveDarkMode(handle As IntPtr, enabled As Boolean) As Boolean
        Dim buildNumber As Integer = GetWindowsBuildNumber()
        If buildNumber >= 17763 Then
            Dim attribute As Integer = DWMWA_USE_IMMERSIVE_DARK_MODE_BEFORE_20H1
            ' Build 19045, for example, passes both checks and uses attribute 20, while build
            ' 18362 uses 19; anything below 17763, including -1, returns False without a native
            ' call.
            If buildNumber >= 18985 Then
                attribute = DWMWA_USE_IMMERSIVE_DARK_MODE
            End If

            Dim useImmersiveDarkModeValue As Integer = If(enabled, 1, 0)
            If DwmSetWindowAttribute(handle, attribute, useImmersiveDarkModeValue, Len(useImmersiveDarkModeValue)) = 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Shared Function GetWindowsBuildNumber() As Integer
        Try
            Using key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
                If key IsNot Nothing Then
                    Return Convert.ToInt32(key.GetValue("CurrentBuild").ToString())
                End If
            End Using
        Catch ex As Exception
        End Try
        ' A missing key, a missing value or non-numeric text all end here as -1.
        Return -1
    End Function
End Class
