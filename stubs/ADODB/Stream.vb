' Stand-in for the COM interop type ADODB.Stream (ActiveX Data Objects), as CDO.Message.GetStream
' hands it out: it holds the message's text; Flush gives what was written back to the message.
Namespace ADODB

    Public Enum StreamTypeEnum
        adTypeBinary = 1
        adTypeText = 2
    End Enum

    Public Enum StreamWriteEnum
        adWriteChar = 0
        adWriteLine = 1
    End Enum

    Public Class Stream
        Private aText As String
        Private aPos As Integer
        Private aOnFlush As Action(Of String)

        Public Property Type As StreamTypeEnum = StreamTypeEnum.adTypeText

        ''' <summary>A stream over inText at position 0; Flush passes the whole text to inOnFlush.</summary>
        Public Sub New(ByVal inText As String, ByVal inOnFlush As Action(Of String))
            aText = inText
            aOnFlush = inOnFlush
        End Sub

        ''' <summary>Writes at the current position; the text ends after what was written.</summary>
        Public Sub WriteText(ByVal Data As String, Optional ByVal Options As StreamWriteEnum = StreamWriteEnum.adWriteChar)
            aText = aText.Substring(0, aPos) & Data & If(Options = StreamWriteEnum.adWriteLine, vbCrLf, "")
            aPos = aText.Length
        End Sub

        ''' <summary>Reads NumChars characters (all when -1) from the current position.</summary>
        Public Function ReadText(Optional ByVal NumChars As Integer = -1) As String
            Dim aCount As Integer = aText.Length - aPos
            If NumChars >= 0 AndAlso NumChars < aCount Then aCount = NumChars
            ReadText = aText.Substring(aPos, aCount)
            aPos += aCount
        End Function

        Public Sub Flush()
            If aOnFlush IsNot Nothing Then aOnFlush(aText)
        End Sub

        Public Sub Close()
            aOnFlush = Nothing
        End Sub
    End Class

End Namespace
