' Holds tool descriptions and per-game used flags. NewGame must run before ExecuteTool, because it
' allocates the flag array. ExecuteTool rejects unknown or used ids. Id 0 reports two wrong answer
' ids, while ids 1 and 2 return a random stored text for the question. Each of these marks the
' tool used.
Imports System.Xml

Public Class Tools
    Public ToolUnavailable() As Boolean
    Public ToolDescription As List(Of String)

    Sub New(ByVal ToolsElement As XmlElement)
        ToolDescription = New List(Of String)

        For Each oNode As XmlElement In ToolsElement.ChildNodes
            ToolDescription.Add(oNode.InnerText)
        Next
    End Sub
    Sub NewGame()
        ' ReDim without Preserve creates a fresh array for indices 0 to 2, all False, which clears
        ' earlier use.
        ReDim ToolUnavailable(2)
    End Sub

    Function ExecuteTool(ByVal ToolID As Integer, ByVal oQuestion As Question) As String
        Dim Random As New Random

        Try
            ' An id outside 0 to 2 throws on indexing, and that is reported as no such tool.
            If ToolUnavailable(ToolID) = True Then Return "You've already used this tool."
        Catch
            Return "No such tool!"
        End Try

        Select Case ToolID
            Case 0 'Fifty-Fifty
                Dim possibilities As New Collection
                ' Collects every answer id that differs from the solution.
                For i = 0 To oQuestion.AnswerCount
                    If Not oQuestion.AnswersID(i) = oQuestion.AnswersSolution Then possibilities.Add(oQuestion.AnswersID(i))
                Next

                Do Until possibilities.Count <= 2
                    ' NextDouble*(Count-1)+1 gives a 1-based position; with 3 items, 0.6 gives
                    ' 2.2, which rounds to 2.
                    possibilities.Remove(Convert.ToInt32(Random.NextDouble * (possibilities.Count - 1) + 1))
                Loop
                ToolUnavailable(ToolID) = True

                Return "Answer " & possibilities(1) & " and " & possibilities(2) & " is wrong."
            Case 1, 2 'Ask a Friend, Ask the Audience
                Dim texts As Collection = oQuestion.Tool(ToolID)
                ToolUnavailable(ToolID) = True

                ' Only id 1 gets the friend prefix; the text is picked with the same 1-based
                ' random formula.
                Return IIf(ToolID = 1, "A friend says: ", "") & texts(Convert.ToInt32(Random.NextDouble * (texts.Count - 1) + 1))
        End Select
    End Function

End Class
