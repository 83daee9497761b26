' Loads the XML document once in the constructor and exposes its contents as public fields. The
' fields are a list of Question objects from database/questions, two collections of money strings
' split by element name under database/moneylist, the currency attribute of that element, and a
' Tools object built from database/tools. Loading runs in order: the document first, then
' questions, then money, then tools.
Imports System.Xml

Public Class Database
    Private DomDatabase As XmlDocument
    Public Questions As List(Of Question)

    Public MoneyGuaranteed, MoneyList As Collection
    Public MoneyCurrency As String

    Public Tools As Tools

    Sub New(ByVal DataPath As String)
        ' The list must exist before LoadQuestions runs, because that method only appends to it.
        Questions = New List(Of Question)

        DomDatabase = New XmlDocument()
        DomDatabase.Load(DataPath)

        LoadQuestions()
        LoadMoney()

        Tools = New Tools(DomDatabase.SelectSingleNode("database/tools"))
    End Sub

    Private Sub LoadMoney()
        MoneyGuaranteed = New Collection
        MoneyList = New Collection

        Dim nodeMoney As XmlElement = DomDatabase.SelectSingleNode("database/moneylist")
        ' Elements with other names are skipped. Values stay strings in document order, and the
        ' Collection is 1-based, so the first value element is item 1.
        For Each oNode As XmlElement In nodeMoney.ChildNodes
            Select Case oNode.Name
                Case "value"
                    MoneyList.Add(oNode.InnerText)
                Case "guarenteed"
                    MoneyGuaranteed.Add(oNode.InnerText)
            End Select

        Next
        Me.MoneyCurrency = nodeMoney.Attributes("currency").Value
    End Sub

    Private Sub LoadQuestions()
        Dim nodeBase As XmlElement
        nodeBase = DomDatabase.SelectSingleNode("database/questions")

        Dim oNode As XmlElement
        ' Each child element becomes one Question that wraps that element.
        For Each oNode In nodeBase.ChildNodes
            Questions.Add(New Question(oNode))
        Next
    End Sub


End Class
