' Wraps one question element and reads every field from it on each property access; nothing is
' cached. Title, Description and Level come from the text of child elements. AnswerCount and
' AnswersSolution come from attributes of the answers element. AnswersID and AnswersText index the
' answer elements from zero. Tool gathers the texts stored for one tool id under the tools
' element.
Imports System.Xml

Public Class Question
    Private pQuestion As XmlElement
    'Keeps the question element from the loaded Data\Database.xml.
    Sub New(ByVal QuestionElement As XmlElement)
        pQuestion = QuestionElement
    End Sub

    'The other properties output the relevant text of the Title, Description, Level and other such tags
    Public ReadOnly Property Title() As String
        Get
            Return pQuestion("title").InnerText
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Return pQuestion("description").InnerText
        End Get
    End Property
    Public ReadOnly Property Level() As Integer
        Get
            ' The text is converted implicitly to Integer, so non-numeric text throws when the
            ' property is read.
            Return pQuestion("level").InnerText
        End Get
    End Property
    Public ReadOnly Property AnswerCount() As Integer
        Get
            ' The value is taken from the attribute as written and is not counted from the answer
            ' elements.
            Return pQuestion("answers").Attributes("count").Value
        End Get
    End Property
    Public ReadOnly Property AnswersSolution() As String
        Get
            Return pQuestion("answers").Attributes("solution").Value
        End Get
    End Property

    Public ReadOnly Property AnswersID(ByVal Index As Integer) As String
        Get
            ' GetElementsByTagName searches all descendants in document order, so Index 0 is the
            ' first answer element.
            Return pQuestion("answers").GetElementsByTagName("answer").Item(Index).Attributes("id").Value
        End Get
    End Property
    ''' <summary>
    ''' As the default property, question(i) is the same as question.AnswersText(i).
    ''' </summary>
    Default Public ReadOnly Property AnswersText(ByVal Index As Integer) As String
        Get
            Return pQuestion("answers").GetElementsByTagName("answer").Item(Index).InnerText
        End Get
    End Property

    Public ReadOnly Property Tool(ByVal ToolID As Integer) As Collection
        Get
            Dim ReturnColl As New Collection
            ' The first tools child whose id attribute parses to ToolID returns the texts of all
            ' its children in order. If none match, the Get ends without a Return and yields
            ' Nothing.
            For Each oNode As XmlElement In pQuestion("tools").ChildNodes
                If Convert.ToInt32(oNode.Attributes("id").Value) = ToolID Then
                    For Each TextNode As XmlElement In oNode.ChildNodes
                        ReturnColl.Add(TextNode.InnerText)
                    Next
                    Return ReturnColl
                End If
            Next
        End Get
    End Property

End Class
