''' <summary>
''' Hidden form that compares the running version with the published one and shows itself only when
''' an update exists. A caller must start CheckVersionAsync, which gets release data from
''' GetPublishedReleaseAsync and fills the link and version labels. It then shows the form, marks
''' the main form as prerelease, or just logs. The release page address is kept in updateInfoUrl, so
''' the link click opens whatever the last check stored.
''' </summary>
Public Class updater

    Private Const ProductPageUrl As String = "https://www.dxclient.example/hamalert-cluster-client/"
    Private Const VersionFallbackUrl As String = "https://www.dxclient.example/wordp/wp-content/uploads/hamalert-version.txt"

    Private updateInfoUrl As String = ProductPageUrl

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
        System.Diagnostics.Process.Start(updateInfoUrl)
    End Sub

    Private Sub updater_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblTitle.Text = Application.ProductName & " - Update available"
        Me.Text = lblTitle.Text
    End Sub

    Private Function TryParseComparableVersion(value As String, ByRef result As Version) As Boolean
        Dim parsed As Version = Nothing
        If String.IsNullOrWhiteSpace(value) OrElse Not Version.TryParse(value.Trim(), parsed) Then
            Return False
        End If

        result = New Version(parsed.Major, parsed.Minor, Math.Max(0, parsed.Build), Math.Max(0, parsed.Revision))
        Return True
    End Function

    Public Class PublishedReleaseInfo
        Public Property Version As String
        Public Property Title As String
        Public Property PostUrl As String
    End Class

    Public Async Function CheckVersionAsync() As Task
        Try
            helper.writeDebug("checkVersion(). running version=" & Application.ProductVersion, 0, False)
            Dim runningVersion As String = Application.ProductVersion
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            ' If both the page request and the fallback request fail, the exception lands in the
            ' Catch below, so the form stays hidden and only the log records it.
            Dim releaseInfo = Await GetPublishedReleaseAsync()
            Dim versionOnServer As String = releaseInfo.Version
            updateInfoUrl = releaseInfo.PostUrl
            LinkLabel1.Text = releaseInfo.Title

            helper.writeDebug("checkVersion(). version on server=" & versionOnServer & " update page=" & updateInfoUrl, 0, False)

            Dim localParsedVersion As Version = Nothing
            Dim serverParsedVersion As Version = Nothing
            ' An unparsable version on either side skips the comparison instead of guessing.
            If TryParseComparableVersion(runningVersion, localParsedVersion) AndAlso TryParseComparableVersion(versionOnServer, serverParsedVersion) Then
                Dim versionComparison As Integer = localParsedVersion.CompareTo(serverParsedVersion)
                If versionComparison < 0 Then
                    lblThisVersion.Text = runningVersion
                    lblLatestVersion.Text = versionOnServer
                    ' TopMost keeps the notice above other windows when it appears.
                    Me.TopMost = True
                    Me.Show()
                ElseIf versionComparison > 0 Then
                    helper.writeDebug("checkVersion(). running version is newer than published version - marking as PRERELEASE", 0, False)
                    form1.MarkAsPrerelease()
                Else
                    helper.writeDebug("checkVersion(). running version is up to date", 0, False)
                End If
            Else
                helper.writeDebug(String.Format("checkVersion(). unable to compare versions (running='{0}', server='{1}')", runningVersion, versionOnServer), 0, False)
            End If
        Catch ex As Exception
            helper.writeDebug("ERROR in checkVersion. ex=" & ex.Message, 0, False)
            helper.writeDebug("Stacktrace=" & ex.StackTrace, 0, False)
        End Try
    End Function

    ''' <summary>
    ''' Scrapes the product page for the published version and title. It falls back to a plain-text
    ''' version file when anything on that path fails, including a page that loads but lacks the
    ''' expected markup.
    ''' </summary>
    Public Shared Async Function GetPublishedReleaseAsync() As Task(Of PublishedReleaseInfo)
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

        Using client As New Net.Http.HttpClient()
            ' The 15-second limit covers both the page request and the fallback request, since
            ' they share this client.
            client.Timeout = TimeSpan.FromSeconds(15)

            Dim sdmException As Exception = Nothing
            Try
                Dim sdmHtml As String = Await client.GetStringAsync(ProductPageUrl)
                ' Each pattern takes the text after the opening tag that carries the given class,
                ' up to the next '<'; HTML entities are decoded afterwards.
                Dim versionMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(
                    sdmHtml,
                    "class=[""']sdm_download_version_value[""'][^>]*>\s*(?<version>[^<]+)",
                    System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim downloadMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(
                    sdmHtml,
                    "(?:\?|&amp;|&)download_id=(?<id>\d+)",
                    System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim titleMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(
                    sdmHtml,
                    "class=[""']sdm_download_title[""'][^>]*>\s*(?<title>[^<]+)",
                    System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                ' A download id must be present too, though only its value is logged; a version
                ' that Version.TryParse rejects also falls through to the Throw.
                If versionMatch.Success AndAlso downloadMatch.Success Then
                    Dim versionNumber As String = Net.WebUtility.HtmlDecode(versionMatch.Groups("version").Value).Trim()
                    Dim parsedVersion As Version = Nothing
                    If Version.TryParse(versionNumber, parsedVersion) Then
                        Dim releaseTitle As String = If(titleMatch.Success,
                            Net.WebUtility.HtmlDecode(titleMatch.Groups("title").Value).Trim(),
                            "HamAlert Cluster Client " & versionNumber)
                        helper.writeDebug("checkVersion(). SDM release id=" & downloadMatch.Groups("id").Value, 0, False)
                        Return New PublishedReleaseInfo With {
                            .Version = versionNumber,
                            .Title = releaseTitle,
                            .PostUrl = ProductPageUrl
                        }
                    End If
                End If

                ' Throwing sends the no-usable-metadata case into the same Catch as network
                ' errors, so one fallback path serves both.
                Throw New FormatException("The current SDM download metadata could not be read from the product page.")
            Catch ex As Exception
                sdmException = ex
            End Try

            ' sdmException is set on every route that reaches here, because the Try either returns
            ' or ends in the Catch.
            helper.writeDebug("checkVersion(). unable to read SDM metadata; using version text fallback. Ex=" & sdmException.Message, 0, False)
            ' The fallback text is only trimmed, not validated; if it does not parse,
            ' CheckVersionAsync logs that it cannot compare. A failure here propagates to the
            ' caller.
            Dim fallbackVersion As String = (Await client.GetStringAsync(VersionFallbackUrl)).Trim()
            Return New PublishedReleaseInfo With {
                .Version = fallbackVersion,
                .Title = "HamAlert Cluster Client " & fallbackVersion,
                .PostUrl = ProductPageUrl
            }
        End Using
    End Function
End Class
