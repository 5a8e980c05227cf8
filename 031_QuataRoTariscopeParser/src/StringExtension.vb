' Provides extension helpers used across the parser: string tests and Like-style wildcard
' matching, builders that join condition fragments with AND or OR, null-tolerant chaining,
' exception-swallowing and disposing wrappers, array and list slicing, and enum flag arithmetic.
' The helpers are largely independent; IsLikeOld relies on CharListToSet, the flag functions on
' CheckIsEnum and IsFlagSet, and AppendCombineOr on AddBraces and IsNullOrWhitespace. Several
' helpers pass a Nothing receiver straight through, while others such as IsLikeOld and GetSegment
' throw on it.
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

Public Module StringExtension
    <Extension()>
    Public Function IsNullOrEmpty(ByVal a As String) As Boolean
        Return String.IsNullOrEmpty(a)
    End Function

    <Extension()>
    Public Function IsNotEmpty(ByVal a As String) As Boolean
        Return Not String.IsNullOrEmpty(a)
    End Function

    ''' <summary>
    ''' Digits only: "-1", "1.5" and " 7" are not numeric. Nothing is not numeric.
    ''' </summary>
    <Extension()>
    Public Function IsNumeric(ByVal a As String) As Boolean
        Return a IsNot Nothing AndAlso Single.TryParse(a, Globalization.NumberStyles.None, Globalization.CultureInfo.CurrentCulture, Nothing)
    End Function

    <Extension()>
    Public Function IsNullOrWhitespace(ByVal a As String) As Boolean
        ' Nothing and the empty string both count as whitespace-only and return True; the loop
        ' stops at the first non-whitespace character.
        If a IsNot Nothing Then
            For i As Integer = 0 To a.Length - 1
                If Not Char.IsWhiteSpace(a(i)) Then Return False
            Next
        End If
        Return True
    End Function

    <Extension()>
    Public Function IsLike(input As String, wildcardPattern As String) As Boolean
        ' A Nothing input or an empty pattern returns False, so even an empty input never matches
        ' an empty pattern.
        If input Is Nothing OrElse String.IsNullOrEmpty(wildcardPattern) Then Return False

        ' The pattern must match the entire input
        Dim regexPattern As String = "^" & Regex.Escape(wildcardPattern) & "$"

        ' Reverse the escaping of certain wildcard characters
        regexPattern = regexPattern.Replace("\[!", "[^") _
                       .Replace("\[", "[") _
                       .Replace("\]", "]") _
                       .Replace("\?", ".") _
                       .Replace("\*", ".*") _
                       .Replace("\#", "\d")

        ' A translated pattern that is not valid regex, such as an unclosed "[", surfaces as an
        ' ArgumentException carrying the wildcard pattern, with the regex error inside.
        Try
            Return Regex.IsMatch(input, regexPattern)
        Catch ex As ArgumentException
            Throw New ArgumentException($"Invalid pattern: {wildcardPattern}", ex)
        End Try
    End Function

    <Extension()>
    Public Function IsLikeOld(ByVal s As String, ByVal pattern As String) As Boolean
        ' Walks pattern and source with two cursors and no backtracking; Nothing for either
        ' argument throws. Example: "a*c" on "abbc" matches a, jumps the star to the "c" at index
        ' 3, matches it and ends at 4, the length, so True.
        Dim patternIndex = 0 ' index of the current char in the pattern
        Dim patternMax = pattern.Length ' length of the pattern
        Dim sourceIndex = 0 ' index of the current char in the string
        Dim sourceMax = s.Length ' length of string to match with the pattern
        While patternIndex < patternMax
            ' check that we are not past the end of the source string; a star may still match nothing
            If sourceIndex >= sourceMax AndAlso pattern(patternIndex) <> "*"c Then Return False

            ' Reads the pattern character at the current index and advances by one: the increment
            ' runs first, so Min picks index - 1, the old index.
            Dim patternChar = pattern(Math.Min(Threading.Interlocked.Increment(patternIndex), patternIndex - 1))
            Select Case patternChar
                Case "["c
                    ' A "!" right after "[" negates the set; with no closing "]" the set runs to
                    ' the end of the pattern.
                    Dim mustNotBePresent = patternIndex < patternMax AndAlso pattern(patternIndex) = "!"c
                    If mustNotBePresent Then patternIndex += 1
                    Dim end_Index = pattern.IndexOf("]"c, patternIndex)
                    If end_Index < 0 Then end_Index = patternMax
                    Dim setOfChars = CharListToSet(pattern.Substring(patternIndex, end_Index - patternIndex))
                    patternIndex = end_Index + 1
                    ' apply the current char in the pattern to the current char in the string
                    If setOfChars.Contains(s(sourceIndex)) = mustNotBePresent Then
                        Return False
                    End If
                    sourceIndex += 1
                ' Any single character; the check at the loop top ensures one is left.
                Case "?"c
                    sourceIndex += 1
                Case "#"c
                    If Not Char.IsDigit(s(sourceIndex)) Then
                        Return False
                    End If
                    sourceIndex += 1
                Case "*"c
                    ' A star followed by more pattern jumps to the first occurrence of the next
                    ' pattern character; only that occurrence is tried.
                    If patternIndex < patternMax Then
                        Dim charFromPattern = pattern(patternIndex)
                        ' the star wildcard is not the last element of the pattern. Look in the 
                        ' rest of the source string for a match with the current token in the pattern.
                        Dim firstOccurence = s.IndexOf(charFromPattern, sourceIndex)
                        ' as soon as we found the current char of the pattern in the rest of the string
                        ' continue the match.
                        If firstOccurence < 0 Then Return False
                        sourceIndex = firstOccurence
                    Else
                        ' the star wildcard is the last character of the pattern. This means we
                        ' should succeed. Set the source index to max to return a match.
                        sourceIndex = sourceMax
                        ' A trailing star consumes the rest of the source and ends the walk.
                        Exit While
                    End If
                Case Else
                    If patternChar <> s(sourceIndex) Then
                        Return False
                    End If
                    sourceIndex += 1
            End Select
        End While
        ' Source characters left over after the pattern ends mean no match.
        Return sourceIndex = sourceMax
    End Function

    ''' <summary>
    ''' Expands a bracket body into characters, treating "x-y" as the inclusive range of code
    ''' points. Example: "a-cZ" yields a, b, c and Z. A range with no end ("a-") uses code 0 as its
    ''' end, so it adds nothing.
    ''' </summary>
    Private Function CharListToSet(charList As String) As HashSet(Of Char)
        Dim result = New HashSet(Of Char)
        For index As Integer = 0 To charList.Length - 1
            If index + 1 < charList.Length AndAlso charList(index + 1) = "-"c Then
                ' Same idiom as in IsLikeOld: reads the range start and moves onto the "-"; the
                ' next line moves onto the range end, and Next steps past it.
                Dim previousChar = charList(Math.Min(Threading.Interlocked.Increment(index), index - 1))
                index += 1
                Dim tokenChar As Char = Nothing
                If index < charList.Length Then tokenChar = charList(index)
                For i As Integer = AscW(previousChar) To AscW(tokenChar)
                    result.Add(ChrW(i))
                Next
            Else
                result.Add(charList(index))
            End If
        Next
        Return result
    End Function

    <Extension()>
    Public Function AppendAndIfNotEmpty(sb As System.Text.StringBuilder) As System.Text.StringBuilder
        ' The separator goes in only when the builder already holds text, so the first condition
        ' gets no prefix.
        If sb IsNot Nothing AndAlso sb.Length > 0 Then
            sb.Append(" AND ")
        End If
        Return sb
    End Function

    <Extension()>
    Public Function AppendOrIfNotEmpty(sb As System.Text.StringBuilder) As System.Text.StringBuilder
        If sb IsNot Nothing AndAlso sb.Length > 0 Then
            sb.Append(" OR ")
        End If
        Return sb
    End Function

    <Extension()>
    Public Function AppendCombine(TextBuilder1 As System.Text.StringBuilder, Text2 As String) As System.Text.StringBuilder
        If TextBuilder1 Is Nothing Then Return Nothing

        ' Example: an empty builder plus "a=1" gives "a=1", then "b=2" gives "a=1 AND b=2". Empty
        ' Text2 adds nothing; whitespace-only text still counts as content here, unlike
        ' AppendCombineOr.
        If TextBuilder1.Length > 0 AndAlso Not Text2.IsNullOrEmpty Then
            TextBuilder1.Append(" AND ")
        End If
        TextBuilder1.Append(Text2)
        Return TextBuilder1
    End Function

    <Extension()>
    Public Function AppendCombineOr(TextBuilder1 As System.Text.StringBuilder, Text2 As String) As System.Text.StringBuilder
        If TextBuilder1 Is Nothing Then Return Nothing

        ' Each fragment is parenthesised so its own ANDs group before the OR: "x" then "y AND z"
        ' gives "(x) OR (y AND z)". Whitespace-only text appends nothing, since AddBraces returns
        ' an empty string for it.
        If TextBuilder1.Length > 0 AndAlso Not Text2.IsNullOrWhitespace Then
            TextBuilder1.Append(" OR ")
        End If
        TextBuilder1.Append(AddBraces(Text2))
        Return TextBuilder1
    End Function

    <Extension()>
    Public Function AddBraces(value As String) As String
        If value.IsNullOrWhitespace Then Return String.Empty

        Return "(" & value & ")"
    End Function


    <Extension()>
    Public Function Truncate(ByVal value As String, ByVal maxLength As Integer) As String
        ' Nothing and empty come back unchanged; a negative maxLength on a non-empty value makes
        ' Substring throw.
        If value.IsNullOrEmpty Then Return value

        Return If(value.Length <= maxLength, value, value.Substring(0, maxLength))
    End Function

    <Extension()>
    Public Function SubstringUntil(ByVal value As String, ByVal untiltext As String) As String
        If value.IsNullOrEmpty Then Return value
        Dim Index As Integer = value.IndexOf(untiltext, StringComparison.Ordinal)
        ' Only a match after position 0 cuts the value; a match at the start, or an empty
        ' untiltext, returns the whole value. Example: "abc;d" until ";" gives "abc".
        Return If(Index > 0, value.Substring(0, Index), value)
    End Function

    <Extension()>
    Public Function SubstringFrom(ByVal value As String, ByVal fromtext As String) As String
        If value.IsNullOrEmpty Then Return value
        Dim Index As Integer = value.IndexOf(fromtext, StringComparison.Ordinal)
        ' Example: "key=val" from "=" gives "val"; no match, or an empty fromtext found at 0,
        ' returns the value unchanged.
        Return If(Index >= 0, value.Substring(Index + fromtext.Length), value)
    End Function

    ' Returns a default value if the input object is null.
    <Extension()>
    Public Function [With](Of TInput As Class, TResult As Class)(ByVal o As TInput, ByVal evaluator As Func(Of TInput, TResult)) As TResult
        ' The evaluator never runs on Nothing, so a member of a possibly-Nothing object can be
        ' read in one expression.
        If o Is Nothing Then Return Nothing
        Return evaluator(o)
    End Function

    <Extension()>
    Public Function ReturnDefault(Of TInput, TResult)(ByVal o As TInput, ByVal evaluator As Func(Of TInput, TResult), ByVal DefaultValue As TResult) As TResult
        ' TInput is unconstrained, so for a non-nullable value type the test is False and the
        ' evaluator always runs; the default applies only to Nothing references or empty Nullable
        ' values.
        If o Is Nothing Then Return DefaultValue
        Return evaluator(o)
    End Function

    <Extension()>
    Public Function ReturnDefault(Of TInput)(ByVal o As TInput, ByVal DefaultValue As TInput) As TInput
        If o Is Nothing Then Return DefaultValue
        Return o
    End Function

#Region "Collection Extension"
    <Extension()>
    Public Function AppendItem(Of TKey, TValue)(ByVal o As Dictionary(Of TKey, TValue), ByVal NewKey As TKey, ByVal NewValue As TValue) As Dictionary(Of TKey, TValue)
        ' A Nothing dictionary is skipped and returned as Nothing; a duplicate key makes Add
        ' throw.
        If o IsNot Nothing Then
            o.Add(NewKey, NewValue)
        End If

        Return o
    End Function

    <Extension()>
    Public Function AppendItem(Of TValue)(ByVal o As List(Of TValue), ByVal NewValue As TValue) As List(Of TValue)
        If o IsNot Nothing Then
            o.Add(NewValue)
        End If

        Return o
    End Function

    <Extension()>
    Public Function AppendItem(Of TValue)(ByVal o As List(Of TValue), ByVal NewValue As TValue, ByVal Position As Integer) As List(Of TValue)
        ' Insert throws ArgumentOutOfRangeException when Position is below 0 or above Count.
        If o IsNot Nothing Then
            o.Insert(Position, NewValue)
        End If

        Return o
    End Function

#End Region

#Region "Try Action"
    <Extension>
    Public Sub TryAction(a As Action)
        ' Every exception from the action is swallowed, so failures are silent to the caller.
        Try
            a.Invoke
        Catch
        End Try
    End Sub

    <Extension>
    Public Function TryAction(Of TInput)(a As Func(Of TInput)) As TInput
        Try
            Return a.Invoke
        Catch
            ' On failure returns the default of TInput: Nothing for reference types, 0 for
            ' Integer.
            Return Nothing
        End Try
    End Function

    <Extension>
    Public Function TryAction(Of TInput)(a As Func(Of TInput), DefaultValue As TInput) As TInput
        Try
            Return a.Invoke
        Catch
            Return DefaultValue
        End Try
    End Function

#End Region

#Region "Disposable"
    <Extension>
    Public Function [Using](Of T As IDisposable, TOut)(disposable As T, ByVal func As Func(Of T, TOut)) As TOut
        ' Disposal happens once func returns or throws, so a result still referring to the object
        ' sees it disposed.
        Using disposable
            Return func(disposable)
        End Using
    End Function

    <Extension>
    Public Sub [Using](Of T As IDisposable)(disposable As T, ByVal action As Action(Of T))
        Using disposable
            action(disposable)
        End Using
    End Sub

#End Region

#Region "Array Extension"
    <Extension()>
    Public Function GetSegment(Of T)(array As T(), from As Integer, count As Integer) As System.ArraySegment(Of T)
        Return New ArraySegment(Of T)(array, from, count)
    End Function

    <Extension()>
    Public Function GetSegment(Of T)(array As T(), from As Integer) As System.ArraySegment(Of T)
        ' Count is Length - from: a 5-element array from 2 gives elements 2 to 4; from beyond
        ' Length gives a negative count that ArraySegment rejects.
        Return array.GetSegment(from, array.Length - from)
    End Function

    <Extension()>
    Public Function GetSegment(Of T)(array As T()) As System.ArraySegment(Of T)
        Return New ArraySegment(Of T)(array)
    End Function

    <Extension()>
    Public Function AsEnumerable(Of T)(arraySegment As System.ArraySegment(Of T)) As IEnumerable(Of T)
        ' Lazy: each enumeration skips Offset items of the underlying array, so later changes to
        ' that array show through.
        Return arraySegment.Array.Skip(arraySegment.Offset).Take(arraySegment.Count)
    End Function

    <Extension()>
    Public Function ToArray(Of T)(arraySegment As System.ArraySegment(Of T)) As T()
        ' Upper bound Count - 1 gives an empty array for an empty segment; Array.Copy makes the
        ' result independent of the source array.
        Dim arr(arraySegment.Count - 1) As T
        Array.Copy(arraySegment.Array, arraySegment.Offset, arr, 0, arraySegment.Count)
        Return arr
    End Function

#End Region

#Region "List Extension"
    ''' <summary>
    ''' copy of slice
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Function Slice(Of T)(ByVal source As List(Of T), ByVal StartPosition As Integer, len As Integer) As T()
        ' Copies len items from StartPosition: start 2, len 3 copies items 2, 3 and 4. Passing the
        ' list end throws from the indexer; len 0 gives an empty array.
        Dim res(len - 1) As T

        For i As Integer = 0 To len - 1
            res(i) = source(i + StartPosition)
        Next
        Return res
    End Function
#End Region

#Region "Enum Flags"
    Private Sub CheckIsEnum(Of T)(withFlags As Boolean)
        If Not GetType(T).IsEnum Then
            Throw New ArgumentException(String.Format("Type '{0}' is not an enum", GetType(T).FullName))
        End If
        ' Flag helpers need both an enum type and the Flags attribute; either failure raises
        ' ArgumentException naming the type.
        If withFlags AndAlso Not Attribute.IsDefined(GetType(T), GetType(FlagsAttribute)) Then
            Throw New ArgumentException(String.Format("Type '{0}' doesn't have the 'Flags' attribute", GetType(T).FullName))
        End If
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function IsFlagSet(Of T As Structure)(value As T, flag As T) As Boolean
        ' Tests overlap, not containment: value 5 with flag 3 gives 5 And 3 = 1, so True, and a
        ' zero flag is never set. Convert.ToInt32 throws OverflowException outside the Int32
        ' range.
        Dim lValue As Integer = Convert.ToInt32(value)
        Dim lFlag As Integer = Convert.ToInt32(flag)
        Return (lValue And lFlag) <> 0
    End Function

    <Runtime.CompilerServices.Extension>
    Public Iterator Function GetFlags(Of T As Structure)(value As T) As IEnumerable(Of T)
        ' Being an iterator, the enum check runs when enumeration starts, not at the call.
        CheckIsEnum(Of T)(True)
        ' Each declared member overlapping value is yielded, composites too: value 5 yields
        ' members 1 and 4, plus a member 3 if declared; zero-valued members never.
        For Each flag As T In [Enum].GetValues(GetType(T)).Cast(Of T)()
            If value.IsFlagSet(flag) Then
                Yield flag
            End If
        Next
    End Function

    Public Function SetFlags(Of T As Structure)(value As T, flags As T, [on] As Boolean) As T
        CheckIsEnum(Of T)(True)
        ' Works in Int64 so long-based enums fit; on ORs the flags in, off clears them with And
        ' Not, e.g. 6 with flag 2 off gives 4.
        Dim lValue As Long = Convert.ToInt64(value)
        Dim lFlag As Long = Convert.ToInt64(flags)
        If [on] Then
            lValue = lValue Or lFlag
        Else
            lValue = lValue And (Not lFlag)
        End If
        Return DirectCast([Enum].ToObject(GetType(T), lValue), T)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function SetFlags(Of T As Structure)(value As T, flags As T) As T
        Return SetFlags(value, flags, True)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ClearFlags(Of T As Structure)(value As T, flags As T) As T
        Return SetFlags(value, flags, False)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function CombineFlags(Of T As Structure, IConvertible)(flags As IEnumerable(Of T)) As T
        CheckIsEnum(Of T)(True)
        ' Starting from 0 means an empty sequence gives the enum's zero value; each flag is ORed
        ' in.
        Dim lValue As Long = 0
        For Each flag As T In flags
            Dim lFlag As Long = Convert.ToInt64(flag)
            lValue = lValue Or lFlag
        Next
        Return DirectCast([Enum].ToObject(GetType(T), lValue), T)
    End Function
#End Region

End Module
