' Stand-in for the COM interop types CDO.Message and CDO.IBodyPart (Collaboration Data Objects),
' with the members the code calls; parsing and writing the MIME text is MimeKit's.
Namespace CDO

    Public Class IBodyPart
        Public ReadOnly Property Charset As String

        Friend Sub New(ByVal inCharset As String)
            Charset = inCharset
        End Sub
    End Class

    Public Class Message
        Private aMsg As New MimeMessage()

        Public Property AutoGenerateTextBody As Boolean = True
        Public Property MimeFormatted As Boolean = True

        ''' <summary>The message as MIME text; text written to it and flushed replaces the message.</summary>
        Public Function GetStream() As ADODB.Stream
            Dim aOut As New MemoryStream()
            aMsg.WriteTo(aOut)
            Return New ADODB.Stream(Encoding.UTF8.GetString(aOut.ToArray()), AddressOf Load)
        End Function

        Private Sub Load(ByVal inText As String)
            aMsg = MimeMessage.Load(New MemoryStream(Encoding.UTF8.GetBytes(inText)))
        End Sub

        Public Property From As String
            Get
                Return Render(aMsg.From)
            End Get
            Set(ByVal value As String)
                Assign(aMsg.From, value)
            End Set
        End Property

        Public Property [To] As String
            Get
                Return Render(aMsg.To)
            End Get
            Set(ByVal value As String)
                Assign(aMsg.To, value)
            End Set
        End Property

        Public Property CC As String
            Get
                Return Render(aMsg.Cc)
            End Get
            Set(ByVal value As String)
                Assign(aMsg.Cc, value)
            End Set
        End Property

        Public Property BCC As String
            Get
                Return Render(aMsg.Bcc)
            End Get
            Set(ByVal value As String)
                Assign(aMsg.Bcc, value)
            End Set
        End Property

        Public Property Subject As String
            Get
                Return If(aMsg.Subject, "")
            End Get
            Set(ByVal value As String)
                aMsg.Subject = value
            End Set
        End Property

        Public ReadOnly Property TextBody As String
            Get
                Return If(aMsg.TextBody, "")
            End Get
        End Property

        ''' <summary>Setting it makes the body this HTML, with a text part made from it when AutoGenerateTextBody.</summary>
        Public Property HTMLBody As String
            Get
                Return If(aMsg.HtmlBody, "")
            End Get
            Set(ByVal value As String)
                Dim aBody As New BodyBuilder With {.HtmlBody = value}
                If AutoGenerateTextBody Then aBody.TextBody = HtmlText(value)
                aMsg.Body = aBody.ToMessageBody()
            End Set
        End Property

        ''' <summary>The plain text part (its charset, us-ascii as MIME's default).</summary>
        Public ReadOnly Property TextBodyPart As IBodyPart
            Get
                Dim aPart As TextPart = aMsg.BodyParts.OfType(Of TextPart)().FirstOrDefault(Function(p) p.IsPlain)
                Return New IBodyPart(If(aPart?.ContentType.Charset, "us-ascii"))
            End Get
        End Property

        ' The text of an HTML body: its character data, a line break after each br, p, div, tr and li.
        Private Shared Function HtmlText(ByVal inHtml As String) As String
            Dim aText As New StringBuilder()
            Dim aToken As HtmlToken = Nothing
            Dim aTokenizer As New HtmlTokenizer(New StringReader(inHtml)) With {.DecodeCharacterReferences = True}
            While aTokenizer.ReadNextToken(aToken)
                If aToken.Kind = HtmlTokenKind.Data Then aText.Append(CType(aToken, HtmlDataToken).Data)
                If aToken.Kind = HtmlTokenKind.Tag AndAlso {"br", "p", "div", "tr", "li"}.Contains(CType(aToken, HtmlTagToken).Name.ToLowerInvariant()) Then aText.AppendLine()
            End While
            Return aText.ToString()
        End Function

        ' CDO's form of an address list: "name" <addr>, or <addr> without a name.
        Private Shared Function Render(ByVal inList As InternetAddressList) As String
            Return String.Join(", ", inList.Mailboxes.Select(Function(m) If(m.Name = "", "", """" & m.Name & """ ") & "<" & m.Address & ">"))
        End Function

        Private Shared Sub Assign(ByVal inList As InternetAddressList, ByVal inValue As String)
            inList.Clear()
            If inValue <> "" Then inList.AddRange(InternetAddressList.Parse(inValue))
        End Sub
    End Class

End Namespace
