' Stand-in for kernel32.dll, which does not exist under Mono: GetPrivateProfileString and
' WritePrivateProfileString (INI files, with Windows' rules) and AllocConsole/GetConsoleWindow
' (the process's own console serves here). Compiled into the program in place of the Declares.
Imports System.IO
Imports System.Text

''' <summary>
''' Rewrites the whole INI file under one lock for each write. Unlike Windows, a Nothing key or
''' value is written as empty text instead of deleting the section or key. AllocConsole only sets a
''' flag, so GetConsoleWindow gives a dummy handle 1 after it and zero before it, even when a
''' console exists.
''' </summary>
Module Kernel32StandIn
    Private ReadOnly iniLock As New Object
    Private consoleAllocated As Boolean
    Private ReadOnly iniEncoding As New UTF8Encoding(False)

    Function AllocConsole() As Boolean
        consoleAllocated = True
        Return True
    End Function

    Function GetConsoleWindow() As IntPtr
        Return If(consoleAllocated, New IntPtr(1), IntPtr.Zero)
    End Function

    ''' <summary>
    ''' Index of the key's line in its section, or -1. sectionEnd is the line after the section's
    ''' last entry, -1 when the section is missing.
    ''' </summary>
    Private Function FindKey(lines As List(Of String), section As String, key As String, ByRef sectionEnd As Integer) As Integer
        Dim inSection As Boolean = False
        Dim found As Integer = -1
        sectionEnd = -1
        For i As Integer = 0 To lines.Count - 1
            Dim line As String = lines(i).Trim()
            If line.StartsWith("[") AndAlso line.Contains("]") Then
                If inSection Then Exit For
                inSection = String.Equals(line.Substring(1, line.IndexOf("]") - 1).Trim(), section, StringComparison.OrdinalIgnoreCase)
                If inSection Then sectionEnd = i + 1
            ElseIf inSection AndAlso line <> "" Then
                sectionEnd = i + 1
                Dim eq As Integer = line.IndexOf("="c)
                If found = -1 AndAlso eq > 0 AndAlso Not line.StartsWith(";") AndAlso
                   String.Equals(line.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    found = i
                End If
            End If
        Next
        Return found
    End Function

    Private Function ReadLines(file As String) As List(Of String)
        If Not IO.File.Exists(file) Then Return New List(Of String)
        Return New List(Of String)(IO.File.ReadAllLines(file, iniEncoding))
    End Function

    Function GetPrivateProfileString(section As String, key As String, defaultValue As String, ByRef returned As String, size As Integer, file As String) As Integer
        Dim value As String = If(defaultValue, "")
        SyncLock iniLock
            Dim lines As List(Of String) = ReadLines(file)
            Dim sectionEnd As Integer
            Dim index As Integer = FindKey(lines, section, key, sectionEnd)
            If index >= 0 Then
                Dim line As String = lines(index)
                value = line.Substring(line.IndexOf("="c) + 1).Trim()
            End If
        End SyncLock
        If value.Length > size - 1 Then value = value.Substring(0, size - 1)
        returned = value
        Return value.Length
    End Function

    Function WritePrivateProfileString(section As String, key As String, value As String, file As String) As Integer
        SyncLock iniLock
            Dim lines As List(Of String) = ReadLines(file)
            Dim sectionEnd As Integer
            Dim index As Integer = FindKey(lines, section, key, sectionEnd)
            Dim entry As String = key & "=" & value
            If index >= 0 Then
                lines(index) = entry
            ElseIf sectionEnd >= 0 Then
                lines.Insert(sectionEnd, entry)
            Else
                lines.Add("[" & section & "]")
                lines.Add(entry)
            End If
            IO.File.WriteAllLines(file, lines, iniEncoding)
        End SyncLock
        Return 1
    End Function
End Module
