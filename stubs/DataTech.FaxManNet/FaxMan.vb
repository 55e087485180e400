' Stand-in for the fax engine DataTech.FaxManNet.FaxMan: a plain device that keeps its queue and
' log as one XML file per fax in <application folder>/faxman/faxes (the folder beside core/ and
' web/), so that the service and the web site see the same faxes. Each QueryLog (and each second
' of an engine with FaxStatus listeners) first does the device's work: a TIFF put into
' Server.ReceivePath becomes a received fax, every queued fax that is due goes out on a free line
' that may send, and a fax on a line counts a page sent each PageSeconds and is logged as sent
' after its last page (until then it is sending, and DeleteFax cancels it). Every change of a fax
' is also appended to the file "changes", which listening engines read in order.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml
Imports System.Xml.Serialization

Namespace DataTech.FaxManNet

    ''' <summary>The receive settings of the engine, as the process running it sets them.</summary>
    Public Class Server
        Public Property AutoReceive As Boolean
        Public Property ReceivePath As String = ""
        Public Property ReceiveID As String = ""
    End Class

    Public Class FaxMan
        Private Const LineSpeed As Integer = 14400
        Private Const PageSeconds As Integer = 5 ' how long a line takes to send one page
        Private Shared ReadOnly aGate As New Object
        Private Shared ReadOnly aSerializer As New XmlSerializer(GetType(Fax))
        Private Shared ReadOnly aRecord As New XmlWriterSettings With {.OmitXmlDeclaration = True, .Encoding = New Text.UTF8Encoding(False)}
        Private Shared ReadOnly aWatched As New List(Of FaxMan) ' an engine with listeners reports for the life of the process
        Friend ReadOnly Folder As String
        Private ReadOnly aFaxFolder As String
        Private aShutdown As Boolean
        Private aHandlers As FaxEventHandler
        Private aWatch As Timer
        Private aRead As Long ' how far this engine has read the changes

        Public ReadOnly Property Server As New Server

        Public Event ModemDetectCompleted(ByVal sender As Object)

        ''' <summary>Raised for every change of a fax in any process (a fax cancelled on its line too), in order, read from the changes each second.</summary>
        Public Custom Event FaxStatus As FaxEventHandler
            AddHandler(ByVal value As FaxEventHandler)
                aHandlers = CType([Delegate].Combine(aHandlers, value), FaxEventHandler)
                If aWatch Is Nothing Then
                    SyncLock aGate
                        Using aLock As FileStream = Locked()
                            aRead = If(File.Exists(Changes), New FileInfo(Changes).Length, 0) ' it hears the changes from now on
                        End Using
                    End SyncLock
                    SyncLock aWatched
                        aWatched.Add(Me)
                    End SyncLock
                    aWatch = New Timer(AddressOf Watch, Nothing, 1000, 1000)
                End If
            End AddHandler
            RemoveHandler(ByVal value As FaxEventHandler)
                aHandlers = CType([Delegate].Remove(aHandlers, value), FaxEventHandler)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal args As FaxEventArgs)
                If aHandlers IsNot Nothing Then aHandlers.Invoke(sender, args)
            End RaiseEvent
        End Event

        Public Sub New()
            Folder = Path.Combine(Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)), "faxman")
            aFaxFolder = Path.Combine(Folder, "faxes")
            Directory.CreateDirectory(aFaxFolder)
        End Sub

        ''' <summary>The device's lines as last stored.</summary>
        Public ReadOnly Property Modems As Modems
            Get
                Return New Modems(Me)
            End Get
        End Property

        ''' <summary>Queues a fax, its files taken in as one TIFF, and returns its id.</summary>
        Public Function SendFax(ByVal inFax As Fax) As Integer
            SyncLock aGate
                Using aLock As FileStream = Locked()
                    inFax.FaxId = NextId(aLock)
                    inFax.Log = FaxLog.Queued
                    inFax.FaxStatus = FaxManNet.FaxStatus.FS_WSEND
                    If inFax.SendDateTime = Date.MinValue Then inFax.SendDateTime = Now
                    Dim aImage As String = Path.Combine(aFaxFolder, inFax.FaxId & ".tif")
                    Try
                        For Each aFile As String In inFax.FaxFiles
                            TiffPages.Import(aFile, aImage)
                        Next
                        inFax.TotalPages = TiffPages.Count(aImage)
                        inFax.Files = aImage
                    Catch ex As Exception
                        inFax.Files = ""
                    End Try
                    SaveFax(inFax)
                End Using
            End SyncLock
            Return inFax.FaxId
        End Function

        ''' <summary>The faxes whose Log is one of the values in a filter such as "Log=4 OR Log=8".</summary>
        Public Function QueryLog(ByVal inFilter As String) As Log
            Process()
            Dim aLogs As New List(Of Integer)
            For Each aMatch As Match In Regex.Matches(inFilter, "Log\s*=\s*(\d+)", RegexOptions.IgnoreCase)
                aLogs.Add(CInt(aMatch.Groups(1).Value))
            Next
            Dim aResult As New Log
            For Each aFax As Fax In LoadFaxes()
                If aLogs.Count = 0 OrElse aLogs.Contains(aFax.Log) Then aResult.Add(aFax)
            Next
            Return aResult
        End Function

        ''' <summary>Removes a fax, queued, sending or logged, with its image.</summary>
        Public Sub DeleteFax(ByVal inFaxId As Integer)
            Dim aFax As Fax
            SyncLock aGate
                Using aLock As FileStream = Locked()
                    Dim aEntry As String = Path.Combine(aFaxFolder, inFaxId & ".xml")
                    aFax = LoadFax(aEntry)
                    If aFax IsNot Nothing AndAlso aFax.Files <> "" Then File.Delete(aFax.Files)
                    File.Delete(aEntry)
                    If aFax Is Nothing OrElse Not OnLine(aFax) Then Exit Sub
                    aFax.FaxStatus = FaxManNet.FaxStatus.FS_ABORTING ' the listeners hear that its line gave it up
                    Record(aFax)
                End Using
            End SyncLock
        End Sub

        ''' <summary>Turns a document (TIFF, image or PDF) into fax pages, appended when the destination exists.</summary>
        Public Sub ImportFiles(ByVal inSrcFile As String, ByVal inDestFile As String, ByVal inOption As Integer)
            TiffPages.Import(inSrcFile, inDestFile)
        End Sub

        Public Sub ShutdownServer()
            aShutdown = True
            If aWatch IsNot Nothing Then aWatch.Dispose()
        End Sub

        Friend Sub OnModemDetectCompleted()
            RaiseEvent ModemDetectCompleted(Me)
        End Sub

        Private Sub Process()
            If aShutdown Then Exit Sub
            SyncLock aGate
                Using aLock As FileStream = Locked()
                    Dim aModems As List(Of Modem) = Modems.ToList()
                    If Server.AutoReceive AndAlso Directory.Exists(Server.ReceivePath) Then Receive(aLock, aModems.Find(Function(m) m.Receive))
                    Dim aFaxes As List(Of Fax) = LoadFaxes()
                    For Each aFax As Fax In aFaxes
                        If OnLine(aFax) Then
                            Dim aPages As Integer = CInt(Int((Now - aFax.SentDateTime).TotalSeconds / PageSeconds))
                            If aPages >= aFax.TotalPages Then
                                HangUp(aFax)
                            ElseIf aPages > aFax.PagesSent Then
                                aFax.PagesSent = aPages
                                aFax.PercentageComplete = CInt(100 * aPages / aFax.TotalPages)
                                SaveFax(aFax)
                            End If
                        ElseIf aFax.Log = FaxLog.Queued AndAlso aFax.SendDateTime <= Now Then
                            Dial(aFax, aModems.FindAll(Function(m) Not aFaxes.Exists(Function(f) OnLine(f) AndAlso f.SentPort = m.Port)))
                        End If
                    Next
                End Using
            End SyncLock
        End Sub

        Private Sub Receive(ByVal inLock As FileStream, ByVal inModem As Modem)
            If inModem Is Nothing Then Exit Sub
            For Each aFile As String In Directory.GetFiles(Server.ReceivePath)
                If Path.GetFileName(aFile).StartsWith("fm", StringComparison.OrdinalIgnoreCase) OrElse Not Regex.IsMatch(aFile, "\.tiff?$", RegexOptions.IgnoreCase) Then Continue For
                Dim aPages As Integer
                Try
                    aPages = TiffPages.Count(aFile)
                Catch ex As Exception
                    Continue For
                End Try
                Dim aFax As New Fax With {.FaxId = NextId(inLock), .RemoteID = Path.GetFileNameWithoutExtension(aFile), .SentPort = inModem.Port,
                    .TotalPages = aPages, .PagesSent = aPages, .PercentageComplete = 100, .Speed = LineSpeed, .SentDateTime = Now, .SendDateTime = Now}
                aFax.Files = Path.Combine(Server.ReceivePath, "fm-" & aFax.FaxId & ".tif")
                File.Move(aFile, aFax.Files)
                Finish(aFax, FaxLog.Received, FaxError.FE_OK)
            Next
        End Sub

        ' A fax goes out on its own port when that line is free and may send, else on the first such line.
        Private Sub Dial(ByVal inFax As Fax, ByVal inModems As List(Of Modem))
            Dim aModem As Modem = inModems.Where(Function(m) m.Send).OrderBy(Function(m) m.Port <> inFax.Port).FirstOrDefault()
            If aModem Is Nothing Then Exit Sub
            inFax.SentPort = aModem.Port
            inFax.SentDateTime = Now
            If inFax.Files = "" Then
                Finish(inFax, FaxLog.Failed, FaxError.FE_INVALID_FAXFILE)
            ElseIf inFax.FaxNumber.Trim = "" Then
                Finish(inFax, FaxLog.Failed, FaxError.FE_BAD_DIAL)
            Else
                inFax.RemoteID = inFax.FaxNumber
                inFax.Speed = LineSpeed
                inFax.FaxStatus = FaxManNet.FaxStatus.FS_PAGEDATA
                SaveFax(inFax)
            End If
        End Sub

        Private Shared Function OnLine(ByVal inFax As Fax) As Boolean
            Return inFax.Log = FaxLog.Queued AndAlso inFax.FaxStatus = FaxManNet.FaxStatus.FS_PAGEDATA
        End Function

        Private Sub HangUp(ByVal inFax As Fax)
            inFax.PagesSent = inFax.TotalPages
            inFax.PercentageComplete = 100
            Finish(inFax, FaxLog.Sent, FaxError.FE_OK)
        End Sub

        Private Sub Finish(ByVal inFax As Fax, ByVal inLog As FaxLog, ByVal inError As FaxError)
            inFax.Log = inLog
            inFax.FaxError = inError
            inFax.FaxStatus = If(inError = FaxError.FE_OK, FaxManNet.FaxStatus.FS_COMPLETE, FaxManNet.FaxStatus.FS_ERROR)
            SaveFax(inFax)
        End Sub

        Private Sub Watch(ByVal inState As Object)
            Dim aFaxes As New List(Of Fax)
            Try
                Process() ' a listening engine does the device's work each second
                SyncLock aGate
                    Using aLock As FileStream = Locked(), aStream As New FileStream(Changes, FileMode.OpenOrCreate, FileAccess.Read, FileShare.ReadWrite)
                        aStream.Position = aRead
                        aRead = aStream.Length
                        Using aReader As XmlReader = XmlReader.Create(aStream, New XmlReaderSettings With {.ConformanceLevel = ConformanceLevel.Fragment})
                            While aReader.MoveToContent() = XmlNodeType.Element
                                aFaxes.Add(CType(aSerializer.Deserialize(aReader), Fax))
                            End While
                        End Using
                    End Using
                End SyncLock
            Catch ex As Exception
            End Try
            aFaxes.ForEach(AddressOf Report)
        End Sub

        Private Sub Report(ByVal inFax As Fax)
            RaiseEvent FaxStatus(Me, New FaxEventArgs With {.Fax = inFax})
        End Sub

        ' The file "lastid" is both the lock between processes and the last fax id given out.
        Private Function Locked() As FileStream
            Dim aStream As New FileStream(Path.Combine(Folder, "lastid"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            For i As Integer = 1 To 100
                Try
                    aStream.Lock(0, 1)
                    Return aStream
                Catch ex As IOException
                    Thread.Sleep(100)
                End Try
            Next
            aStream.Dispose()
            Throw New IOException("The fax engine is busy.")
        End Function

        Private Function NextId(ByVal inLock As FileStream) As Integer
            inLock.Position = 0
            Dim aId As Integer = CInt(Val(New StreamReader(inLock).ReadToEnd())) + 1
            Dim aBytes As Byte() = Text.Encoding.ASCII.GetBytes(aId.ToString())
            inLock.SetLength(0)
            inLock.Position = 0
            inLock.Write(aBytes, 0, aBytes.Length)
            inLock.Flush()
            Return aId
        End Function

        Private Sub SaveFax(ByVal inFax As Fax)
            Dim aEntry As String = Path.Combine(aFaxFolder, inFax.FaxId & ".xml")
            Using aStream As FileStream = File.Create(aEntry & ".tmp")
                aSerializer.Serialize(aStream, inFax)
            End Using
            ReplaceFile(aEntry & ".tmp", aEntry)
            Record(inFax)
        End Sub

        ' Appends a change of a fax to the changes, under the lock.
        Private Sub Record(ByVal inFax As Fax)
            Using aStream As New FileStream(Changes, FileMode.Append, FileAccess.Write, FileShare.ReadWrite), aWriter As XmlWriter = XmlWriter.Create(aStream, aRecord)
                aSerializer.Serialize(aWriter, inFax)
            End Using
        End Sub

        Private ReadOnly Property Changes As String
            Get
                Return Path.Combine(Folder, "changes")
            End Get
        End Property

        Private Function LoadFax(ByVal inEntry As String) As Fax
            Try
                Using aStream As FileStream = File.OpenRead(inEntry)
                    Return CType(aSerializer.Deserialize(aStream), Fax)
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Private Function LoadFaxes() As List(Of Fax)
            Return Directory.GetFiles(aFaxFolder, "*.xml").Select(AddressOf LoadFax).Where(Function(f) f IsNot Nothing).OrderBy(Function(f) f.FaxId).ToList()
        End Function

        Friend Shared Sub ReplaceFile(ByVal inTemp As String, ByVal inFile As String)
            If File.Exists(inFile) Then File.Replace(inTemp, inFile, Nothing) Else File.Move(inTemp, inFile)
        End Sub

    End Class

End Namespace
