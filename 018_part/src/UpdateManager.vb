' Locates and maintains a local update data file and checks a remote server for newer program
' versions. GetDataFolder supplies per-user and all-users folders, and EnsureDataFile with
' DownloadDataFile picks or fetches the data file, recording its location in ActiveFilePath. For
' the version check, LoadRemoteManifest fills the shared RemoteVersions and RemoteNotes strings;
' ResolveUpdateInfo and GetUpdateSummary parse them, so they depend on it having run.
' CompareVersions encodes both direction and the first differing component in one integer, and
' CheckForUpdate turns that into a message.
Imports System.Net
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.XPath

Module UpdateManager
    Dim DataFileSubPath As String = "\updates\update.agl"
    ''' <summary>
    ''' Starts as the per-user path and keeps that value when EnsureDataFile returns early on a
    ''' non-first start.
    ''' </summary>
    Public ActiveFilePath As String = GetDataFolder(False) & DataFileSubPath
    Public UserDataFolder As String = GetDataFolder(False)
    Public SharedDataFolder As String = GetDataFolder(True)


#Region "Update-Check"

    ''' <summary>
    ''' Filled by LoadRemoteManifest from the two halves of the remote manifest split on "~";
    ''' NotesHtml is rebuilt by GetUpdateSummary.
    ''' </summary>
    Private RemoteVersions As String
    Private RemoteNotes As String
    Private NotesHtml As String

    Public Function GetDataFolder(forAllUsers As Boolean) As String
        Dim folder As String = If(forAllUsers, My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData, My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData)
        Try
            If Not Directory.Exists(folder & "\updates") Then Directory.CreateDirectory(folder & "\updates")
        Catch
        End Try
        Return folder
    End Function

    Public Function EnsureDataFile(forceDownload As Boolean) As Object
        ' Outside the first start the stored path is trusted without checking that the file
        ' exists.
        If Not (My.Settings.firststart Or forceDownload) Then Return True
        ' Downloads only when no copy exists in either data folder, or when forced; a failed
        ' download is ignored here and the fallbacks below still run.
        If (Not File.Exists(UserDataFolder & DataFileSubPath) And Not File.Exists(SharedDataFolder & DataFileSubPath)) Or forceDownload Then DownloadDataFile()
        If File.Exists(UserDataFolder & DataFileSubPath) Then
            ActiveFilePath = UserDataFolder & DataFileSubPath
            Return True
        End If
        If File.Exists(SharedDataFolder & DataFileSubPath) Then
            ActiveFilePath = SharedDataFolder & DataFileSubPath
            Return True
        End If
        ' Fallback order is per-user copy, all-users copy, then the file shipped beside the
        ' executable, which is used in place if neither copy succeeds.
        Dim localFile As String = Path.GetDirectoryName(Application.ExecutablePath) & DataFileSubPath
        If Not File.Exists(localFile) Then Return False
        Try
            File.Copy(localFile, UserDataFolder & DataFileSubPath)
            ActiveFilePath = UserDataFolder & DataFileSubPath
            Return True
        Catch
        End Try
        Try
            File.Copy(localFile, SharedDataFolder & DataFileSubPath)
            ActiveFilePath = SharedDataFolder & DataFileSubPath
            Return True
        Catch
        End Try
        ActiveFilePath = localFile
        Return True
    End Function

    Public Function DownloadDataFile() As Object
        Dim totalRead As Integer
        ' The array has 2,500,001 bytes because VB array bounds are inclusive; the response is
        ' read into it until the stream ends or the buffer is full.
        Dim buffer() As Byte = New Byte(2500000) {}
        Dim remaining As Integer = buffer.Length
        totalRead = 0
        Dim chunkSize As Integer
        Dim responseStream As Stream
        With CType(WebRequest.Create(My.Settings.updateserver & "/updates/update.agl"), HttpWebRequest)
            Try
                responseStream = CType(.GetResponse, HttpWebResponse).GetResponseStream
                ' Read may return fewer bytes than requested, so the offset and remaining count
                ' are advanced until Read returns 0.
                While remaining > 0
                    chunkSize = responseStream.Read(buffer, totalRead, remaining)
                    If chunkSize = 0 Then Exit While
                    totalRead += chunkSize
                    remaining -= chunkSize
                End While
                responseStream.Close()
            Catch
                Return False
            End Try
            ' Save targets are tried in the same order EnsureDataFile searches: per-user,
            ' all-users, then the executable's folder.
            Try
                Dim output As FileStream = New FileStream(UserDataFolder & DataFileSubPath, FileMode.Create, FileAccess.Write)
                output.Write(buffer, 0, totalRead)
                output.Close()
                Return True
            Catch
            End Try
            Try
                Dim output As FileStream = New FileStream(SharedDataFolder & DataFileSubPath, FileMode.Create, FileAccess.Write)
                output.Write(buffer, 0, totalRead)
                output.Close()
                Return True
            Catch
            End Try
            Try
                Dim output As FileStream = New FileStream(Path.GetDirectoryName(Application.ExecutablePath) & DataFileSubPath, FileMode.Create, FileAccess.Write)
                output.Write(buffer, 0, totalRead)
                output.Close()
                Return True
            Catch
                Return False
            End Try
        End With
    End Function

    Public Function LoadRemoteManifest() As Boolean
        Try
            ' The manifest is "versions~notes"; a reply without "~" makes parts(1) throw, which is
            ' reported as False.
            Dim parts As String() = (New WebClient).DownloadString(My.Settings.updateserver & "/updates/update.htm").Split("~")
            RemoteVersions = parts(0)
            RemoteNotes = parts(1)
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function GetUpdateSummary() As String
        NotesHtml = String.Empty
        ' Notes of two characters or fewer are treated as absent.
        If IsNothing(RemoteNotes) OrElse RemoteNotes.Length <= 2 Then Return String.Empty

        Dim summary As String = String.Empty
        Dim entries As String() = RemoteNotes.Split("*")
        For index As Integer = 0 To entries.Length - 1
            Dim fields As String() = entries(index).Split("#")
            ' Only note entries whose version equals the running version count; each entry is
            ' "version#summary#html", with the html part optional.
            If CompareVersions(fields(0), My.Application.Info.Version.ToString) = 0 Then
                summary &= fields(1) & vbNewLine
                NotesHtml &= If(fields.Length >= 3, fields(2), "") & "</br>"
            End If
        Next
        Return summary.Trim
    End Function

    Public Function GetUpdateNotes() As String
        ' Calls GetUpdateSummary only when NotesHtml is still empty, to fill it from the loaded
        ' notes.
        If NotesHtml = String.Empty AndAlso GetUpdateSummary() = String.Empty Then Return String.Empty

        Return NotesHtml.Replace("</br>", String.Empty)
    End Function

    ''' <summary>
    ''' Result encoding: Host holds the newest version or "-1" on failure, Port holds -1 when the
    ''' running version is newer, otherwise the index of the first differing component, and
    ''' Addresses holds the change lines.
    ''' </summary>
    Public Function ResolveUpdateInfo() As ListenEndpoint
        Dim index As Integer
        If Not LoadRemoteManifest() Then Return New ListenEndpoint("-1", Nothing, 0) With {.Host = "-1"}

        Try
            Dim entries() As String = RemoteVersions.Split("*")
            Dim releases(-1) As ListenEndpoint
            For index = 0 To UBound(entries)
                Dim fields() As String = entries(index).Split("#")
                ' Grows the array one slot at a time; each versions entry is
                ' "version#change+change+...".
                ReDim Preserve releases(releases.Length)
                releases(UBound(releases)) = New ListenEndpoint(fields(0), fields(1).Split("+"), 0)
            Next

            Dim currentVersion As String = My.Application.Info.Version.ToString
            Dim newestVersion As String = releases(0).Host
            Dim release As ListenEndpoint

            '<<--- Newestversion Detection:
            For Each release In releases
                ' A result above 10 means newestVersion is older than release.Host, so the newer
                ' one is kept.
                If CompareVersions(newestVersion, release.Host) > 10 Then newestVersion = release.Host
            Next
            Dim result As ListenEndpoint = New ListenEndpoint(newestVersion, Nothing, 0)
            Dim comparison As Integer = CompareVersions(currentVersion, newestVersion)
            ' Cases map CompareVersions results: -1 parse error, 0 equal, 1 to 10 running version
            ' is newer, 11 and up running version is older.
            Select Case comparison
                ' No Return here, so the result with Host "-1" falls through to the Return after
                ' the Select.
                Case -1 : result.Host = "-1"
                Case 0 ' current version is equal to newest version
                    Return result
                Case Is < 11
                    result.Port = -1
                    Return result
                Case Is > 10
                    result.Port = comparison - 11
                    Dim position As Integer
                    For Each release In releases
                        ' Collects change lines from every release newer than the running version,
                        ' appended in manifest order.
                        If CompareVersions(currentVersion, release.Host) > 10 Then
                            position = result.Addresses.Length
                            ReDim Preserve result.Addresses(position + (release.Addresses.Length - 1))
                            For line As Integer = 0 To release.Addresses.Length - 1
                                result.Addresses(position) = release.Addresses(line)
                                position += 1
                            Next
                        End If
                    Next
            End Select
            Return result
        Catch
            Return New ListenEndpoint("-1", Nothing, 0) With {.Host = "-1"}
        End Try

    End Function

    ''' <summary>
    ''' Missing components count as 0, so "1.2" and "1.2.0" compare as 0.
    ''' </summary>
    Public Function CompareVersions(version As String, otherVersion As String) As Integer
        Try
            Dim part As Integer
            Dim parts As String() = version.Split(".")
            Dim otherParts As String() = otherVersion.Split(".")
            For part = 0 To Math.Max(parts.Length, otherParts.Length) - 1
                Dim value As Integer = If(parts.Length > part, CInt(parts(part)), 0)
                Dim otherValue As Integer = If(otherParts.Length > part, CInt(otherParts(part)), 0)
                ' Returns 11 plus the index when the first version is smaller, 1 plus the index
                ' when larger; "1.2.3" against "1.3" gives 12.
                If value < otherValue Then Return 11 + part
                If value > otherValue Then Return 1 + part
            Next
            Return 0
        Catch
            ' Any non-numeric component makes CInt throw, giving -1.
            Return -1
        End Try
    End Function

    Public Function CheckForUpdate() As String
        Dim currentVersion As String = My.Application.Info.Version.ToString
        Dim info As ListenEndpoint = ResolveUpdateInfo()

        ' A failed lookup or parse yields RM_Resources.dg instead of Nothing.
        If info.Host = "-1" Then Return RM_Resources.dg
        ' Nothing means no update: versions equal or the running version is newer.
        If CompareVersions(info.Host, currentVersion) = 0 OrElse info.Port = -1 Then Return Nothing

        Dim changes As String = String.Empty
        For line As Integer = 0 To UBound(info.Addresses)
            changes &= info.Addresses(line) & vbNewLine
        Next
        Return RM_Resources.df & vbNewLine & info.Host & RM_Resources.dd & currentVersion _
            & vbNewLine & RM_Resources.de & vbNewLine & changes
    End Function

#End Region

End Module
