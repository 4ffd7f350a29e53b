Imports System.Xml.Serialization
Imports System.Collections

<Serializable()> _
<XmlRoot("MyData")> _
Public Class MyData

    ' // Members
    Private oNotes As NotesCollection
    Private sVersion As String

    ''' <summary>
    ''' A file without a Version element leaves the default "1.0" in place after reading.
    ''' </summary>
    Public Sub New()
        oNotes = New NotesCollection
        sVersion = "1.0"
    End Sub

    ' // Adding a Version to MyData
    <XmlElement("Version")> _
    Public Property Version As String
        Get
            Return sVersion
        End Get
        Set(value As String)
            sVersion = value
        End Set
    End Property

    ' // Adding a Notes to MyData
    <XmlArray("Notes"), _
    XmlArrayItem("Note", GetType(Note))> _
    Public ReadOnly Property Notes() As NotesCollection
        Get
            ' Having no setter, this collection is filled by the serializer through Add, so the
            ' constructor must create it.
            Return Me.oNotes
        End Get
    End Property

    ' // Creating a collection of Note objects
    Public Class NotesCollection
        Inherits CollectionBase

        Public Sub Add(ByVal oNote As Note)
            Me.List.Add(oNote)
        End Sub

        'Define a Remove sub  
        Public Sub Remove(ByVal index As Integer)
            ' // Check whether the index is in range
            ' // If index is out of range, a message is displayed
            If index > Count - 1 Or index < 0 Then
                Console.WriteLine("Index not valid!")
            Else
                ' // Call the removal of the list
                List.RemoveAt(index)
            End If
        End Sub

        ''' <summary>
        ''' XmlSerializer requires this Integer indexer and Add to share the Note type.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As Note
            Get
                Return DirectCast(List(index), Note)
            End Get
        End Property
    End Class
End Class
