' Keeps the list of download tasks in an XML record file whose root is Zenvitor, with one item
' element per task. Each item stores state, size, quality, format and time as attributes, and the
' file, url, title, ID3 and track fields as child elements. LoadTask reads every item into a
' DownloadTaskInfo, resets unfinished tasks to paused and works out their progress from the size
' of the temp file on disk. SaveTask and RemoveTask both load the file, match items to tasks by
' url and write the whole document back, so the url acts as the task key. The file path is shared
' state held in CacheFile, and these methods read it afresh on each call.
Imports System.IO
Imports System.Xml

Public Class DownloadTaskInfo
    Public Property Title As String = String.Empty
    Public Property Url As String = String.Empty
    Public Property Size As Long = 0
    ''' <summary>
    ''' Writable only inside the assembly; LoadTask sets it from the temp file length, and callers
    ''' read it through DownloadedSize.
    ''' </summary>
    Friend Property PrivateDownloadedSize As Long = 0
    Public ReadOnly Property DownloadedSize As Long
        Get
            Return PrivateDownloadedSize
        End Get
    End Property
    Public Property Format As String = "mp3"
    Public Property Quality As enumDownloadQuality = enumDownloadQuality.High
    ''' <summary>
    ''' Now is evaluated when each instance is constructed, so a new task carries its creation
    ''' moment unless LoadTask overwrites it.
    ''' </summary>
    Public Property CreateTime As Date = Now
    Public Property OutputFile As String = String.Empty
    ''' <summary>
    ''' New tasks start paused; LoadTask also forces every stored state other than completed back to
    ''' paused.
    ''' </summary>
    Public Property State As enumDownloadState = enumDownloadState.STATE_PAUSED
    Public Property Progress As Double = 0.0
    Public Property ID3Title As String = String.Empty
    Public Property ID3Artist As String = String.Empty
    Public Property ID3Album As String = String.Empty
    Public Property ID3CoverUrl As String = String.Empty
    Public Property TrackInfoName As String = String.Empty
    Public Property TrackInfoArtist As String = String.Empty
    Public Property TrackInfoDuration As Integer = 0
End Class

Public Class DownloadTask
    ''' <summary>
    ''' Initialised once from Config.DownloadRecordsFile; setting CacheFile redirects every later
    ''' load, save, clear and remove.
    ''' </summary>
    Private Shared m_CacheFile As String = Config.DownloadRecordsFile

    Public Shared Property CacheFile As String
        Get
            Return m_CacheFile
        End Get
        Set(value As String)
            m_CacheFile = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing rather than an empty array when the record file does not exist or loading
    ''' throws, so callers must handle both cases. An existing file with no item elements gives an
    ''' empty array.
    ''' </summary>
    Public Shared Function LoadTask() As DownloadTaskInfo()
        Try
            If File.Exists(m_CacheFile) Then
                Dim doc As New XmlDocument
                doc.Load(m_CacheFile)
                Dim list As New List(Of DownloadTaskInfo)
                Dim nodes = doc.SelectNodes("/Zenvitor/item")
                For Each node As XmlNode In nodes
                    Dim taskinfo As New DownloadTaskInfo
                    ' Unlike the other fields, state has no fallback value: the attribute must be
                    ' present, or the whole load ends in the catch and returns Nothing.
                    taskinfo.State = CInt(node.Attributes("state").Value)
                    ' Any unfinished state saved earlier comes back as paused, so only completed
                    ' tasks keep their stored state.
                    If taskinfo.State <> enumDownloadState.STATE_COMPLETED Then
                        taskinfo.State = enumDownloadState.STATE_PAUSED
                    End If
                    taskinfo.Size = CommUtilities.Utils.GetXMLNodeAttributeValue(node, "size", 0)
                    taskinfo.Quality = CommUtilities.Utils.GetXMLNodeAttributeValue(node, "quality", 0)
                    ' A missing time attribute falls back to the moment of loading.
                    taskinfo.CreateTime = CommUtilities.Utils.GetXMLNodeAttributeValue(node, "time", Now.ToString)
                    taskinfo.Url = CommUtilities.Utils.GetXMLNodeInnerText(node, "url", "")
                    taskinfo.Format = CommUtilities.Utils.GetXMLNodeAttributeValue(node, "format", "mp3")
                    taskinfo.OutputFile = CommUtilities.Utils.GetXMLNodeInnerText(node, "file", "")
                    taskinfo.Title = CommUtilities.Utils.GetXMLNodeInnerText(node, "title", "")
                    taskinfo.ID3Title = CommUtilities.Utils.GetXMLNodeInnerText(node, "ID3Title", "")
                    taskinfo.ID3Artist = CommUtilities.Utils.GetXMLNodeInnerText(node, "ID3Artist", "")
                    taskinfo.ID3Album = CommUtilities.Utils.GetXMLNodeInnerText(node, "ID3Album", "")
                    taskinfo.ID3CoverUrl = CommUtilities.Utils.GetXMLNodeInnerText(node, "ID3CoverUrl", "")
                    taskinfo.TrackInfoName = CommUtilities.Utils.GetXMLNodeInnerText(node, "TrackInfoName", "")
                    taskinfo.TrackInfoArtist = CommUtilities.Utils.GetXMLNodeInnerText(node, "TrackInfoArtist", "")
                    taskinfo.TrackInfoDuration = CommUtilities.Utils.GetXMLNodeInnerText(node, "TrackInfoDuration", 0)

                    ' Completed tasks get full progress without touching the disk.
                    If taskinfo.State = enumDownloadState.STATE_COMPLETED Then
                        taskinfo.Progress = 100.0
                    ElseIf Not String.IsNullOrEmpty(taskinfo.OutputFile) AndAlso taskinfo.Size > 0 Then
                        Dim tempfile As String = Utils.GetDownloadTempFile(taskinfo.OutputFile)
                        If IO.File.Exists(tempfile) Then
                            Dim size As Long = New IO.FileInfo(tempfile).Length
                            taskinfo.PrivateDownloadedSize = size
                            ' Example: a 4,000,000-byte task with 1,000,000 bytes in its temp file
                            ' gives 1000000 / 4000000 * 100 = 25.0. Rounding keeps two decimals,
                            ' so one third of the size gives 33.33.
                            taskinfo.Progress = Math.Round(CDbl(size) / CDbl(taskinfo.Size) * 100.0, 2)
                        End If
                    End If

                    list.Add(taskinfo)
                Next
                Return list.ToArray
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Linear search that returns the first item whose url child text equals url, or Nothing. With
    ''' duplicate urls only the first item is ever matched.
    ''' </summary>
    Private Shared Function GetXMLNodeFromUrl(nodes As XmlNodeList, url As String) As XmlNode
        For Each node As xmlnode In nodes
            If node.Item("url").InnerText = url Then
                Return node
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The same first-match search over the in-memory array; RemoveTask uses it to decide whether a
    ''' stored item is one to remove.
    ''' </summary>
    Private Shared Function GetTaskInfoFromUrl(tasks() As DownloadTaskInfo, url As String) As DownloadTaskInfo
        For Each task As DownloadTaskInfo In tasks
            If task.Url = url Then
                Return task
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds one item element in the layout LoadTask reads and appends it under parentNode. Any
    ''' failure is logged and swallowed, so SaveTask still reports success and that task is simply
    ''' left out.
    ''' </summary>
    Private Shared Sub CreateXMLNodeFromTaskInfo(ByVal taskinfo As DownloadTaskInfo, ByVal xmlDoc As XmlDocument, ByVal parentNode As XmlNode)
        Try
            Dim node As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "item", Nothing)
            Dim nodeItem = DirectCast(node, XmlElement)
            ' Enum values are written as their numbers, which is the form LoadTask converts back
            ' with CInt.
            nodeItem.SetAttribute("state", taskinfo.State)
            nodeItem.SetAttribute("size", taskinfo.Size)
            nodeItem.SetAttribute("quality", taskinfo.Quality)
            nodeItem.SetAttribute("format", taskinfo.Format)
            nodeItem.SetAttribute("time", taskinfo.CreateTime)
            ' The keys double as element names; they are all distinct, so Add cannot hit a
            ' duplicate key here.
            Dim subnodes As New Dictionary(Of String, String)
            subnodes.Add("file", taskinfo.OutputFile)
            subnodes.Add("url", taskinfo.Url)
            subnodes.Add("title", taskinfo.Title)
            subnodes.Add("ID3Title", taskinfo.ID3Title)
            subnodes.Add("ID3Artist", taskinfo.ID3Artist)
            subnodes.Add("ID3Album", taskinfo.ID3Album)
            subnodes.Add("ID3CoverUrl", taskinfo.ID3CoverUrl)
            subnodes.Add("TrackInfoName", taskinfo.TrackInfoName)
            subnodes.Add("TrackInfoArtist", taskinfo.TrackInfoArtist)
            subnodes.Add("TrackInfoDuration", taskinfo.TrackInfoDuration)
            For Each kvp As KeyValuePair(Of String, String) In subnodes
                Dim subnode = xmlDoc.CreateElement(kvp.Key)
                subnode.InnerText = kvp.Value
                nodeItem.AppendChild(subnode)
            Next
            parentNode.AppendChild(node)
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps each url in an otherwise default task and forwards it to the array overload. For urls
    ''' already stored, this overwrites their state, size and file with the defaults: paused, 0 and
    ''' empty. A Nothing array counts as success and writes nothing.
    ''' </summary>
    Public Shared Function SaveTask(urls() As String, Optional ByRef errorMessage As String = "") As Boolean
        Try
            If urls IsNot Nothing Then
                Dim infos As New List(Of DownloadTaskInfo)
                For Each url As String In urls
                    Dim info As New DownloadTaskInfo
                    info.Url = url
                    infos.Add(info)
                Next
                Return SaveTask(infos.ToArray, errorMessage)
            End If
            Return True
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Merges the given tasks into the record file by url. Stored items get only their state, size,
    ''' file and url updated; title, format, ID3 and other fields keep their old values. Unknown
    ''' urls are appended as full items. Returns False, with the exception text in errorMessage, if
    ''' loading or saving throws.
    ''' </summary>
    Public Shared Function SaveTask(taskInfos() As DownloadTaskInfo, Optional ByRef errorMessage As String = "") As Boolean
        Try
            If taskInfos IsNot Nothing Then
                Dim xmlDoc As New XmlDocument
                Dim parentnode As XmlNode = Nothing
                If File.Exists(m_CacheFile) Then
                    xmlDoc.Load(m_CacheFile)
                    ' The root element must be Zenvitor, or appending new items fails.
                    parentnode = xmlDoc.SelectSingleNode("/Zenvitor")
                    Dim nodes = xmlDoc.SelectNodes("/Zenvitor/item")
                    For Each taskinfo As DownloadTaskInfo In taskInfos
                        ' Matching is against items that were in the file when it was loaded.
                        Dim node As XmlNode = GetXMLNodeFromUrl(nodes, taskinfo.Url)
                        If node IsNot Nothing Then
                            Dim nodeItem = DirectCast(node, XmlElement)
                            nodeItem.SetAttribute("state", taskinfo.State)
                            nodeItem.SetAttribute("size", taskinfo.Size)
                            nodeItem.Item("file").InnerText = taskinfo.OutputFile
                            nodeItem.Item("url").InnerText = taskinfo.Url
                        Else
                            CreateXMLNodeFromTaskInfo(taskinfo, xmlDoc, parentnode)
                        End If
                    Next
                Else
                    ' A new file gets the declaration first, then the single Zenvitor root.
                    Dim xmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", "yes")
                    xmlDoc.AppendChild(xmlDeclaration)
                    parentnode = xmlDoc.CreateElement("Zenvitor")
                    xmlDoc.AppendChild(parentnode)

                    For Each taskinfo As DownloadTaskInfo In taskInfos
                        CreateXMLNodeFromTaskInfo(taskinfo, xmlDoc, parentnode)
                    Next
                End If
                ' The whole document is rewritten on every successful call with a non-Nothing
                ' array.
                xmlDoc.Save(m_CacheFile)
            End If
            Return True
        Catch ex As Exception
            Logger.Log.e(ex)
            errorMessage = ex.ToString
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Deletes the record file outright; the next LoadTask then returns Nothing and the next
    ''' SaveTask starts a fresh document.
    ''' </summary>
    Public Shared Sub ClearTask()
        If File.Exists(m_CacheFile) Then
            File.Delete(m_CacheFile)
        End If
    End Sub
    ''' <summary>
    ''' Removal is keyed only by url, so default tasks carrying just the url are enough for the
    ''' array overload.
    ''' </summary>
    Public Shared Function RemoveTask(urls() As String, Optional ByVal deleteFile As Boolean = False) As Boolean
        Dim list As New List(Of DownloadTaskInfo)
        For Each url As String In urls
            Dim task As New DownloadTaskInfo
            task.Url = url
            list.Add(task)
        Next
        Return RemoveTask(list.ToArray, deleteFile)
    End Function
    ''' <summary>
    ''' Removes every stored item whose url appears in taskInfos, optionally deleting its output and
    ''' temp files first, then rewrites the file. Returns True also when the record file does not
    ''' exist.
    ''' </summary>
    Public Shared Function RemoveTask(taskInfos() As DownloadTaskInfo, Optional ByVal deleteFile As Boolean = False) As Boolean
        Try
            Dim xmlDoc As New XmlDocument
            Dim parentnode As XmlNode = Nothing
            If File.Exists(m_CacheFile) Then
                xmlDoc.Load(m_CacheFile)
                parentnode = xmlDoc.SelectSingleNode("/Zenvitor")
                Dim nodes = xmlDoc.SelectNodes("/Zenvitor/item")
                ' Walks backwards so that removing an item does not disturb the indexes still to
                ' be visited.
                For i As Integer = nodes.Count - 1 To 0 Step -1
                    Dim url = nodes(i).Item("url").InnerText
                    Dim outputFile As String = nodes(i).Item("file").InnerText
                    Dim taskinfo = GetTaskInfoFromUrl(taskInfos, url)
                    If taskinfo IsNot Nothing Then
                        If deleteFile = True Then
                            ' The save methods here never write a tempfile element, so for items they
                            ' created the temp path is derived from the output file.
                            Dim tmpNode As XmlNode = nodes(i).Item("tempfile")
                            ' An explicit tempfile element wins; otherwise the path comes from
                            ' GetDownloadTempFile on the output file. An empty output path yields
                            ' an empty temp path, which File.Exists reports as absent.
                            Dim tmpfile As String = If(tmpNode IsNot Nothing, tmpNode.InnerText, If(String.IsNullOrEmpty(outputFile), String.Empty, Utils.GetDownloadTempFile(outputFile)))
                            ' Each delete has its own empty catch, so a file that cannot be
                            ' deleted stops neither the other delete nor the record's removal.
                            Try
                                If File.Exists(outputFile) Then
                                    File.Delete(outputFile)
                                End If
                            Catch ex As Exception
                            End Try
                            Try
                                If File.Exists(tmpfile) Then
                                    File.Delete(tmpfile)
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                        ' Every node selected by /Zenvitor/item is a direct child of the root, so
                        ' RemoveChild on the root applies to it.
                        parentnode.RemoveChild(nodes(i))
                    End If
                Next
                ' Saved even when nothing matched, so the file is rewritten on each call.
                xmlDoc.Save(m_CacheFile)
            End If
            Return True
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return False
    End Function
End Class
