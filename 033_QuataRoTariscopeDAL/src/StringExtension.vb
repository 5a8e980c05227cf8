Imports System.Text
Imports System.Runtime.CompilerServices

Module StringExtension

    <Extension()>
    Public Function IsNullOrEmpty(a As String) As Boolean
        Return String.IsNullOrEmpty(a)
    End Function

    <Extension()>
    Public Function IsNotEmpty(a As String) As Boolean
        Return Not (String.IsNullOrEmpty(a))
    End Function

    ''' <summary>
    ''' Nothing, empty and whitespace-only strings all return True.
    ''' </summary>
    <Extension()>
    Public Function IsNullOrWhitespace(a As String) As Boolean
        If a IsNot Nothing Then
            Dim i As Integer
            For i = 0 To a.Length - 1
                If Not Char.IsWhiteSpace(a(i)) Then Return False
            Next
        End If
        Return True
    End Function

    <Extension()>
    Public Function IsLike(s As String, pattern As String) As Boolean
        Dim expr As Integer = 0
        Dim patt As Integer = 0

        While patt < pattern.Length
            ' The match fails as soon as the input runs out while pattern characters other than a star remain.
            If expr >= s.Length AndAlso pattern(patt) <> "*"c Then Return False

            Select Case pattern(Threading.Interlocked.Increment(patt) - 1)
                Case "["c
                    ' A leading ! inside brackets inverts the test, so the character must not be
                    ' in the set.
                    Dim negate As Boolean = patt < pattern.Length AndAlso pattern(patt) = "!"c
                    If negate Then patt += 1
                    Dim lastchar As Integer = pattern.IndexOf("]"c, patt)
                    If lastchar < 0 Then lastchar = pattern.Length

                    Dim charList As HashSet(Of Char) = CharListToSet(pattern.Substring(patt, lastchar - patt))
                    patt = lastchar + 1

                    If charList.Contains(s(expr)) = negate Then Return False
                    expr += 1

                Case "?"c
                    expr += 1

                Case "#"c
                    If Not Char.IsDigit(s(expr)) Then Return False
                    expr += 1

                Case "*"c
                    If patt < pattern.Length Then
                        Dim nextChar As Char = pattern(patt)
                        Dim nextCharExpr As Integer = s.IndexOf(nextChar, expr)
                        If nextCharExpr < 0 Then Return False
                        expr = nextCharExpr
                    Else
                        expr = s.Length
                        Exit While
                    End If

                Case Else
                    If pattern(patt - 1) <> s(expr) Then Return False
                    expr += 1
            End Select
        End While
        ' A match requires the whole input to be consumed.
        Return expr = s.Length
    End Function

    Private Function CharListToSet(charList As String) As HashSet(Of Char)
        Dim charSet As New HashSet(Of Char)

        For i As Integer = 0 To charList.Length - 1
            If i + 1 < charList.Length AndAlso charList(i + 1) = "-"c Then
                Dim firstChar As Char = charList(i)
                i += 1
                Dim lastChar As Char = Chr(0)
                If i + 1 < charList.Length Then lastChar = _
                    charList(Threading.Interlocked.Increment(i))

                For c As Integer = AscW(firstChar) To AscW(lastChar)
                    charSet.Add(ChrW(c))
                Next
            Else
                charSet.Add(charList(i))
            End If
        Next
        Return charSet
    End Function

    ''' <summary>
    ''' " AND " is added only after existing text, so the first condition gets no leading operator.
    ''' A Nothing builder passes through unchanged.
    ''' </summary>
    <Extension()>
    Public Function AppendAndIfNotEmpty(ByVal a As System.Text.StringBuilder) As System.Text.StringBuilder
        If a IsNot Nothing Then
            If a.Length > 0 Then
                a.Append(" AND ")
            End If
        End If
        Return a
    End Function

    <Extension()>
    Public Function AppendOrIfNotEmpty(ByVal a As System.Text.StringBuilder) As System.Text.StringBuilder
        If a IsNot Nothing Then
            If a.Length > 0 Then
                a.Append(" OR ")
            End If
        End If
        Return a
    End Function

    ''' <summary>
    ''' The separator is added only when both sides have text, and Text2 is not wrapped. For
    ''' example, "a=1" plus "b=2" gives "a=1 AND b=2".
    ''' </summary>
    <Extension()>
    Public Function AppendCombine(ByVal a As System.Text.StringBuilder, Text2 As String) As System.Text.StringBuilder
        If a Is Nothing Then Return Nothing
        If a.Length > 0 AndAlso Not Text2.IsNullOrEmpty Then
            a.Append(" AND ")
        End If
        a.Append(Text2)
        Return a
    End Function

    ''' <summary>
    ''' Text2 is wrapped in parentheses, so "a=1" plus "b=2 AND c=3" gives "a=1 OR (b=2 AND c=3)".
    ''' </summary>
    <Extension()>
    Public Function AppendCombineOr(ByVal a As System.Text.StringBuilder, Text2 As String) As System.Text.StringBuilder
        If a Is Nothing Then Return Nothing
        If a.Length > 0 AndAlso Not Text2.IsNullOrWhitespace Then
            a.Append(" OR ")
        End If
        a.Append(Text2.AddBraces)
        Return a
    End Function

    <Extension()>
    Public Function AddBraces(value As String) As String
        ' Nothing, empty or whitespace-only input yields an empty string rather than "()".
        If value.IsNullOrWhitespace Then
            Return String.Empty
        End If
        Return "(" & value & ")"
    End Function

    ''' <summary>
    ''' Truncates a string so it will not exceed a specified length
    ''' </summary>
    ''' <param name="value">String value to be truncated</param>
    ''' <param name="maxlength">Maximum length of the returned string</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function Truncate(value As String, maxLength As Integer) As String
        ' Nothing and empty come back as given. For example, "abcdef" truncated to 3 gives "abc",
        ' and a negative maxLength makes Substring throw.
        If value.IsNullOrEmpty Then Return value
        Return If(value.Length <= maxLength, value, value.Substring(0, maxLength))
    End Function

    ''' <summary>
    ''' Gets the substring of the string, stopping before the first occurrence of the given text
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="untiltext"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function SubstringUntil(value As String, untiltext As String) As String
        If value.IsNullOrEmpty Then Return value
        ' The search is ordinal, comparing by character code with no culture rules. A Nothing
        ' untiltext makes IndexOf throw.
        Dim tmpPos As Integer = value.IndexOf(untiltext, StringComparison.Ordinal)
        Return If(tmpPos > 0, value.Substring(0, tmpPos), value)
    End Function

    ''' <summary>
    ''' Gets the substring of the string, starting after the first occurrence of the given text
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="fromtext"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function SubstringFrom(value As String, fromtext As String) As String
        If value.IsNullOrEmpty Then Return value
        Dim tmpPos As Integer = value.IndexOf(fromtext, StringComparison.Ordinal)
        ' When fromtext is absent the whole value is returned. For example, "key=val" from "="
        ' gives "val".
        Return If(tmpPos >= 0, value.Substring(tmpPos + fromtext.Length), value)
    End Function

    ''' <summary>
    ''' Returns the result of a property as the expression of an object of a class instance.
    ''' See msdn.microsoft.com/en-us/library/bb549170(v=VS.100).aspx
    ''' </summary>
    ''' <typeparam name="TResult">The Return datatype</typeparam>
    ''' <typeparam name="TInput">The object instance datatype</typeparam>
    ''' <param name="o">The object instance</param>
    ''' <param name="evaluator">The Lambda expression. Usage e.g. theHeight = obj.With(Function(x) x.Dimension.Height)</param>
    ''' <returns>The datatype of the Lambda expression return</returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function [With](Of TInput As Class, TResult As Class)(o As TInput, ByVal evaluator As System.Func(Of TInput, TResult)) As TResult
        If o Is Nothing Then
            Return Nothing
        Else
            Return evaluator(o)
        End If
    End Function

    ''' <summary>
    ''' Similar to With() but with an explicit Default value assignment
    ''' Note: Object instance and the Default Value datatypes should be identical
    ''' </summary>
    ''' <typeparam name="TResult"></typeparam>
    ''' <typeparam name="TInput"></typeparam>
    ''' <param name="o"></param>
    ''' <param name="evaluator"></param>
    ''' <param name="DefaultValue">Default value if object instance is Nothing</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()> _
    Public Function ReturnDefault(Of TInput, TResult)(o As TInput, ByVal evaluator As System.Func(Of TInput, TResult), ByVal DefaultValue As TResult) As TResult
        ' For value types, o is never Nothing, so the evaluator always runs.
        If o Is Nothing Then
            Return DefaultValue
        Else
            Return evaluator(o)
        End If
    End Function

    ''' <summary>
    ''' Similar to ReturnDefault except that is dispense the longer Lambda expression when you are calling datatypes
    ''' identical to the object instance
    ''' Note: Object instance and the default Value must be the same datatype
    ''' </summary>
    ''' <typeparam name="TInput">Object Instance Datatype</typeparam>
    ''' <param name="o">Object instance</param>
    ''' <param name="DefaultValue">Default value (of type object intance) if Nothing</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function ReturnDefault(Of TInput)(o As TInput, ByVal DefaultValue As TInput) As TInput
        If o Is Nothing Then
            Return DefaultValue
        Else
            Return o
        End If
    End Function

    ''' <summary>
    ''' Extension method for inline Collection instantiation.
    ''' See  http://stackoverflow.com/questions/851248/instantiate-and-populate-a-net-dictionary-using-an-object-initializer-in-c-shar
    ''' </summary>
    ''' <typeparam name="TKey"></typeparam>
    ''' <typeparam name="TValue"></typeparam>
    ''' <param name="o"></param>
    ''' <param name="NewKey"></param>
    ''' <param name="NewValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function AppendItem(Of TKey, TValue)(o As Dictionary(Of TKey, TValue),
                                                NewKey As TKey, NewValue As TValue) As Dictionary(Of TKey, TValue)
        If o IsNot Nothing Then
            ' Dictionary.Add throws on a duplicate key. A Nothing dictionary is returned without
            ' adding anything.
            o.Add(NewKey, NewValue)
        End If
        Return o
    End Function
    <Extension()> _
    Public Function AppendItem(Of TValue)(o As List(Of TValue), NewValue As TValue) As List(Of TValue)
        If o IsNot Nothing Then
            o.Add(NewValue)
        End If
        Return o
    End Function
    <Extension()>
    Public Function AppendItem(Of TValue)(o As List(Of TValue), NewValue As TValue, Position As Integer) As List(Of TValue)
        If o IsNot Nothing Then
            ' Position must be between 0 and Count, otherwise Insert throws.
            o.Insert(Position, NewValue)
        End If
        Return o
    End Function

    ''' <summary>
    ''' Swallow any exceptions.
    ''' </summary>
    <Extension>
    Public Sub TryAction(a As Action)
        Try
            ' A Nothing delegate fails here too and is swallowed like any other error.
            a()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Swallow any exceptions and return the default value of the type.
    ''' </summary>
    <Extension>
    Public Function TryAction(Of TInput)(a As Func(Of TInput)) As TInput
        Try
            Return a.Invoke
        Catch
            ' This is the default of TInput, so 0 for numbers and False for Boolean.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Swallow any exceptions and return the given default value.
    ''' </summary>
    <Extension>
    Public Function TryAction(Of TInput)(a As Func(Of TInput), DefaultValue As TInput) As TInput
        Try
            Return a()
        Catch
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' Additional using overload with return value.
    ''' </summary>
    <Extension>
    Public Function [Using](Of T As IDisposable, TOut)(disposable As T, func As Func(Of T, TOut)) As TOut
        ' The object is disposed once func returns or throws, so the result must not rely on it
        ' staying alive.
        Using disposable
            Return func(disposable)
        End Using
    End Function

    ''' <summary>
    ''' Additional using overload with no return value.
    ''' </summary>
    <Extension>
    Public Sub [Using](Of T As IDisposable)(disposable As T, action As Action(Of T))
        Using disposable
            action(disposable)
        End Using
    End Sub

    <Extension>
    Public Function GetSegment(Of T)(array As T(), from As Integer, count As Integer) As ArraySegment(Of T)
        Return New ArraySegment(Of T)(array, from, count)
    End Function

    <Extension>
    Public Function GetSegment(Of T)(array As T(), from As Integer) As ArraySegment(Of T)
        ' The count runs to the end of the array. A from value beyond Length gives a negative
        ' count, which the ArraySegment constructor rejects.
        Return GetSegment(array, from, array.Length - from)
    End Function

    <Extension>
    Public Function GetSegment(Of T)(array As T()) As ArraySegment(Of T)
        Return New ArraySegment(Of T)(array)
    End Function

    <Extension>
    Public Function AsEnumerable(Of T)(arraySegment As ArraySegment(Of T)) As IEnumerable(Of T)
        ' Enumeration is deferred, so writes to the underlying array before iteration show
        ' through.
        Return arraySegment.Array _
            .Skip(arraySegment.Offset) _
            .Take(arraySegment.Count)
    End Function

    <Extension>
    Public Function ToArray(Of T)(arraySegment As ArraySegment(Of T)) As T()
        ' This copies into a new array, so later changes to the source do not affect the result. A
        ' count of 0 gives an empty array.
        Dim result(0 To arraySegment.Count - 1) As T
        Array.Copy(arraySegment.Array, arraySegment.Offset, result, 0, arraySegment.Count)
        Return result
    End Function
    <Extension>
    Public Function Slice(Of T)(source As List(Of T), StartPosition As Integer, len As Integer) As T()
        ' Copies len items starting at StartPosition, and reading past the end of the list throws.
        ' A len of 0 gives an empty array.
        Dim res(0 To len - 1) As T
        For i = 0 To len - 1
            res(i) = CType(source(i + StartPosition), T)
        Next
        Return res
    End Function

    <Extension>
    Private Sub CheckIsEnum(Of T)(withFlags As Boolean)
        ' Throws ArgumentException when T is not an enum, or when withFlags is set and T lacks the
        ' Flags attribute.
        If Not GetType(T).IsEnum Then
            Throw New ArgumentException(String.Format("Type '{0}' is not an enum", GetType(T).FullName))
        End If
        If withFlags AndAlso Not Attribute.IsDefined(GetType(T), GetType(FlagsAttribute)) Then
            Throw New ArgumentException(String.Format("Type '{0}' doesn't have the 'Flags' attribute", GetType(T).FullName))
        End If
    End Sub

    <Extension>
    Public Function IsFlagSet(Of T As Structure)(value As T, flag As T) As Boolean
        ' No enum check is made here. The result is True when any bit of flag is set, not all of
        ' them, so value 1 with flag 3 gives True.
        Dim lValue As Integer = Convert.ToInt32(value)
        Dim lFlag As Integer = Convert.ToInt32(flag)
        Return (lValue And lFlag) <> 0
    End Function

    <Extension>
    Public Function SetFlags(Of T As Structure)(value As T, flags As T, [on] As Boolean) As T
        CheckIsEnum(Of T)(True)
        ' Works on the Int32 value. For example, clearing flag 2 from 7 gives 5, and setting it on
        ' 5 gives 7.
        Dim lValue As Integer = Convert.ToInt32(value)
        Dim lFlag As Integer = Convert.ToInt32(flags)
        If [on] Then
            lValue = lValue Or lFlag
        Else
            lValue = lValue And (Not lFlag)
        End If
        Return CType([Enum].ToObject(GetType(T), lValue), T)
    End Function

    <Extension>
    Public Function SetFlags(Of T As Structure)(value As T, flags As T) As T
        Return SetFlags(value, flags, True)
    End Function

    <Extension>
    Public Function ClearFlags(Of T As Structure)(value As T, flags As T) As T
        Return SetFlags(value, flags, False)
    End Function

    <Extension>
    Public Function CombineFlags(Of T As Structure, IConvertible)(flags As IEnumerable(Of T)) As T
        CheckIsEnum(Of T)(True)
        ' An empty sequence gives the enum value 0, and combining 1, 2 and 4 gives 7.
        Dim lValue As Long = 0L
        For Each flag As T In flags
            Dim lFlag As Long = Convert.ToInt64(flag)
            lValue = lValue Or lFlag
        Next
        Return CType([Enum].ToObject(GetType(T), lValue), T)
    End Function

    <Extension>
    Public Function GetDescription(Of T As Structure, IConvertible)(value As T) As String
        CheckIsEnum(Of T)(False)
        ' Returns Nothing for a value with no named member, such as combined flags, or with no
        ' Description attribute.
        Dim name As String = [Enum].GetName(GetType(T), value)
        If name IsNot Nothing Then
            Dim field As System.Reflection.FieldInfo = GetType(T).GetField(name)
            If field IsNot Nothing Then
                Dim attr As System.ComponentModel.DescriptionAttribute =
                        TryCast(Attribute.GetCustomAttribute(field,
                            GetType(System.ComponentModel.DescriptionAttribute)), System.ComponentModel.DescriptionAttribute)
                If attr IsNot Nothing Then
                    Return attr.Description
                End If
            End If
        End If
        Return Nothing
    End Function

End Module
