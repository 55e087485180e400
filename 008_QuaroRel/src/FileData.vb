''' <summary>
''' Holds one file's identifier, name, raw bytes and size as freely settable properties, with no
''' validation and no link between them.
''' </summary>
Public Class FileData
    Private aOID As Long = -1
    Public Property OID() As Long
        Get
            Return aOID
        End Get
        Set(ByVal Value As Long)
            aOID = Value
        End Set
    End Property

    Private aFileName As String = ""
    Public Property FileName() As String
        Get
            Return aFileName
        End Get
        Set(ByVal Value As String)
            aFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as Nothing, so readers must handle a missing array; the setter keeps the caller's
    ''' array reference.
    ''' </summary>
    Private aFileContent As Byte()
    Public Property FileContent() As Byte()
        Get
            Return aFileContent
        End Get
        Set(ByVal Value As Byte())
            aFileContent = Value
        End Set
    End Property


    ''' <summary>
    ''' Defaults to 0 and is never computed from FileContent, so it can differ from the array's
    ''' length.
    ''' </summary>
    Private aFileSize As Long = 0
    Public Property FileSize() As Long
        Get
            Return aFileSize
        End Get
        Set(ByVal Value As Long)
            aFileSize = Value
        End Set
    End Property

End Class
