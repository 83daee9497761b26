''' <summary>
''' Drives the Main module as Sub Main does, through typed lines and the console's output. The
''' module and the console are shared, so all tests stay in this one class and never run in parallel.
''' </summary>
Public Class GameTests
    ' Three levels whose solutions are A, B and C; every friend and audience text names the solution.
    Private Shared Function QuestionXml(level As Integer, solution As String) As String
        Return $"<question><title>T{level}</title><description>D{level}</description><level>{level}</level>" &
            $"<answers count=""3"" solution=""{solution}""><answer id=""A"">a</answer><answer id=""B"">b</answer>" &
            "<answer id=""C"">c</answer><answer id=""D"">d</answer></answers>" &
            $"<tools><tool id=""1""><text>Friend thinks {solution}</text><text>Friend guesses {solution}</text></tool>" &
            $"<tool id=""2""><text>Audience votes {solution}</text></tool></tools></question>"
    End Function

    Private Shared ReadOnly Sections As String() = {
        "<questions>" & QuestionXml(0, "A") & QuestionXml(1, "B") & QuestionXml(2, "C") & "</questions>",
        "<moneylist currency=""$""><value>0</value><value>100</value><value>500</value><value>1000</value>" &
            "<guarenteed>0</guarenteed><guarenteed>100</guarenteed><guarenteed>1000</guarenteed></moneylist>",
        "<tools><tool>Fifty-Fifty</tool><tool>Ask a Friend</tool><tool>Ask the Audience</tool></tools>"}

    ''' <summary>
    ''' Each call makes a new temporary directory, so variant databases never overwrite one another
    ''' or the shared one, and the parts are joined in the order given.
    ''' </summary>
    Private Shared Function WriteDatabase(parts As IEnumerable(Of String)) As String
        Dim directory = IO.Directory.CreateTempSubdirectory().FullName
        IO.Directory.CreateDirectory(directory & "/Data")
        IO.File.WriteAllText(directory & "/Data/Database.xml", "<database>" & String.Concat(parts) & "</database>")
        Return directory
    End Function

    ''' <summary>
    ''' Built once and shared by every test that plays on the three-level database.
    ''' </summary>
    Private Shared ReadOnly GameDirectory As String = WriteDatabase(Sections)

    Private Shared Function Play(directory As String, ParamArray lines As String()) As String
        Environment.CurrentDirectory = directory
        ' ExitApp is a private shared field of the module, so an earlier Play leaves it set; it is
        ' cleared here before Main runs again.
        GetType(Main).GetField("ExitApp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, False)
        Dim output As New IO.StringWriter
        ' Every script ends with "3" at the menu so that Main returns before the scripted lines
        ' run out.
        Console.SetIn(New IO.StringReader(String.Join(Environment.NewLine, lines)))
        Console.SetOut(output)
        Main.Main()
        Return output.ToString
    End Function

    <Fact>
    Public Sub StartLoadsTheShippedDatabaseAsksTheNameAndRunsTheMenu()
        ' "x" is not a menu choice, so Ann's menu shows twice, then "2" renames her to Bob and "3"
        ' quits.
        Dim output = Play(AppContext.BaseDirectory, "Ann", "x", "2", "Bob", "3")

        Assert.StartsWith("Welcome to Millionaire!", output)
        Assert.Equal(2, Regex.Matches(output, "What would you like to do, Ann\?").Count)
        Assert.Single(Regex.Matches(output, "What would you like to do, Bob\?"))
        ' Levels must run from 0 with no gaps, one per money value after the first: the shipped
        ' list of n values needs levels 0 to n - 2.
        Assert.Equal(Enumerable.Range(0, Main.Database.MoneyList.Count - 1), Main.Database.Questions.Select(Function(q) q.Level).Distinct().OrderBy(Function(l) l))
        For Each question In Main.Database.Questions
            ' Ids 0 to AnswerCount are read, so AnswerCount is the last index, as in QuestionXml's
            ' count 3 over four answers.
            Assert.Contains(question.AnswersSolution, Enumerable.Range(0, question.AnswerCount + 1).Select(Function(i) question.AnswersID(i)))
            Assert.NotEmpty(question.Tool(1))
            Assert.NotEmpty(question.Tool(2))
        Next
    End Sub

    <Fact>
    Public Sub GameIsWonAfterTheLastLevel()
        ' The "N" turns down the first "A", so the answer prompt appears four times for three
        ' questions.
        Dim output = Play(GameDirectory, "Ann", "1", "A", "N", "A", "Y", "B", "Y", "C", "Y", "3")

        Assert.Equal(4, Regex.Matches(output, "What's your answer: ").Count)
        Assert.Contains("Correct! You now have 100$", output)
        Assert.Contains("Correct! You now have 500$", output)
        Assert.Contains("Correct! You now have 1000$" & Environment.NewLine & "Congratulations! You won! You got 1000$.", output)
    End Sub

    <Fact>
    Public Sub GameEndsAtTheGuaranteedAmountOnAWrongAnswerAndWithTheAmountHeldOnGivingUp()
        ' Wrong at the third question while holding 500, the game pays the guaranteed 100; in the
        ' next script "2" at the answer prompt gives up and keeps 500.
        Assert.Contains("Incorrect, I'm afraid! The answer was C You got 100$.",
                        Play(GameDirectory, "Ann", "1", "A", "Y", "B", "Y", "D", "Y", "3"))
        Assert.Contains("A wise choice. The answer was C. You got 500$.",
                        Play(GameDirectory, "Ann", "1", "A", "Y", "B", "Y", "2", "3"))
        ' With the 0 guarantee removed, only 100 and 1000 remain, yet a wrong first answer still
        ' pays 0$.
        Dim noneGuaranteedAtFirst = WriteDatabase(Sections.Select(Function(section) section.Replace("<guarenteed>0</guarenteed>", "")))
        Assert.Contains("Incorrect, I'm afraid! The answer was A You got 0$.", Play(noneGuaranteedAtFirst, "Ann", "1", "D", "Y", "3"))
    End Sub

    <Fact>
    Public Sub LifelinesAreUsedOncePerGame()
        ' "1" at the answer prompt opens the tools, "9" is no tool, "2" gives up, and the second
        ' "1" at the menu starts a new game, whose first tool dialog is dialogs(4).
        Dim output = Play(GameDirectory, "Ann", "1", "1", "1", "1", "1", "1", "9", "2", "1", "1", "1", "2", "3")
        Dim dialogs = output.Split("What tool do you want to use?")

        Dim halves = Regex.Matches(output, "Answer ([A-D]) and ([A-D]) is wrong\.")
        Assert.Equal(2, halves.Count)
        For Each half As Match In halves
            Assert.NotEqual(half.Groups(1).Value, half.Groups(2).Value)
            ' At level 0 the solution is A, so neither half may name A, and the two named answers
            ' must differ.
            Assert.DoesNotContain("A", {half.Groups(1).Value, half.Groups(2).Value})
        Next
        ' dialogs(2) is the second tool dialog of the first game: Fifty-Fifty is no longer listed,
        ' yet choosing it still gives a message.
        Assert.DoesNotContain("1. Fifty-Fifty", dialogs(2))
        Assert.Contains("You've already used this tool.", dialogs(2))
        Assert.Contains("No such tool!", dialogs(3))
        Assert.Contains("1. Fifty-Fifty", dialogs(4))
    End Sub

    <Fact>
    Public Sub AskAFriendQuotesTheFriendAndAskTheAudienceGivesTheVotes()
        Dim output = Play(GameDirectory, "Ann", "1", "1", "2", "1", "3", "2", "3")

        ' The friend has two texts and either may be picked, hence the alternation.
        Assert.Matches("Choose one: A friend says: Friend (thinks|guesses) A" & Environment.NewLine, output)
        Assert.Contains("Choose one: Audience votes A" & Environment.NewLine, output)
    End Sub

    <Fact>
    Public Sub DatabaseLackingASectionThrowsAtConstruction()
        ' Dropping any one of the three sections makes the constructor throw.
        For Each missing In Sections
            Dim directory = WriteDatabase(Sections.Where(Function(section) section IsNot missing))
            Assert.Throws(Of NullReferenceException)(Function() New Database(directory & "/Data/Database.xml"))
        Next
    End Sub
End Class
