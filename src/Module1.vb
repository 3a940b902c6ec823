' Gives LINQ-style helpers over sequences: batching, random ordering, string joining, JSON output,
' a reflection-based text dump, projection, regex filtering, elementwise arithmetic on Doubles,
' parity filters and GCD/LCM folds. Most helpers return lazy queries, so their work runs only when
' the caller enumerates the result. Main folds {24, 60} through LCM, which calls GDC for each
' pair. Dump writes each item's properties and passes nested values to DumpTree, which recurses
' through collections and object properties. Person holds a list of the nested Address type, whose
' values Dump treats as objects to walk.
Imports System.IO
Imports System.Web.Script.Serialization
Imports System.Text.RegularExpressions

Module Module1

    Sub Main()

        Dim nums As Integer() = {24, 60}

        Console.Write(LCM(nums))

    End Sub

    ''' <summary>
    ''' Yields batches of n items, and the last batch may be shorter: for 5 items and n = 2, i runs
    ''' 0, 2, 4 and gives sizes 2, 2, 1. Count and each Skip enumerate the source again, and each
    ''' batch is read only when the caller enumerates it.
    ''' </summary>
    Public Iterator Function Chunk(Of T)(ByVal source As IEnumerable(Of T), ByVal n As Integer) As IEnumerable(Of IEnumerable(Of T))
        For i As Integer = 0 To source.Count - 1 Step n
            Yield source.Skip(i).Take(n)
        Next
    End Function

    ''' <summary>
    ''' Each element gets a fresh Guid as its sort key, so every enumeration of the result gives a
    ''' new order.
    ''' </summary>
    Public Function Shuffle(Of T)(ByVal source As IEnumerable(Of T)) As IEnumerable(Of T)
        Return source.OrderBy(Function(q)
                                  Return Guid.NewGuid()
                              End Function)
    End Function

    ''' <summary>
    ''' Takes the first element of a shuffled copy, so an empty source makes First throw
    ''' InvalidOperationException.
    ''' </summary>
    Public Function Randomize(Of T)(ByVal source As IEnumerable(Of T)) As T
        Return Shuffle(source).First
    End Function

    Public Function Merge(Of T)(ByVal source As IEnumerable(Of T), Optional ByVal seperator As String = "") As String
        Return String.Join(seperator, source.ToList)
    End Function

    ''' <summary>
    ''' A lazy source is enumerated here, and the sequence is written as a JSON array.
    ''' </summary>
    Public Function ToJson(Of T)(ByVal source As IEnumerable(Of T)) As String
        Dim jss As JavaScriptSerializer = New JavaScriptSerializer
        Return jss.Serialize(source)
    End Function

    ''' <summary>
    ''' Items whose runtime type name starts with "System." are written whole. Other items list
    ''' their public instance properties as "Name : value". A blank line follows each item.
    ''' </summary>
    Public Sub Dump(Of T)(ByVal source As IEnumerable(Of T), ByVal writer As TextWriter)
        For Each item In source
            If Not item.GetType().ToString().StartsWith("System.") Then
                For Each p In item.GetType().GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
                    ' A nested type's full name has "+", as in Module1+Address, and List(Of
                    ' Address).ToString shows it too. Such values are treated as objects to walk; a
                    ' null value is written as an empty one.
                    If p.GetValue(item, Nothing)?.ToString().Contains("+") Then
                        writer.WriteLine("[{0}]", p.Name)
                        DumpTree(p.GetValue(item, Nothing), writer)
                    Else
                        writer.WriteLine("{0} : {1}", p.Name, p.GetValue(item, Nothing))
                    End If
                Next
            Else
                writer.WriteLine(item)
            End If
            writer.WriteLine()
        Next
    End Sub

    ''' <summary>
    ''' Collections recurse once per element. Other objects list their public and non-public
    ''' instance properties, and nested values appear under a bracketed header one level deeper.
    ''' </summary>
    Private Sub DumpTree(ByVal obj As Object, ByVal writer As TextWriter, Optional ByVal indent As Integer = 0)
        If TypeOf obj Is Collections.ICollection Then
            For Each item In DirectCast(obj, Collections.IEnumerable)
                DumpTree(item, writer)
            Next
        Else
            For Each p In obj.GetType().GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
                If p.GetValue(obj, Nothing)?.ToString().Contains("+") Then
                    ' The indent is raised before the header and restored after the recursion, so
                    ' the next sibling property prints at the same level. " ".PadLeft(indent)
                    ' always gives at least one space, and an indent of 2 gives two spaces.
                    indent += 1
                    writer.WriteLine("{0}[{1}]", " ".PadLeft(indent), p.Name)
                    DumpTree(p.GetValue(obj, Nothing), writer, indent)
                    indent -= 1
                Else
                    writer.WriteLine("{0} {1} : {2}", " ".PadLeft(indent), p.Name, p.GetValue(obj, Nothing))
                End If
            Next
        End If
    End Sub

    Public Function [With](Of T, R)(ByVal source As IEnumerable(Of T), ByVal target As Func(Of T, R)) As IEnumerable(Of R)
        Return source.Select(target)
    End Function

    Public Iterator Function Apply(Of T)(ByVal source As IEnumerable(Of T), ByVal predicate As Func(Of T, T)) As IEnumerable(Of T)
        For Each item In source
            Yield predicate.Invoke(item)
        Next
    End Function

    ''' <summary>
    ''' IsMatch is unanchored, so a string passes if the pattern matches anywhere in it.
    ''' </summary>
    Public Iterator Function RegEx(ByVal source As IEnumerable(Of String), ByVal pattern As String) As IEnumerable(Of String)
        For Each s In source
            If System.Text.RegularExpressions.Regex.IsMatch(s, pattern) Then
                Yield s
            End If
        Next
    End Function

    ''' <summary>
    ''' The Integer argument is widened to Double. In this group, Divide or Modulus by zero gives
    ''' Infinity or NaN rather than an exception.
    ''' </summary>
    Public Function Add(ByVal source As IEnumerable(Of Double), ByVal number As Integer) As IEnumerable(Of Double)
        Return source.Select(Function(n) n + number)
    End Function

    Public Function Subtract(ByVal source As IEnumerable(Of Double), ByVal number As Integer) As IEnumerable(Of Double)
        Return source.Select(Function(n) n - number)
    End Function

    Public Function Multiply(ByVal source As IEnumerable(Of Double), ByVal number As Integer) As IEnumerable(Of Double)
        Return source.Select(Function(n) n * number)
    End Function

    Public Function Divide(ByVal source As IEnumerable(Of Double), ByVal number As Integer) As IEnumerable(Of Double)
        Return source.Select(Function(n) n / number)
    End Function

    Public Function Modulus(ByVal source As IEnumerable(Of Double), ByVal number As Integer) As IEnumerable(Of Double)
        Return source.Select(Function(n) n Mod number)
    End Function

    Public Function Power(ByVal source As IEnumerable(Of Double), ByVal number As Integer) As IEnumerable(Of Double)
        Return source.Select(Function(n) n ^ number)
    End Function

    Public Function SquareRoot(ByVal source As IEnumerable(Of Double)) As IEnumerable(Of Double)
        Return source.Select(Function(n) Math.Sqrt(n))
    End Function

    Public Function Even(ByVal source As IEnumerable(Of Integer)) As IEnumerable(Of Integer)
        Return source.Where(Function(n) n Mod 2 = 0)
    End Function

    ''' <summary>
    ''' The test uses &lt;&gt; 0 rather than = 1, because Mod keeps the dividend's sign. This means
    ''' negative odd numbers such as -3 (Mod gives -1) are still kept.
    ''' </summary>
    Public Function Odd(ByVal source As IEnumerable(Of Integer)) As IEnumerable(Of Integer)
        Return source.Where(Function(n) n Mod 2 <> 0)
    End Function

    ''' <summary>
    ''' Euclid's algorithm folded over the sequence. For gcd(24, 60), the steps are (24,60) →
    ''' (60,24) → (24,12) → (12,0), which gives 12. The lambda calls itself through the variable
    ''' gcd, which is assigned before any call runs. A single element is returned unchanged.
    ''' </summary>
    Public Function GDC(ByVal source As IEnumerable(Of Integer)) As Integer
        Dim gcd As Func(Of Integer, Integer, Integer) = Function(a As Integer, b As Integer) If(b = 0, a, gcd(b, a Mod b))
        Return source.Aggregate(gcd)
    End Function

    Public Function LCM(ByVal source As IEnumerable(Of Integer)) As Integer
        ' Aggregate folds left, with lcm(a, b) = a / gcd(a, b) * b. For {24, 60}: (24 \ 12) * 60 = 120,
        ' which Main prints. Dividing first keeps the product in range when the result fits; a
        ' result past Integer.MaxValue throws OverflowException. An empty source throws
        ' InvalidOperationException.
        Return source.Aggregate(Function(a As Integer, b As Integer) (a \ GDC({a, b})) * b)
    End Function

    ''' <summary>
    ''' Addresses is a List(Of Address), and its ToString contains "+", so Dump walks it through
    ''' DumpTree.
    ''' </summary>
    Public Class Person
        Public Property FirstName As String
        Public Property LastName As String
        Public Property Addresses As List(Of Address)
    End Class

    Public Class Address
        Public Property Country As String
        Public Property City As String
    End Class

End Module
