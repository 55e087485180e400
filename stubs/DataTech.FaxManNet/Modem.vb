' Stand-in for the fax engine's Modem and Modems (DataTech.FaxManNet): the device's two virtual
' lines, ports 1 and 2, with their settings kept in modems.xml in the engine's folder.
Imports System.IO
Imports System.Xml.Serialization

Namespace DataTech.FaxManNet

    Public Class Modem
        Public Property Port As Integer
        Public Property IsClass1 As Boolean = True
        Public Property IsClass10 As Boolean
        Public Property IsClass2 As Boolean = True
        Public Property IsClass20 As Boolean
        Public Property IsClass21 As Boolean
        Public Property Send As Boolean = True
        Public Property Receive As Boolean = True
        Public Property Init As String = "ATZ"
        Friend Owner As Modems

        ''' <summary>Stores this modem's settings.</summary>
        Public Sub Update()
            Owner.Save()
        End Sub
    End Class

    Public Class Modems
        Implements IEnumerable(Of Modem)

        Friend Const Lines As Integer = 2
        Private ReadOnly aFM As FaxMan
        Private aList As List(Of Modem)

        Friend Sub New(ByVal inFM As FaxMan)
            aFM = inFM
            If File.Exists(FilePath) Then
                Using aStream As FileStream = File.OpenRead(FilePath)
                    aList = CType(New XmlSerializer(GetType(List(Of Modem))).Deserialize(aStream), List(Of Modem))
                End Using
            Else
                aList = Detect()
            End If
            For Each aModem As Modem In aList
                aModem.Owner = Me
            Next
        End Sub

        Private ReadOnly Property FilePath As String
            Get
                Return Path.Combine(aFM.Folder, "modems.xml")
            End Get
        End Property

        ''' <summary>
        ''' Detect probes no hardware: this stub always returns the same two lines, on ports 1 and
        ''' 2, with default settings, while the real engine looks for the modems that are actually
        ''' attached.
        ''' </summary>
        Private Function Detect() As List(Of Modem)
            Dim aFound As New List(Of Modem)
            For i As Integer = 1 To Lines
                aFound.Add(New Modem With {.Port = i, .Owner = Me})
            Next
            Return aFound
        End Function

        Friend Sub Save()
            Dim aTemp As String = FilePath & ".tmp"
            Using aStream As FileStream = File.Create(aTemp)
                Dim aSerializer As New XmlSerializer(GetType(List(Of Modem)))
                aSerializer.Serialize(aStream, aList)
            End Using
            FaxMan.ReplaceFile(aTemp, FilePath)
        End Sub

        ''' <summary>The modem on a port, or Nothing.</summary>
        Public Function Port(ByVal inPort As Integer) As Modem
            Return aList.Find(Function(m) m.Port = inPort)
        End Function

        Public Sub Remove(ByVal inPort As Integer)
            aList.RemoveAll(Function(m) m.Port = inPort)
            Save()
        End Sub

        ''' <summary>Finds the device's lines again with default settings, stores them and raises ModemDetectCompleted.</summary>
        Public Sub AutoDetect()
            aList = Detect()
            Save()
            aFM.OnModemDetectCompleted()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Modem) Implements IEnumerable(Of Modem).GetEnumerator
            Return aList.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return aList.GetEnumerator()
        End Function
    End Class

End Namespace
