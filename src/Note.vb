' Note is one entry that XmlSerializer writes as a Note element, with ID as an attribute and Text
' as the element's content, so ID 1 with text A becomes an element with ID="1" holding A.
Imports System.Xml.Serialization
Imports System

<Serializable()> _
Public Class Note

    Private iId As Integer
    Private sText As String

    Public Sub New()
        Me.iId = 0
        Me.sText = String.Empty
    End Sub

    <XmlAttribute("ID")> _
    Public Property ID() As Integer
        Get
            Return iId
        End Get
        Set(ByVal value As Integer)
            iId = value
        End Set
    End Property

    <XmlText()> _
    Public Property Text() As String
        Get
            Return sText
        End Get
        Set(ByVal value As String)
            sText = value
        End Set
    End Property
End Class
