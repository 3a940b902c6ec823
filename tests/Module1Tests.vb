''' <summary>
''' xUnit tests for Module1's helpers: chunking, shuffling, joining, mapping, regex filtering, JSON
''' and text dumps of Person/Address records, element-wise arithmetic, parity, GCD/LCM and error
''' cases. People() builds a fresh two-person fixture on each call. Captured swaps Console.Out for a
''' StringWriter, so a test can check exactly what Main prints and that Dump prints nothing to the
''' console.
''' </summary>
Public Class Module1Tests

    ''' <summary>
    ''' Every call builds new objects, so no test sees another test's changes. Ada has one address
    ''' and Alan has two.
    ''' </summary>
    Private Shared Function People() As List(Of Module1.Person)
        Return New List(Of Module1.Person) From {
            New Module1.Person With {.FirstName = "Ada", .LastName = "Byron", .Addresses = New List(Of Module1.Address) From {
                New Module1.Address With {.Country = "UK", .City = "London"}}},
            New Module1.Person With {.FirstName = "Alan", .LastName = "Turing", .Addresses = New List(Of Module1.Address) From {
                New Module1.Address With {.Country = "UK", .City = "Wilmslow"},
                New Module1.Address With {.Country = "US", .City = "Princeton"}}}}
    End Function

    Private Shared Function Captured(ByVal action As Action) As String
        Dim original = Console.Out
        Dim output As New StringWriter()
        Console.SetOut(output)
        Try
            action()
        Finally
            ' Restoring Console.Out in Finally keeps later tests from writing into this
            ' StringWriter, even when the action throws.
            Console.SetOut(original)
        End Try
        Return output.ToString()
    End Function

    <Fact>
    Public Sub MainPrintsLcmOf24And60()
        ' 24 = 2³·3 and 60 = 2²·3·5, so their LCM is 2³·3·5 = 120. The exact match also shows that
        ' Main prints no trailing newline.
        Assert.Equal("120", Captured(AddressOf Module1.Main))
    End Sub

    <Fact>
    Public Sub ChunkSplitsIntoGroupsOfN()
        ' Each chunk is turned into an array so Assert.Equal compares contents rather than lazy
        ' sequences.
        Dim chunks = Chunk({1, 2, 3, 4, 5, 6, 7}, 3).Select(Function(c) c.ToArray()).ToArray()
        Assert.Equal({New Integer() {1, 2, 3}, New Integer() {4, 5, 6}, New Integer() {7}}, chunks)
    End Sub

    <Fact>
    Public Sub ShuffleKeepsItemsAndRandomizePicksOne()
        Dim items = {1, 2, 3, 4, 5}
        ' Sorting the shuffled result checks that it holds the same items, whatever order the
        ' random shuffle chose.
        Assert.Equal(items, Shuffle(items).OrderBy(Function(n) n))
        ' The call is qualified with Module1 so it cannot bind to the Visual Basic runtime's own
        ' Randomize.
        Assert.Contains(Module1.Randomize(items), items)
    End Sub

    <Fact>
    Public Sub MergeJoinsWithOrWithoutSeparator()
        Assert.Equal("1, 2, 3", Merge({1, 2, 3}, ", "))
        Assert.Equal("abc", Merge({"a", "b", "c"}))
    End Sub

    <Fact>
    Public Sub ToJsonSerializesNestedObjects()
        Assert.Equal("[{""FirstName"":""Ada"",""LastName"":""Byron"",""Addresses"":[{""Country"":""UK"",""City"":""London""}]}," &
                     "{""FirstName"":""Alan"",""LastName"":""Turing"",""Addresses"":[{""Country"":""UK"",""City"":""Wilmslow""},{""Country"":""US"",""City"":""Princeton""}]}]",
                     ToJson(People()))
    End Sub

    <Fact>
    Public Sub DumpWritesPropertiesAndABlankLineAfterEachItemToTheWriter()
        Dim writer As New StringWriter()
        ' An empty capture shows that Dump writes only to the writer it is given.
        Assert.Equal("", Captured(Sub() Dump(People(), writer)))
        ' The two trailing empty strings mean the output ends with a blank line and then a
        ' newline. Address fields are indented two spaces under an "[Addresses]" header.
        Assert.Equal(String.Join(Environment.NewLine,
            "FirstName : Ada", "LastName : Byron", "[Addresses]", "  Country : UK", "  City : London", "",
            "FirstName : Alan", "LastName : Turing", "[Addresses]", "  Country : UK", "  City : Wilmslow",
            "  Country : US", "  City : Princeton", "", ""), writer.ToString())
        writer = New StringWriter()
        Dump({New Module1.Person With {.FirstName = "Grace", .Addresses = New List(Of Module1.Address) From {
            New Module1.Address With {.Country = "US"}}}, New Module1.Person With {.FirstName = "Edsger"}}, writer)
        ' A missing LastName prints as an empty value. A Nothing address list prints as "Addresses
        ' : " instead of a header.
        Assert.Equal(String.Join(Environment.NewLine, "FirstName : Grace", "LastName : ", "[Addresses]", "  Country : US", "  City : ", "",
            "FirstName : Edsger", "LastName : ", "Addresses : ", "", ""), writer.ToString())
    End Sub

    <Fact>
    Public Sub WithAndApplyMapEachItem()
        ' With is a keyword, so the call needs brackets.
        Assert.Equal({"1", "2"}, [With]({1, 2}, Function(n) n.ToString()))
        Assert.Equal({2, 4}, Apply({1, 2}, Function(n) n * 2))
    End Sub

    <Fact>
    Public Sub RegExKeepsMatchingStrings()
        Assert.Equal({"a1", "c3"}, RegEx({"a1", "b", "c3"}, "\d"))
    End Sub

    <Fact>
    Public Sub ArithmeticAppliesToEachNumber()
        Dim numbers = {4.0, 9.0, 2.5}
        Assert.Equal({6.0, 11.0, 4.5}, Add(numbers, 2))
        Assert.Equal({2.0, 7.0, 0.5}, Subtract(numbers, 2))
        Assert.Equal({8.0, 18.0, 5.0}, Multiply(numbers, 2))
        Assert.Equal({2.0, 4.5, 1.25}, Divide(numbers, 2))
        Assert.Equal({0.0, 1.0, 0.5}, Modulus(numbers, 2))
        Assert.Equal({16.0, 81.0, 6.25}, Power(numbers, 2))
        Assert.Equal({2.0, 3.0}, SquareRoot({4.0, 9.0}))
    End Sub

    <Fact>
    Public Sub EvenAndOddSplitNegativeNumbersToo()
        ' -3 Mod 2 is -1 in Visual Basic, so the negative values check that odd numbers are not
        ' found only by comparing the remainder with 1.
        Dim numbers = {-3, -2, 0, 1, 4, 7}
        Assert.Equal({-2, 0, 4}, Even(numbers))
        Assert.Equal({-3, 1, 7}, Odd(numbers))
    End Sub

    <Fact>
    Public Sub GdcAndLcmOfThreeNumbers()
        Assert.Equal(6, GDC({12, 18, 24}))
        ' The factors are 2²·3, 2·3² and 2³·3, which gives an LCM of 2³·3² = 72.
        Assert.Equal(72, LCM({12, 18, 24}))
        ' The product 20,000,000,000 is outside the Integer range, but the LCM, 200,000, fits.
        Assert.Equal(200000, LCM({100000, 200000}))
    End Sub

    <Fact>
    Public Sub ErrorPaths()
        Assert.Throws(Of InvalidOperationException)(Sub() Module1.Randomize(New Integer() {}))
        Assert.Throws(Of InvalidOperationException)(Sub() LCM(New Integer() {}))
        ' These neighbouring numbers share no factor, so their LCM is 4,295,032,832, which is
        ' above Integer.MaxValue.
        Assert.Throws(Of OverflowException)(Sub() LCM({65536, 65537}))
        ' Double division by zero does not throw: 1/0 gives infinity and 0/0 gives NaN.
        Assert.Equal({Double.PositiveInfinity, Double.NaN}, Divide({1.0, 0.0}, 0))
    End Sub

End Class
