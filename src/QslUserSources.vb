' Builds in-memory lookups of callsigns from three online QSL user lists and reports which lists
' contain a given callsign. LoadAsync runs the three loaders concurrently. Each loader refreshes
' its cached copy from the web when the copy is missing or stale, parses it into its own
' collection, and then sets its loaded flag. GetUserSourcesShort only reads those collections, so
' it reflects whatever has loaded; a source that has not loaded, or whose loader failed,
' contributes nothing. Callsigns are upper-cased and compared case-insensitively.
Imports System.IO
Imports System.IO.Compression
Imports System.Net.Http
Imports Newtonsoft.Json

Public Class QslUserSources
    ''' <summary>
    ''' The value is embedded in the Club Log cache filename, so changing it makes the next load
    ''' miss the old cache and download afresh.
    ''' </summary>
    Private Const ImporterVersion As String = "v2"

    Private ReadOnly lotwUsers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly eqslUsers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' A key's presence means the callsign is on the Club Log list; its value is that entry's oqrs
    ''' flag, which adds the "(OQRS)" suffix.
    ''' </summary>
    Private ReadOnly clublogUsers As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Each flag becomes True only after its loader has fully parsed its list, and stays False if
    ''' that loader threw.
    ''' </summary>
    Private _isLotwLoaded As Boolean
    Private _isEqslLoaded As Boolean
    Private _isClublogLoaded As Boolean

    Private ReadOnly cacheFolder As String
    Private ReadOnly lotwCacheFile As String
    Private ReadOnly eqslCacheFile As String
    Private ReadOnly clublogCacheFile As String

    Private Shared ReadOnly lotwUrl As String = "https://lotw.arrl.org/lotw-user-activity.csv"
    Private Shared ReadOnly eqslUrl As String = "https://www.eqsl.cc/qslcard/DownloadedFiles/AGMemberList.txt"
    Private Shared ReadOnly clublogUrl As String = "https://cdn.clublog.org/clublog-users.json.zip"

    Public ReadOnly Property IsLotwLoaded As Boolean
        Get
            Return _isLotwLoaded
        End Get
    End Property

    Public ReadOnly Property IsEqslLoaded As Boolean
        Get
            Return _isEqslLoaded
        End Get
    End Property

    Public ReadOnly Property IsClublogLoaded As Boolean
        Get
            Return _isClublogLoaded
        End Get
    End Property

    Public Sub New()
        ' The cache folder sits under the application base directory; CreateDirectory does nothing
        ' when the folder already exists.
        cacheFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cache-hash")
        Directory.CreateDirectory(cacheFolder)
        lotwCacheFile = Path.Combine(cacheFolder, "lotw-users.csv")
        eqslCacheFile = Path.Combine(cacheFolder, "eqsl-users.txt")
        clublogCacheFile = Path.Combine(cacheFolder, $"clublog-users.{ImporterVersion}.json")
    End Sub

    Private Function IsLotwUser(callsign As String) As Boolean
        Return lotwUsers.Contains(callsign)
    End Function

    Private Function IsEqslUser(callsign As String) As Boolean
        Return eqslUsers.Contains(callsign)
    End Function

    ''' <summary>
    ''' Returns no value for an unlisted callsign, so callers can tell "absent" apart from "listed
    ''' without OQRS".
    ''' </summary>
    Private Function GetClublogStatus(callsign As String) As Boolean?
        Dim flag As Boolean
        If clublogUsers.TryGetValue(callsign, flag) Then
            Return flag
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a label in the fixed order L, E, C; for example, a callsign on eQSL and on Club Log
    ''' with oqrs false gives "E | C", and a callsign on no list gives an empty string.
    ''' </summary>
    Public Function GetUserSourcesShort(callsign As String) As String
        Dim callsignUpper As String = callsign.ToUpperInvariant()
        Dim sources As New List(Of String)

        If IsLotwUser(callsignUpper) Then
            sources.Add("L")
        End If

        If IsEqslUser(callsignUpper) Then
            sources.Add("E")
        End If

        Dim clubLogStatus As Boolean? = GetClublogStatus(callsignUpper)
        If clubLogStatus.HasValue Then
            sources.Add(If(clubLogStatus.Value, "C (OQRS)", "C"))
        End If

        Return String.Join(" | ", sources)
    End Function

    Public Async Function LoadAsync() As Task
        ' The loaders write only to their own collections and flags, and each catches its own
        ' exceptions, so one failure does not fault the others or this task.
        Await Task.WhenAll(LoadLotwAsync(), LoadEqslAsync(), LoadClublogAsync())
    End Function

    Private Async Function LoadLotwAsync() As Task
        Try
            Dim content As String

            ' Downloads when the cache file is absent or older than 24 hours; a file written 30
            ' hours ago is refetched, one written 5 hours ago is read from disk.
            If Not File.Exists(lotwCacheFile) OrElse
               DateTime.UtcNow - File.GetLastWriteTimeUtc(lotwCacheFile) > TimeSpan.FromHours(24) Then
                Using client As New HttpClient()
                    content = Await client.GetStringAsync(lotwUrl)
                    File.WriteAllText(lotwCacheFile, content)
                End Using
            Else
                content = File.ReadAllText(lotwCacheFile)
            End If

            ' The set is cleared only after the content has been obtained, so a failed download
            ' leaves the earlier contents in place.
            lotwUsers.Clear()

            Using reader As New StringReader(content)
                Dim aLine As String
                Do
                    aLine = Await reader.ReadLineAsync()
                    If aLine Is Nothing Then Exit Do
                    If String.IsNullOrWhiteSpace(aLine) Then Continue Do

                    ' Only the first comma-separated field is kept as the callsign; any other
                    ' columns are ignored.
                    Dim parts = aLine.Split(","c)
                    If parts.Length > 0 Then
                        lotwUsers.Add(parts(0).Trim().ToUpperInvariant())
                    End If
                Loop
            End Using

            _isLotwLoaded = True
            helper.writeDebug($"lotw loaded: {lotwUsers.Count}", 1, False)
        Catch ex As Exception
            helper.writeDebug("LoadLotwAsync failed: " & ex.Message, 2, False)
        End Try
    End Function

    Private Async Function LoadEqslAsync() As Task
        Try
            Dim content As String
            ' Uses the same 24-hour rule as LoTW with the test inverted: a fresh cache is read,
            ' anything else is downloaded and saved.
            If File.Exists(eqslCacheFile) AndAlso
               DateTime.UtcNow - File.GetLastWriteTimeUtc(eqslCacheFile) <= TimeSpan.FromHours(24) Then
                content = File.ReadAllText(eqslCacheFile)
            Else
                Using client As New HttpClient()
                    content = Await client.GetStringAsync(eqslUrl)
                    File.WriteAllText(eqslCacheFile, content)
                End Using
            End If

            eqslUsers.Clear()
            Dim firstDataLine = True
            Using reader As New StringReader(content)
                Dim aLine As String
                Do
                    aLine = Await reader.ReadLineAsync()
                    If aLine Is Nothing Then Exit Do

                    ' The first line is dropped without inspection; each later non-blank line,
                    ' trimmed, is taken whole as one callsign.
                    If firstDataLine Then
                        firstDataLine = False
                        Continue Do
                    End If

                    If String.IsNullOrWhiteSpace(aLine) Then Continue Do

                    eqslUsers.Add(aLine.Trim().ToUpperInvariant())
                Loop
            End Using

            _isEqslLoaded = True
            helper.writeDebug($"eQSL loaded: {eqslUsers.Count}", 1, False)
        Catch ex As Exception
            helper.writeDebug("LoadEqslAsync failed: " & ex.Message, 2, False)
        End Try
    End Function

    Private Async Function LoadClublogAsync() As Task
        Try
            ' The Club Log list is refreshed only when its cache is missing or older than seven
            ' days.
            If Not File.Exists(clublogCacheFile) OrElse
               DateTime.UtcNow - File.GetLastWriteTimeUtc(clublogCacheFile) > TimeSpan.FromDays(7) Then
                Using client As New HttpClient()
                    Dim bytes = Await client.GetByteArrayAsync(clublogUrl)
                    Using mem As New MemoryStream(bytes)
                        Using zip As New ZipArchive(mem)
                            ' Only the archive's first entry is extracted, and FileMode.Create
                            ' overwrites any previous cache; parsing below always reads from this
                            ' file.
                            Using s As Stream = zip.Entries(0).Open(), f As New FileStream(clublogCacheFile, FileMode.Create)
                                Await s.CopyToAsync(f)
                            End Using
                        End Using
                    End Using
                End Using
            End If

            clublogUsers.Clear()
            Using reader As New StreamReader(clublogCacheFile)
                Using jtr As New JsonTextReader(reader)
                    Dim currentCallsign As String
                    Dim oqrsState As Boolean

                    ' Top-level property names are treated as callsigns; the inner loop consumes
                    ' each value object, so nested names are not seen here.
                    While Await jtr.ReadAsync()
                        If jtr.TokenType = JsonToken.PropertyName Then
                            currentCallsign = jtr.Value.ToString().ToUpperInvariant()
                            oqrsState = False

                            ' Moves onto the StartObject of the callsign's value, so the inner
                            ' loop begins inside that object.
                            Await jtr.ReadAsync()

                            ' Scans up to the object's closing brace for a property named oqrs,
                            ' matched in any case; a non-boolean value leaves the default False.
                            While Await jtr.ReadAsync() AndAlso jtr.TokenType <> JsonToken.EndObject
                                If jtr.TokenType = JsonToken.PropertyName AndAlso String.Equals(jtr.Value.ToString(),
                                                                                                "oqrs",
                                                                                                StringComparison.OrdinalIgnoreCase) Then
                                    Await jtr.ReadAsync()
                                    If jtr.TokenType = JsonToken.[Boolean] Then
                                        oqrsState = CBool(jtr.Value)
                                    End If
                                End If
                            End While

                            ' The indexer assignment lets a repeated callsign overwrite the
                            ' earlier entry instead of throwing, as Add would.
                            clublogUsers(currentCallsign) = oqrsState
                        End If
                    End While
                End Using
            End Using

            _isClublogLoaded = True
            helper.writeDebug($"Clublog loaded: {clublogUsers.Count}", 1, False)
        Catch ex As Exception
            helper.writeDebug("LoadClublogAsync failed: " & ex.Message, 2, False)
        End Try
    End Function
End Class
