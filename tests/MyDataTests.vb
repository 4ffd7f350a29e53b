Imports System.IO
Imports System.Xml.Serialization
Imports Xunit

Public Class MyDataTests

    Private Shared Function NewNote(id As Integer, text As String) As Note
        Return New Note With {.ID = id, .Text = text}
    End Function

    <Fact>
    Public Sub NotesCollectionAddsIndexesAndRemovesOnlyValidIndexes()
        ' Indexing is zero-based by position, so after three adds the item at index 1 is the
        ' second note, "B".
        Dim notes As New MyData.NotesCollection()
        notes.Add(NewNote(1, "A"))
        notes.Add(NewNote(2, "B"))
        notes.Add(NewNote(3, "C"))
        Assert.Equal("B", notes(1).Text)

        ' Remove takes a position, not an ID. Removing index 1 drops "B", and the later item
        ' shifts down, so "C" becomes index 1.
        notes.Remove(1)
        Assert.Equal(2, notes.Count)
        Assert.Equal("C", notes(1).Text)

        ' Console output is redirected into a StringWriter so the error messages that Remove
        ' prints can be checked.
        Dim printed As New StringWriter()
        Dim console As TextWriter = System.Console.Out
        System.Console.SetOut(printed)
        Try
            ' With two items, -1 and 2 (equal to Count) are both out of range, so each call should
            ' print one message and change nothing.
            notes.Remove(-1)
            notes.Remove(2)
        Finally
            System.Console.SetOut(console)
        End Try
        Assert.Equal({"Index not valid!", "Index not valid!"},
                     printed.ToString().Split(Environment.NewLine, StringSplitOptions.RemoveEmptyEntries))
        Assert.Equal(2, notes.Count)
    End Sub

    <Fact>
    Public Sub XmlWritesNotesAsAttributeAndTextAndKeepsTheDefaultVersion()
        Dim serializer As New XmlSerializer(GetType(MyData))
        Dim data As New MyData()
        data.Notes.Add(NewNote(7, "G"))
        Dim written As New StringWriter()
        serializer.Serialize(written, data)
        ' The ID is written as an attribute and the text as the element's content.
        Assert.Contains("<Note ID=""7"">G</Note>", written.ToString())

        Dim read As MyData = DirectCast(serializer.Deserialize(
            New StringReader("<MyData><Notes><Note ID=""2"">B</Note></Notes></MyData>")), MyData)
        ' The input XML has no Version element, so "1.0" must come from the object's own default
        ' rather than from the file.
        Assert.Equal("1.0", read.Version)
        Assert.Equal(2, read.Notes(0).ID)
        Assert.Equal("B", read.Notes(0).Text)
    End Sub

End Class
