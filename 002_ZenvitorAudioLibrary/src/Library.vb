' Keeps playlists as XML files in the user data directory and turns their entries into AudioInfo
' records. GetPlaylistXml maps every playlist name to one file, and all other methods go through
' it. Each file has a root "files" element whose "name" attribute and "file" children hold
' XMLEncode'd text. Readers call XMLDecode on that text before comparing or returning it.
' GetFilesInfo is the common path from file names to AudioInfo. Most methods catch errors, log
' them through Logger and report Nothing or False instead of throwing.
Imports Zenvitor.Utils.ID3
Public Class Library
    ''' <summary>
    ''' Builds a new array on each call; entries are lower case with no dot, matching what
    ''' IsSupportedFormat derives from a path.
    ''' </summary>
    Public Shared ReadOnly Property SupportFormats As String()
        Get
            Return New String() {"mp2", "mp3", "m4a", "mp4", "flac", "wma", "wav", "aac", "ac3", "weba", "ogg", "oga"}
        End Get
    End Property

    Public Shared Function IsSupportedFormat(File As String) As Boolean
        ' "Song.MP3" gives ".MP3", then "mp3", which is in the list; a path with no extension
        ' gives an empty string and is rejected.
        Dim ext = IO.Path.GetExtension(File).Replace(".", "").ToLower()

        Return Array.IndexOf(SupportFormats, ext) >= 0
    End Function

    Private Shared Function GetPlaylistXml(PlaylistName As String) As String
        Dim playlistfile As String = ""

        ' An empty or blank name and the reserved marker both resolve to the recorded playlist
        ' file. Any other name resolves to "playlist_" plus the CommUtilities.Utils.MD5 result of
        ' the name, so names with path-invalid characters still give a valid file name.
        If String.IsNullOrWhiteSpace(PlaylistName) OrElse PlaylistName = Config.RecordedPlaylistName Then
            playlistfile = Config.RecordedPlaylistFile
        Else
            playlistfile = IO.Path.Combine(CommUtilities.Config.UserAppDataDir, "playlist_" & CommUtilities.Utils.MD5(PlaylistName, 32) & ".xml")
        End If

        Return playlistfile
    End Function

    ''' <summary>
    ''' Throws if the root element or its name attribute is missing. The count covers every child
    ''' node, which equals the number of entries when the root holds only "file" elements.
    ''' </summary>
    Private Shared Function GetPlaylistNameCountFromXmlFile(file As String) As KeyValuePair(Of String, Integer)
        Dim doc As New Xml.XmlDocument
        ' With no resolver, Load fetches no external resources referenced by the document.
        doc.XmlResolver = Nothing
        doc.Load(file)

        Dim node As Xml.XmlNode = doc.SelectSingleNode("/files")
        Dim name As String = CommUtilities.Utils.XMLDecode(node.Attributes("name").Value)
        Dim count As Integer = node.ChildNodes.Count

        Return New KeyValuePair(Of String, Integer)(name, count)
    End Function

    ''' <summary>
    ''' The recorded playlist always comes first, with count 0 when its file does not exist yet. If
    ''' any file fails to load, the whole result becomes Nothing.
    ''' </summary>
    Public Shared Function GetPlaylists() As KeyValuePair(Of String, Integer)()
        Try
            Dim list As New List(Of KeyValuePair(Of String, Integer))
            If IO.File.Exists(Config.RecordedPlaylistFile) Then
                list.Add(GetPlaylistNameCountFromXmlFile(Config.RecordedPlaylistFile))
            Else
                list.Add(New KeyValuePair(Of String, Integer)(Config.RecordedPlaylistName, 0))
            End If

            ' The "playlist_*.xml" pattern does not match the recorded playlist's file, so that
            ' playlist is not listed twice.
            Dim xmls = IO.Directory.GetFiles(Config.UserAppDataDir, "playlist_*.xml", IO.SearchOption.TopDirectoryOnly)
            If xmls IsNot Nothing AndAlso xmls.Length > 0 Then
                For Each file In xmls
                    list.Add(GetPlaylistNameCountFromXmlFile(file))
                Next
            End If

            Return list.ToArray
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Takes every file under the directory, recursively, and leaves filtering by format to
    ''' GetFilesInfo. There is no Try here, so enumeration errors reach the caller.
    ''' </summary>
    Public Shared Function GetFilesFromDir(dir As String) As AudioInfo()
        If IO.Directory.Exists(dir) Then
            Dim f = IO.Directory.GetFiles(dir, "*", IO.SearchOption.AllDirectories)
            Return GetFilesInfo(f)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when the playlist file is missing, holds no entries, or fails to load.
    ''' Entries that no longer exist or have an unsupported extension are dropped, so the result can
    ''' be shorter than the playlist.
    ''' </summary>
    Public Shared Function GetFilesFromPlaylist(Optional ByVal PlaylistName As String = "") As AudioInfo()
        Try
            Dim playlistfile As String = GetPlaylistXml(PlaylistName)

            If IO.File.Exists(playlistfile) Then
                Dim doc As New Xml.XmlDocument
                doc.XmlResolver = Nothing
                doc.Load(playlistfile)

                Dim NodeList As Xml.XmlNodeList = doc.SelectNodes("/files/file")

                Dim nNo As Integer = 0
                Dim file As String() = Nothing
                If NodeList IsNot Nothing AndAlso NodeList.Count > 0 Then
                    For Each xmlNode As Xml.XmlNode In NodeList
                        Dim item As String = xmlNode.InnerText

                        ' The array grows by one slot for each entry, keeping earlier values.
                        ReDim Preserve file(nNo)
                        file(nNo) = CommUtilities.Utils.XMLDecode(item)

                        nNo += 1
                    Next
                End If

                Dim result = GetFilesInfo(file)
                Return result
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Loads the playlist, or builds a new one with an XML declaration, root and name attribute. It
    ''' then appends one element per path and saves the whole document. Paths already present are
    ''' added again. With Files Nothing, the call only creates or re-saves the playlist.
    ''' </summary>
    Public Shared Function AppendFiles(Files() As String, Optional ByVal PlaylistName As String = "") As Boolean
        Dim playlistfile As String = GetPlaylistXml(PlaylistName)
        
        Try
            Dim doc As New Xml.XmlDocument
            doc.XmlResolver = Nothing
            Dim root As Xml.XmlNode = Nothing

            If IO.File.Exists(playlistfile) Then
                doc.Load(playlistfile)
                root = doc.SelectSingleNode("/files")
            Else

                Dim [declare] As Xml.XmlDeclaration = doc.CreateXmlDeclaration("1.0", "utf-8", "yes")
                doc.AppendChild([declare])
              
                root = doc.CreateElement("files")
                doc.AppendChild(root)

                Dim attr As Xml.XmlAttribute = doc.CreateAttribute("name")
                ' The recorded playlist always gets the reserved marker as its name, even when
                ' called with an empty name, so GetPlaylists shows the marker for it.
                attr.Value = CommUtilities.Utils.XMLEncode(If(playlistfile = Config.RecordedPlaylistFile, Config.RecordedPlaylistName, PlaylistName))

                root.Attributes.Append(attr)
            End If

            If Files IsNot Nothing Then
                For Each item In Files
                    ' The text is encoded here and escaped again on save; reading InnerText back
                    ' undoes only the escaping, which is why readers call XMLDecode.
                    item = CommUtilities.Utils.XMLEncode(item)
                    CreateNode(doc, root, "file", item)
                Next
            End If

            doc.Save(playlistfile)

            Return True
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Compares each decoded entry with each requested path by exact, case-sensitive string
    ''' equality. Every duplicate match is removed. A missing playlist returns False and changes
    ''' nothing. A Nothing array fails in the loop and is logged, and the method returns False.
    ''' </summary>
    Public Shared Function RemoveFilesFromPlaylist(Files As String(), DeleteFromDisk As Boolean, Optional ByVal PlaylistName As String = "") As Boolean
        Dim playlistfile As String = GetPlaylistXml(PlaylistName)

        Try
            Dim doc As New Xml.XmlDocument
            doc.XmlResolver = Nothing
            Dim root As Xml.XmlNode = Nothing

            If IO.File.Exists(playlistfile) Then
                doc.Load(playlistfile)
                root = doc.SelectSingleNode("/files")

                For Each file In Files
                    ' ChildNodes is a live list, so it shrinks as matching nodes are removed.
                    Dim NodeList As Xml.XmlNodeList = root.ChildNodes

                    ' Walking backwards means a removal only shifts indexes that were already
                    ' visited.
                    For n As Integer = NodeList.Count - 1 To 0 Step -1
                        Dim name As String = CommUtilities.Utils.XMLDecode(NodeList(n).InnerText)

                        If name = file Then
                            root.RemoveChild(NodeList(n))

                            If DeleteFromDisk Then
                                Try
                                    ' Recycle-bin failures are swallowed, so one file that can't
                                    ' be deleted does not stop the other removals or the save.
                                    CommUtilities.Utils.SendFileToRecycleBin(name)
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    Next
                Next

                ' Saved once, after every requested path has been handled.
                doc.Save(playlistfile)
                Return True
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Reuses AppendFiles with no files; for an existing playlist this reloads and re-saves it
    ''' unchanged and still returns True.
    ''' </summary>
    Public Shared Function CreatePlaylist(PlaylistName As String) As Boolean
        Dim Files As String() = Nothing
        Return AppendFiles(Files, PlaylistName)
    End Function

    ''' <summary>
    ''' A playlist with no file counts as deleted. An empty name resolves to the recorded playlist's
    ''' file.
    ''' </summary>
    Public Shared Function DeletePlaylist(PlaylistName As String, Optional ByRef ErrorMessage As String = "") As Boolean
        Dim playlistfile As String = GetPlaylistXml(PlaylistName)

        Try
            If IO.File.Exists(playlistfile) Then
                IO.File.Delete(playlistfile)
            End If

            Return True
        Catch ex As Exception
            ErrorMessage = ex.Message
            Logger.Log.e(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' The file is moved first. If the target already exists, Move throws and nothing changes. If
    ''' rewriting the attribute fails after the move, the file sits at the new path but still
    ''' carries the old name.
    ''' </summary>
    Public Shared Function RenamePlaylist(OldName As String, NewName As String, Optional ByRef ErrorMessage As String = "") As Boolean
        Dim oldfile As String = GetPlaylistXml(OldName)
        Dim newfile As String = GetPlaylistXml(NewName)

        Try
            'rename file
            IO.File.Move(oldfile, newfile)

            'rename xml root node attribute
            Dim doc As New Xml.XmlDocument
            doc.XmlResolver = Nothing
            doc.Load(newfile)

            Dim root As Xml.XmlNode = doc.SelectSingleNode("/files")
            Dim attr = root.Attributes("name")
            ' The old attribute is removed and a new one appended, so "name" ends up as the root's
            ' last attribute.
            root.Attributes.Remove(attr)

            attr = doc.CreateAttribute("name")
            attr.Value = CommUtilities.Utils.XMLEncode(NewName)
            root.Attributes.Append(attr)

            doc.Save(newfile)

            Return True
        Catch ex As Exception
            ErrorMessage = ex.Message
            Logger.Log.e(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Changes only the first entry whose decoded text matches, saves and returns True at once.
    ''' When nothing matches, the file is left unsaved and the method returns False.
    ''' </summary>
    Public Shared Function RenameFileName(OldFileName As String, NewFileName As String, Optional ByVal PlaylistName As String = "") As Boolean
        Dim playlistfile As String = GetPlaylistXml(PlaylistName)

        If IO.File.Exists(playlistfile) Then
            Try
                Dim doc As New Xml.XmlDocument
                doc.XmlResolver = Nothing
                Dim root As Xml.XmlNode = Nothing
                doc.Load(playlistfile)

                root = doc.SelectSingleNode("/files")

                Dim NodeList As Xml.XmlNodeList = root.ChildNodes
                For Each xmlNode As Xml.XmlNode In NodeList
                    Dim name As String = CommUtilities.Utils.XMLDecode(xmlNode.InnerText)

                    If name = OldFileName Then
                        xmlNode.InnerText = NewFileName
                        doc.Save(playlistfile)
                        Return True
                    End If
                Next
            Catch ex As Exception
                Logger.Log.e(ex)
            End Try
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing when the single file is missing, unsupported or fails to read.
    ''' </summary>
    Public Shared Function GetFileInfo(FileName As String, Optional IncludePictures As Boolean = False) As AudioInfo
        Dim info As AudioInfo() = GetFilesInfo(New String() {FileName}, IncludePictures)
        If info IsNot Nothing AndAlso info.Length = 1 Then Return info(0)

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when Files is Nothing or when no file qualifies, since the array is never
    ''' allocated. An error on one file is logged and that file is skipped. The array grows only
    ''' after the tag read succeeds, so there are no empty slots.
    ''' </summary>
    Public Shared Function GetFilesInfo(Files As String(), Optional IncludePictures As Boolean = False) As AudioInfo()
        If Files IsNot Nothing Then
            Dim info As AudioInfo() = Nothing
            Dim nNum As Integer = 0

            For Each file In Files
                Try
                    If IO.File.Exists(file) AndAlso IsSupportedFormat(file) Then
                        Dim size As New IO.FileInfo(file)
                        Dim ID3Tag As ID3Tag = Tag.GetTag(file, IncludePictures)
                 
                        ReDim Preserve info(nNum)
                        info(nNum) = New AudioInfo
                        With info(nNum)
                            .FileName = file
                            .Size = size.Length
                            .FormatedSize = CommUtilities.Utils.FormatSizeFromByte(size.Length, 2)
                            ' In a custom format, "/" and ":" become the current culture's date
                            ' and time separators.
                            .CreatTime = size.CreationTime.ToString("yyyy/MM/dd HH:mm:ss")

                            ' Duration comes from the tag only when AudioDuration is numeric;
                            ' "245" gives Duration 245 and a display string from the seconds
                            ' formatter. CLng and CInt round, so "245.6" gives 246. The tag is
                            ' kept only on this branch.
                            If ID3Tag IsNot Nothing AndAlso IsNumeric(ID3Tag.AudioDuration) Then
                                .Duration = CLng(ID3Tag.AudioDuration)
                                .FormatedDuration = CommUtilities.Utils.FormatTimeFromSecond2String(CInt(ID3Tag.AudioDuration), False)

                                .Tag = ID3Tag
                            Else
                                ' Fallback when the tag has no usable duration. If MediaInfo also
                                ' returns Nothing, Duration stays 0 and the display string stays
                                ' empty.
                                Dim mi As AudioConverter.MediaInfo = AudioConverter.MediaInfo.GetInfo(file)
                                If mi IsNot Nothing Then
                                    .Duration = mi.Duration
                                    .FormatedDuration = mi.DurationString
                                End If
                            End If
                        End With

                        nNum += 1
                    End If
                Catch ex As Exception
                    Logger.Log.e(ex)
                End Try
            Next

            Return info
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates an element with no namespace, sets its text and appends it as the parent's last
    ''' child, returning that appended node.
    ''' </summary>
    Private Shared Function CreateNode(xmlDoc As Xml.XmlDocument, parentNode As Xml.XmlNode, name As String, value As String) As Xml.XmlNode
        Dim node As Xml.XmlNode = xmlDoc.CreateNode(Xml.XmlNodeType.Element, name, Nothing)
        node.InnerText = value

        Return parentNode.AppendChild(node)
    End Function
End Class
