Imports System.Threading
Imports QRCoder
Imports Xunit
Imports ZXing.Common
Imports ZXing.QrCode.Internal

Public Class TextHelperTests
    Private ReadOnly helpers As New Pk18Az()

    <Fact>
    Public Sub IsValidEmailNeedsOneAtAndADomainDot()
        ' Has an @ but no dot after it, so it must be refused. The next line has a dot but no @.
        Assert.True(helpers.IsValidEmail("bob@example.org"))
        Assert.False(helpers.IsValidEmail("bob@example"))
        Assert.False(helpers.IsValidEmail("bob at example.org"))
    End Sub

    <Fact>
    Public Sub ExtractUrlsFindsHttpAndHttps()
        ' The ftp link must be skipped. The two web links come back in the order they appear, with
        ' the path /a kept.
        Assert.Equal({"https://example.org/a", "http://example.com"}, helpers.ExtractUrls("see https://example.org/a and http://example.com or ftp://x.org"))
    End Sub

    <Fact>
    Public Sub EncryptedStringDecryptsWithTheSameKey()
        Dim cipherText As String = helpers.EncryptString("meet at noon", "secret")
        Assert.NotEqual("meet at noon", cipherText)
        Assert.Equal("meet at noon", helpers.DecryptString(cipherText, "secret"))
        ' The round trip must also work with a key holding a non-ASCII letter.
        Assert.Equal("meet at noon", helpers.DecryptString(helpers.EncryptString("meet at noon", "schlüssel"), "schlüssel"))
    End Sub

    <Fact>
    Public Sub UniqueIdsJoinTimeAndRandomPart()
        Dim first As String = helpers.GenerateUniqueId()
        ' The id must be 17 digits, a hyphen, then 8 lowercase hex digits, and two calls in a row
        ' must differ.
        Assert.Matches("^\d{17}-[0-9a-f]{8}$", first)
        Assert.NotEqual(first, helpers.GenerateUniqueId())
    End Sub

    <Fact>
    Public Sub LevenshteinDistanceCountsEdits()
        ' kitten to sitting takes 3 edits: k becomes s, e becomes i, and g is appended. From the
        ' empty string, each of the 3 letters is one insertion.
        Assert.Equal(3, helpers.CalculateLevenshteinDistance("kitten", "sitting"))
        Assert.Equal(3, helpers.CalculateLevenshteinDistance("", "abc"))
    End Sub

    <Fact>
    Public Sub CompressedStringDecompresses()
        ' Fifty copies of the 10-character phrase make 500 characters of repeats, so the
        ' compressed bytes must be fewer than the characters.
        Dim text As String = String.Concat(Enumerable.Repeat("task list ", 50))
        Dim compressed As Byte() = helpers.CompressString(text)
        Assert.True(compressed.Length < text.Length)
        Assert.Equal(text, helpers.DecompressString(compressed))
    End Sub

    <Fact>
    Public Sub SentimentWeighsPositiveAgainstNegativeWords()
        ' GREAT is in capitals, so words must match regardless of case. "good but bad" holds one
        ' word of each kind and must come out neutral.
        Assert.Equal("Positive Sentiment", helpers.AnalyzeSentiment("A GREAT day, I love it"))
        Assert.Equal("Negative Sentiment", helpers.AnalyzeSentiment("a sad and terrible day"))
        Assert.Equal("Neutral Sentiment", helpers.AnalyzeSentiment("good but bad"))
    End Sub

    <Fact>
    Public Sub HtmlTableHasAHeaderAndARowPerItem()
        Dim html As String = helpers.GenerateHtmlTable({New With {.Name = "Ann", .Age = 30}})
        Assert.Contains("<th>Name</th>", html)
        ' Cells are separated by a newline, in the order the anonymous type declares Name and Age.
        Assert.Contains("<td>Ann</td>" & Environment.NewLine & "<td>30</td>", html)
        ' Cell text must be HTML-escaped: & becomes &amp;, and the angle brackets become &lt; and
        ' &gt;.
        Assert.Contains("<td>Tom &amp; &lt;b&gt;Jerry&lt;/b&gt;</td>", helpers.GenerateHtmlTable({New With {.Name = "Tom & <b>Jerry</b>"}}))
    End Sub

    <Fact>
    Public Sub LongestCommonSubstring()
        ' The shared runs are c, cd and cde, so cde is the longest at 3 characters.
        Assert.Equal("cde", helpers.FindLongestCommonSubstring("abcdef", "zcdem"))
    End Sub

    <Fact>
    Public Sub RandomPasswordUsesSymbolsOnlyWhenAsked()
        Assert.Matches("^[A-Za-z0-9]{40}$", helpers.GenerateRandomPassword(40, False))
        ' Without symbols, all 40 characters must be ASCII letters or digits. With symbols, the
        ' 200-character password must hold at least one other character.
        Assert.Matches("[^A-Za-z0-9]", helpers.GenerateRandomPassword(200, True))
    End Sub

    <Fact>
    Public Sub TitleCaseLowersTheRest()
        Assert.Equal("Hello World", helpers.ConvertToTitleCase("hELLO wORLD"))
    End Sub

    <Fact>
    Public Sub CsvColumnsFillMissingValues()
        Dim csv = helpers.ParseCsv(String.Join(Environment.NewLine, "name, age", "Ann, 30", "Bob"))
        Assert.Equal({"Ann", "Bob"}, csv("name"))
        ' Values come back trimmed and grouped by column. The short row Bob gets an empty string
        ' for age, so each column keeps one entry per row.
        Assert.Equal({"30", ""}, csv("age"))
    End Sub

    <Fact>
    Public Sub IpAddressNeedsFourPartsUpTo255()
        Assert.False(helpers.IsValidIpAddress("256.1.1.1"))
        Assert.False(helpers.IsValidIpAddress("1.2.3"))
        Assert.True(helpers.IsValidIpAddress("192.168.0.1"))
    End Sub

    <Fact>
    Public Sub BubbleSortOrdersStrings()
        Assert.Equal({"apple", "fig", "pear"}, helpers.BubbleSortStrings(New List(Of String) From {"pear", "apple", "fig"}))
    End Sub

    <Fact>
    Public Sub MergedDictionariesMarkConflicts()
        Dim merged = helpers.MergeDictionaries(New Dictionary(Of String, String) From {{"a", "1"}, {"b", "2"}},
                                               New Dictionary(Of String, String) From {{"b", "3"}, {"c", "4"}})
        Assert.Equal("1", merged("a"))
        ' A key in only one dictionary keeps its value. The key b holds different values in the
        ' two, so it becomes a conflict text with the first dictionary's value first.
        Assert.Equal("Conflict: 2 vs 3", merged("b"))
        Assert.Equal("4", merged("c"))
    End Sub

    <Fact>
    Public Sub XmlAttributesAreKeyedByElement()
        Dim values = helpers.ParseXmlToDictionary("<root a='1'><item id='x'/></root>")
        ' Keys are element name, dot, attribute name, with no parent path, so the nested id is
        ' item.id and not root.item.id.
        Assert.Equal("1", values("root.a"))
        Assert.Equal("x", values("item.id"))
    End Sub

    <Fact>
    Public Sub SummaryKeepsTheRarestSentence()
        ' A and b recur in the first two sentences, while E, f and g occur only in the third.
        ' Asked for one sentence, the summary must be that third one.
        Assert.Equal("E f g.", helpers.SummarizeText("A b c. A b d. E f g.", 1))
    End Sub

    <Fact>
    Public Sub QrCodeIsAPngOfTheText()
        ' The decoded bytes must start with the eight fixed bytes listed below.
        Dim png As Byte() = Convert.FromBase64String(helpers.Base64Encode("https://example.org/hello"))
        Assert.Equal(New Byte() {137, 80, 78, 71, 13, 10, 26, 10}, png.Take(8))

        Dim data As QRCodeData = helpers.CreateQrCode("https://example.org/hello")
        Dim size As Integer = data.ModuleMatrix.Count - 8 ' without the quiet zone of 4 modules on each side
        Dim matrix As New BitMatrix(size)
        For y As Integer = 0 To size - 1
            For x As Integer = 0 To size - 1
                ' ModuleMatrix is indexed row then column, but the BitMatrix indexer takes the
                ' column first, so the indices swap.
                If data.ModuleMatrix(y + 4)(x + 4) Then matrix(x, y) = True
            Next
        Next
        ' Reading the module grid directly skips any image scan; Nothing passes no decoding hints.
        Assert.Equal("https://example.org/hello", New Decoder().decode(matrix, Nothing).Text)
    End Sub
End Class

Public Class NumberHelperTests
    Private ReadOnly helpers As New Pk18Az()

    <Fact>
    Public Sub FactorialRefusesNegatives()
        Assert.Equal(120, helpers.CalculateFactorial(5))
        Assert.Equal(1, helpers.CalculateFactorial(0))
        ' By definition 0! is 1, and a negative argument must raise ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() helpers.CalculateFactorial(-1))
    End Sub

    <Fact>
    Public Sub BinarySearchFindsIndexOrMinusOne()
        Dim sorted As New List(Of Integer) From {1, 3, 5, 7, 9}
        Assert.Equal(3, helpers.BinarySearch(sorted, 7))
        ' 7 sits at zero-based index 3; 4 falls between 3 and 5, so it gives -1.
        Assert.Equal(-1, helpers.BinarySearch(sorted, 4))
    End Sub

    <Fact>
    Public Sub FibonacciStopsAtTheLimit()
        ' The sequence stops before 8 + 13 = 21, the first term above 20.
        Assert.Equal({0, 1, 1, 2, 3, 5, 8, 13}, helpers.GenerateFibonacciSequence(20))
    End Sub

    <Fact>
    Public Sub PalindromeNumbers()
        Assert.True(helpers.IsPalindrome(12321))
        Assert.False(helpers.IsPalindrome(123))
    End Sub

    <Fact>
    Public Sub SumOfProperDivisors()
        ' Proper divisors leave out the number itself: 1 + 2 + 4 + 7 + 14 = 28.
        Assert.Equal(28, helpers.SumOfDivisors(28))
    End Sub

    <Fact>
    Public Sub CommonElementsUseTheComparer()
        ' With the case-ignoring comparer, B and b are equal, and the result keeps B, the spelling
        ' from the first list.
        Assert.Equal({"B"}, helpers.FindCommonElements(New List(Of String) From {"a", "B"}, New List(Of String) From {"b", "c"}, StringComparer.OrdinalIgnoreCase))
    End Sub

    <Fact>
    Public Sub MatricesMultiplyOnlyWhenSizesFit()
        Dim product = helpers.MultiplyMatrices({{1, 2, 3}, {4, 5, 6}}, {{7, 8}, {9, 10}, {11, 12}})
        ' A 2x3 matrix times a 3x2 matrix gives a 2x2 result. The top-left entry is 1*7 + 2*9 +
        ' 3*11 = 58.
        Assert.Equal(New Integer(,) {{58, 64}, {139, 154}}, product)
        ' The first matrix has 2 columns but the second has 1 row, so the call must raise
        ' ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() helpers.MultiplyMatrices({{1, 2}}, {{1, 2}}))
    End Sub

    <Fact>
    Public Sub StandardDeviationOfPopulation()
        ' The mean is 5, and the squared deviations sum to 32. Dividing by the count 8 gives 4,
        ' whose root is 2, so the population formula is expected.
        Assert.Equal(2.0, helpers.CalculateStandardDeviation(New List(Of Double) From {2, 4, 4, 4, 5, 5, 7, 9}), 9)
    End Sub

    <Fact>
    Public Sub NthRootConverges()
        Assert.Equal(3.0, helpers.CalculateNthRoot(27, 3, 0.000000001), 6)
    End Sub

    <Fact>
    Public Sub ExpressionsAreEvaluated()
        ' Multiplication binds first: 2 + 12 = 14, whereas working left to right would give 20.
        Assert.Equal(14.0, helpers.EvaluateExpression("2 + 3 * 4"))
    End Sub

    <Fact>
    Public Sub GrayscaleSpansTheValueRange()
        ' Values are scaled from the range 0 to 10 onto 0 to 255, so 5 gives 127.5, written as
        ' 128. Each pixel ends with a space and each row with a newline.
        Assert.Equal("[R0G0B0] [R255G255B255] " & Environment.NewLine & "[R128G128B128] [R255G255B255] " & Environment.NewLine,
                     helpers.ConvertToGrayscaleImage({{0, 10}, {5, 10}}))
        ' When all values are equal, every pixel must come out as 0.
        Assert.Equal("[R0G0B0] [R0G0B0] " & Environment.NewLine, helpers.ConvertToGrayscaleImage({{7, 7}}))
    End Sub

    <Fact>
    Public Sub GeneticAlgorithmReturnsTheFittest()
        ' The fitness -|x - 50| peaks at x = 50, so the result must lie within 1 of it.
        Assert.InRange(helpers.RunGeneticAlgorithm(40, 30, Function(x) -Math.Abs(x - 50)), 49.0, 51.0)
    End Sub
End Class

Public Class StructureHelperTests
    Private ReadOnly helpers As New Pk18Az()

    <Fact>
    Public Sub BloomFilterRemembersItems()
        Dim seenBefore = helpers.CreateBloomFilter(1000, 3)
        Assert.False(seenBefore("apple"))
        ' The first check of a new item gives False and records it, so the same check again gives
        ' True.
        Assert.True(seenBefore("apple"))
    End Sub

    <Fact>
    Public Sub ThrottledActionRunsOncePerInterval()
        Dim calls As Integer = 0
        Dim throttled = helpers.CreateThrottledAction(Sub() calls += 1, 300)
        throttled()
        throttled()
        Assert.Equal(1, calls)
        ' 350 ms passes the 300 ms interval; the earlier second call fell inside it and was
        ' dropped.
        Thread.Sleep(350)
        throttled()
        Assert.Equal(2, calls)
    End Sub

    <Fact>
    Public Sub SingletonIsCreatedOnce()
        Dim instance = helpers.GetSingletonInstance()
        Assert.NotNull(instance)
        Assert.Same(instance, helpers.GetSingletonInstance())
    End Sub

    <Fact>
    Public Sub ObjectPoolRetriesAFailingFactory()
        Dim attempts As Integer = 0
        Dim flaky As Func(Of String) = Function()
                                           attempts += 1
                                           If attempts < 3 Then Throw New InvalidOperationException("busy")
                                           Return "connection"
                                       End Function
        ' The factory fails twice, and with 2 as the second argument the third attempt's value
        ' comes back.
        Assert.Equal("connection", helpers.CreateObjectPool(flaky, 2, 1))
        attempts = 0
        ' Resetting attempts makes the factory fail twice again. With 1 instead of 2, its own
        ' exception must reach the caller.
        Assert.Throws(Of InvalidOperationException)(Function() helpers.CreateObjectPool(flaky, 1, 1))
    End Sub

    <Fact>
    Public Sub ThreadPoolRunsEveryAction()
        Dim done As New CountdownEvent(5)
        Dim submit = helpers.CreateThreadPool(2)
        For i As Integer = 1 To 5
            submit(Sub() done.Signal())
        Next
        ' Two workers must run all five actions, each signalling once, within 5 seconds.
        Assert.True(done.Wait(5000))
    End Sub

    <Fact>
    Public Sub ShortestPathTakesTheCheapestRoute()
        Dim graph As New Dictionary(Of String, Dictionary(Of String, Integer)) From {
            {"A", New Dictionary(Of String, Integer) From {{"B", 1}, {"C", 5}}},
            {"B", New Dictionary(Of String, Integer) From {{"C", 2}}},
            {"C", New Dictionary(Of String, Integer)()}}
        ' A to B to C costs 1 + 2 = 3, which beats the direct edge A to C at 5.
        Assert.Equal({"A", "B", "C"}, helpers.FindShortestPath(graph, "A", "C"))

        ' A node that is only a target, and a node that cannot be reached
        graph.Remove("C")
        ' C is no longer a key but is still an edge target, and the path must still reach it.
        Assert.Equal({"A", "B", "C"}, helpers.FindShortestPath(graph, "A", "C"))
        graph("D") = New Dictionary(Of String, Integer)()
        ' D is a key, but no edge leads to it, so the path is empty.
        Assert.Empty(helpers.FindShortestPath(graph, "A", "D"))
    End Sub

    <Fact>
    Public Sub GameOfLifeBlinkerTurns()
        Dim grid(4, 4) As Boolean
        grid(1, 2) = True : grid(2, 2) = True : grid(3, 2) = True
        Dim turned = helpers.SimulateGameOfLife(grid, 1)
        Dim expected(4, 4) As Boolean
        expected(2, 1) = True : expected(2, 2) = True : expected(2, 3) = True
        ' After one generation, the line of three along the first index turns to run along the
        ' second, centred on the same cell.
        Assert.Equal(expected, turned)
    End Sub

    <Fact>
    Public Sub PubSubDeliversToSubscribersOfTheTopic()
        Dim pubSub = helpers.SimplePubSub()
        Dim received As New List(Of String)()
        pubSub.Subscribe("news", Sub(message) received.Add("first " & message.ToString()))
        pubSub.Subscribe("news", Sub(message) received.Add("second " & message.ToString()))
        pubSub.Subscribe("sport", Sub(message) received.Add("sport " & message.ToString()))
        pubSub.Publish("news", "hello")
        pubSub.Publish("weather", "rain")
        ' Both news subscribers get the message in subscription order, and sport gets nothing.
        ' Publishing to weather, which has no subscribers, raises no error.
        Assert.Equal({"first hello", "second hello"}, received)
    End Sub

    <Fact>
    Public Sub TurtleDrawsEveryLineTurning()
        Assert.Equal("Line: Length=10, Angle=90" & Environment.NewLine & "Line: Length=10, Angle=135" & Environment.NewLine & "Line: Length=10, Angle=180" & Environment.NewLine,
                     helpers.SimulateTurtleGraphics(3, 10, 45))
        Assert.Equal("", helpers.SimulateTurtleGraphics(0, 10, 45))
    End Sub

    <Fact>
    Public Sub MazeHasWallsAndAllOpenCellsConnect()
        Dim maze = helpers.GenerateMaze(11, 11)
        Dim open = Enumerable.Range(0, 121).Where(Function(i) maze(i \ 11, i Mod 11)).ToList()
        Assert.InRange(open.Count, 1, 120)

        Dim reached As New HashSet(Of Integer) From {open(0)}
        Dim toVisit As New Stack(Of Integer)(reached)
        While toVisit.Count > 0
            Dim cell As Integer = toVisit.Pop()
            ' Steps of 11 off the grid are never in open. A left or right step across a row edge
            ' becomes -1, which is never open either.
            For Each neighbor In {cell - 11, cell + 11, If(cell Mod 11 > 0, cell - 1, -1), If(cell Mod 11 < 10, cell + 1, -1)}
                If open.Contains(neighbor) AndAlso reached.Add(neighbor) Then toVisit.Push(neighbor)
            Next
        End While
        Assert.Equal(open.Count, reached.Count)
    End Sub

    <Fact>
    Public Sub MacroSplitsCommandsByPosition()
        ' Each of the two points must map back to its own command; the later cases cover one
        ' shared name, repeated points and two names at one point.
        Dim macro = helpers.CreateMacro(New List(Of Tuple(Of Integer, Integer, String)) From {Tuple.Create(0, 0, "a"), Tuple.Create(1, 0, "b")}, 1)
        Assert.Equal("a", macro(0, 0))
        Assert.Equal("b", macro(1, 0))

        Dim oneName = helpers.CreateMacro(New List(Of Tuple(Of Integer, Integer, String)) From {Tuple.Create(0, 0, "a"), Tuple.Create(5, 3, "a")}, 3)
        Assert.Equal("a", oneName(9, 9))

        ' Repeated positions still leave both halves filled
        Dim repeated = helpers.CreateMacro(New List(Of Tuple(Of Integer, Integer, String)) From {Tuple.Create(0, 0, "a"), Tuple.Create(1, 0, "b"), Tuple.Create(1, 0, "b")}, 1)
        Assert.Equal("a", repeated(0, 0))
        Assert.Equal("b", repeated(1, 0))
        Dim samePoint = helpers.CreateMacro(New List(Of Tuple(Of Integer, Integer, String)) From {Tuple.Create(0, 0, "a"), Tuple.Create(0, 0, "b")}, 1)
        Assert.Equal("a", samePoint(1, 1))
    End Sub
End Class
