Imports System.Xml

Module Main
    Public Database As Database
    Public PlayerName As String
    Public Level As Integer

    Private ExitApp As Boolean

    ''' <summary>
    ''' Menu input goes through Val, so text that is not a number becomes 0 and matches no case.
    ''' </summary>
    Private Sub DoAction(ByVal ActionID As Integer)
        Select Case ActionID
            Case 1
                GameLoop()
            Case 2
                PlayerName = InquireUser(" - Please state your name: ")
            Case 3
                ExitApp = True
        End Select
    End Sub

    Public Function FindByLevel(ByVal nLevel As Integer) As Collection
        FindByLevel = New Collection
        For Each question In Database.Questions
            If question.Level = nLevel Then FindByLevel.Add(question)
        Next
    End Function

    Public Sub PrintQuestion(ByVal oQuestion As Question)
        Console.WriteLine()
        ' Level is 0-based and Collection is 1-based, so Level + 1 is the amount already held:
        ' entry 1 before the first question.
        Console.WriteLine("Question " & Level + 1 & ", " & oQuestion.Title & _
          ". Current money: " & Database.MoneyList.Item(Level + 1) & Database.MoneyCurrency)
        Console.WriteLine(" - " & oQuestion.Description)
        For i = 0 To oQuestion.AnswerCount
            Console.WriteLine("   " & oQuestion.AnswersID(i) & ". " & oQuestion.AnswersText(i))
        Next
        Console.WriteLine("   (Press 1 to use a tool, 2 to give up.)")
    End Sub

    Public Sub ToolDialog(ByVal oQuestion As Question)
        Console.WriteLine(" - What tool do you want to use?")
        Dim counter As Integer
        ' Used tools are still counted, so the chosen number minus one is always the tool index.
        For Each oTool In Database.Tools.ToolDescription
            counter += 1
            If Database.Tools.ToolUnavailable(counter - 1) = False Then 'The tool may not have been used
                Console.WriteLine("   " & counter & ". " & oTool)
            End If
        Next
        Console.WriteLine(Database.Tools.ExecuteTool(Convert.ToInt32(Val(InquireUser("Choose one: "))) - 1, oQuestion))
    End Sub

    Public Sub GameLoop()
        Dim Random As New Random
        Level = 0 'Initialise Level (the 0-based "checkpoint/zone" the player is in) to 0.

        While Level <= Database.MoneyList.Count
            'Find all the questions for the current Level.
            Dim Possibilities As Collection = FindByLevel(Level)
            If Possibilities.Count <= 0 Then 'Should not be reached. Used to debug faulty database entries but designed as a fallback.
                Level = Database.MoneyList.Count - 1 'The highest possible number.
                GameEnd("Congratulations! You won!") 'Go to the fallback End
                Exit Sub
            End If

            ' NextDouble * (Count - 1) + 1 rounds to an index from 1 to Count, e.g. Count 3 gives
            ' 1.0 to just under 3.0.
            Dim CurrentQuestion As Question = Possibilities.Item(Convert.ToInt32(Random.NextDouble * (Possibilities.Count - 1) + 1)) 'Select a random question from the ones available.

            PrintQuestion(CurrentQuestion)
            Dim CurrentAnswer As String, bEnd As Boolean

            Do
                CurrentAnswer = GetAnswer(bEnd, CurrentQuestion) 'Get their user input, should they not request to end the game.
                'The game should end as a result.
                If bEnd = True Then Exit Sub
            Loop Until InquireUser("Is that your final answer (Y, N)? ").ToUpper = "Y"

            'Now the answer is in and confirmed. Is it right?
            If CurrentAnswer = CurrentQuestion.AnswersSolution Then
                ' Item(Level + 2) is the amount after this answer: at Level 0 it is entry 2.
                Console.WriteLine("Correct! You now have " & Database.MoneyList.Item(Level + 2) & Database.MoneyCurrency)
            Else
                'The answer is incorrect.
                GameEnd("Incorrect, I'm afraid! The answer was " & CurrentQuestion.AnswersSolution, True)
                Exit Sub
            End If
            Level += 1 'Increment the level.
        End While
    End Sub

    ''' <summary>
    ''' Option 1 opens the lifelines and asks again. Option 2 gives up and sets bEnd. Any other
    ''' text, even empty, is taken as the answer.
    ''' </summary>
    Function GetAnswer(ByRef bEnd As Boolean, ByVal currentQuestion As Question) As String
        Do
            Dim proposedAnswer As String = InquireUser("What's your answer: ")
            Select Case proposedAnswer
                Case "1"
                    ToolDialog(currentQuestion)
                Case "2"
                    GameEnd("A wise choice. The answer was " & currentQuestion.AnswersSolution & ".")
                    bEnd = True
                    Return ""
                Case Else
                    Return proposedAnswer 'Return that answer, as it is valid.
            End Select
        Loop
    End Function

    Public Sub GameEnd(Optional ByVal Text As String = "Congratulations! You won!", Optional ByVal bLost As Boolean = False)
        ' GameLoop passes bLost as True only on a wrong answer. The amount then drops to a
        ' guaranteed one; giving up keeps what is held.
        Dim moneycount As Integer = Database.MoneyList.Item(Level + 1) 'Initialise variable moneycount with the (reached) money.
        If bLost Then
            'Was it a Guaranteed amount? Else bring the closest guaranteed amount there, or 0 below the first one.
            Dim closest As Integer = FindClosest(Database.MoneyGuaranteed, moneycount)
            moneycount = If(closest = 0, 0, Database.MoneyGuaranteed.Item(closest))
        End If
        Console.WriteLine(Text & " You got " & moneycount & Database.MoneyCurrency & ".")
        Console.WriteLine(Environment.NewLine)
    End Sub

    ''' <summary>
    ''' Returns the 1-based index of the last entry not above Find, or Count if none is above.
    ''' Entries must be ascending, e.g. {1000, 32000} with 5000 gives 1.
    ''' </summary>
    Public Function FindClosest(ByVal refColl As Collection, ByVal Find As Integer) As Integer
        For i = 1 To refColl.Count
            If refColl.Item(i) > Find Then Return i - 1
        Next
        Return refColl.Count
    End Function

    Public Sub MenuLoop()
        While Not ExitApp
            ' Runs before every menu, so each game starts with all lifelines available.
            Database.Tools.NewGame()
            Console.WriteLine("What would you like to do, " & PlayerName & "?")
            Console.WriteLine(" - 1: Start a new game")
            Console.WriteLine(" - 2: Edit your name")
            Console.WriteLine(" - 3: Exit")
            DoAction(Convert.ToInt32(Val(InquireUser("Choose one: "))))
        End While
    End Sub

    Public Function InquireUser(ByVal sQuestion As String) As String
        Console.Write(sQuestion)
        Return Console.ReadLine
    End Function

    Sub Main()
        Database = New Database(System.Environment.CurrentDirectory & "/Data/Database.xml")

        Console.WriteLine("Welcome to Millionaire!")
        DoAction(2)

        MenuLoop()
    End Sub


End Module
