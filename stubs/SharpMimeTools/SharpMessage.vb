' Stand-in for anmar.SharpMimeTools (SharpMessage, SharpAttachment, SharpDecodeOptions), with the
' members the code calls; the MIME parsing and decoding are MimeKit's.
Namespace anmar.SharpMimeTools

    <Flags()> Public Enum SharpDecodeOptions
        None = 0
        AllowAttachments = 1
        AllowHtml = 2
        DecodeTnef = 4
        NamedAttachments = 8
    End Enum

    Public Class SharpMessage
        Public ReadOnly Property FromAddress As String
        Public ReadOnly Property Subject As String
        ''' <summary>Nothing unless AllowAttachments is set.</summary>
        Public ReadOnly Property Attachments As List(Of SharpAttachment)

        ''' <summary>Reads the message from inStream, which stays open.</summary>
        Public Sub New(ByVal inStream As Stream, ByVal inOptions As SharpDecodeOptions)
            Dim aMsg As MimeMessage = MimeMessage.Load(inStream)
            FromAddress = If(aMsg.From.Mailboxes.FirstOrDefault()?.Address, "")
            Subject = If(aMsg.Subject, "")
            If (inOptions And SharpDecodeOptions.AllowAttachments) = 0 Then Return
            Attachments = New List(Of SharpAttachment)
            ' An attachment is a part with disposition "attachment", or with NamedAttachments any
            ' part with a file name; with DecodeTnef a winmail.dat gives the files inside it.
            For Each aPart As MimePart In aMsg.BodyParts.OfType(Of MimePart)()
                If TypeOf aPart Is TnefPart AndAlso (inOptions And SharpDecodeOptions.DecodeTnef) <> 0 Then
                    Attachments.AddRange(CType(aPart, TnefPart).ExtractAttachments().OfType(Of MimePart)().Select(Function(p) New SharpAttachment(p)))
                ElseIf aPart.IsAttachment OrElse ((inOptions And SharpDecodeOptions.NamedAttachments) <> 0 AndAlso aPart.FileName <> "") Then
                    Attachments.Add(New SharpAttachment(aPart))
                End If
            Next
        End Sub
    End Class

    Public Class SharpAttachment
        Private ReadOnly aPart As MimePart

        ''' <summary>The file name Save writes to.</summary>
        Public Property Name As String

        Friend Sub New(ByVal inPart As MimePart)
            aPart = inPart
            Name = If(inPart.FileName, "")
        End Sub

        ''' <summary>Writes the decoded content to Name in inFolder; Nothing when the file exists and not inOverwrite.</summary>
        Public Function Save(ByVal inFolder As String, ByVal inOverwrite As Boolean) As FileInfo
            Dim aFile As New FileInfo(Path.Combine(inFolder, Name))
            If aFile.Exists AndAlso Not inOverwrite Then Return Nothing
            Using aOut As Stream = aFile.Create()
                aPart.Content.DecodeTo(aOut)
            End Using
            aFile.Refresh()
            Return aFile
        End Function
    End Class

End Namespace
