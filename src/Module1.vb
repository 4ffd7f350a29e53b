' Builds a MyData holding 26 notes, writes it to an XML file with XmlSerializer, can open that
' file through the shell, then reads it back into a fresh MyData and prints its version and notes.
' SerializeMyData and DeserializeMyData share one pattern: build the serializer from the object's
' runtime type, open a FileStream, and on any exception print its message and carry on. Reading
' back depends on the file that the serialization step wrote.
Imports System.Xml.Serialization
Imports System.IO
Imports System

Module Module1

    Sub Main()
        Dim oMyData     As MyData = Nothing
        Dim oNote       As Note = Nothing
        Dim oKey        As ConsoleKeyInfo = Nothing

        oMyData = New MyData()

        For i As Integer = 1 To 26
            oNote = New Note
            With oNote
                .ID = i
                ' Chr(64 + i) maps 1 to 26 onto the capital letters, so ID 1 gets "A" and ID 26
                ' gets "Z".
                .Text = Chr(64 + i)
            End With
            oMyData.Notes.Add(oNote)
        Next i

        Console.WriteLine("Starting serialization...")
        SerializeMyData(oMyData, "D:\Notes.xml")
        Console.WriteLine("Do you want to see XML file (y|n)?")
        ' Passing True keeps the pressed key from being echoed, and only a lowercase y opens the
        ' file.
        oKey = Console.ReadKey(True)
        ' UseShellExecute lets the system open the XML file with its associated program instead of
        ' trying to run it.
        If (oKey.KeyChar = "y") Then Process.Start(New ProcessStartInfo("D:\Notes.xml") With {.UseShellExecute = True})

        oMyData = Nothing
        oMyData = New MyData()

        Console.WriteLine("Starting deserialization...")
        Console.WriteLine("")
        ' If reading fails, the fresh MyData passed in comes back unchanged, so version 1.0 and no
        ' notes are printed.
        oMyData = DeserializeMyData(oMyData, "D:\Notes.xml")
        Console.WriteLine("Ready!")
        Console.WriteLine("")

        Console.WriteLine("Version: {0}", oMyData.Version)
        Console.WriteLine("Notes:")

        For Each oNote In oMyData.Notes
            Console.WriteLine("ID: {0}; Text: {1}", oNote.ID, oNote.Text)
        Next

        Console.WriteLine("")
        Console.WriteLine("Done!")
        Console.WriteLine("Press any key to exit.")
        Console.ReadKey()
    End Sub

    Private Sub SerializeMyData(obj As MyData, sFileName As String)

        Dim myXmlizer As XmlSerializer = Nothing
        Dim writer As FileStream = Nothing

        Try
            myXmlizer = New XmlSerializer(obj.GetType())
            writer = New FileStream(sFileName, FileMode.Create)
            myXmlizer.Serialize(writer, obj)
            writer.Close()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        Finally
            If Not writer Is Nothing Then writer.Close()
            writer = Nothing
            myXmlizer = Nothing
        End Try
    End Sub

    Private Function DeserializeMyData(obj As MyData, sFileName As String) As MyData

        Dim myXmlizer As XmlSerializer = Nothing
        Dim reader As FileStream = Nothing

        Try
            myXmlizer = New XmlSerializer(obj.GetType())
            reader = New FileStream(sFileName, FileMode.Open)
            obj = DirectCast(myXmlizer.Deserialize(reader), MyData)
            reader.Close()

        Catch ex As Exception
            Console.WriteLine(ex.Message)
        Finally
            If Not reader Is Nothing Then reader.Close()
            reader = Nothing
            myXmlizer = Nothing
        End Try

        Return obj
    End Function

End Module
