' Turns a line-based text call-record stream from the PBX into saved call records, and optionally
' into rows of a details table that keep every raw field. ParseRow picks a parser for each line
' from the line's shape and from _waitLineNumber. The first-row parsers and the second- and
' third-row parsers all fill the shared _currentCall, and AddResults flushes it. A and C records
' are held per party pair and attached to the next call for that pair. S records are kept so that
' later X and E records can be linked to them as parents. Option Compare Text makes the =
' comparisons on record types case-insensitive.
Option Compare Text

Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Logger
Imports QuataRo.Tariscope

Public Class ParserAvayaMeridian
	Inherits ParserTextStream

	''' <summary>
	''' The non-read-only columns of this table become the column list of the extended insert, and
	''' GETDETAILSTABLENAME reports the table name to callers.
	''' </summary>
	Private Const TABLENAME_DETAILS As String = "CallsM1"
	Private Const PBX_NAME As String = "Nortel Meridian 1/CS 1000"

	''' <summary>
	''' Loaded on each equipment change: SaveAllFields enables the extended insert,
	''' AgressiveUnanswered reclassifies calls to trunks, and SkipDRecords suppresses saving of D
	''' records.
	''' </summary>
	Private _cdrFormat As MeridianConfiguration

	''' <summary>
	''' Built once per equipment change and reused for every saved call. Only its connection and
	''' parameter values change per call, and Close disposes it.
	''' </summary>
	Private _insertExtendedCommand As SqlCommand

	Public Sub New()
		MyBase.New
	End Sub

	Public Sub New(ConnectionString As String)
		MyBase.New(ConnectionString)
	End Sub

	Public Sub New(ConnectionString As String, DatabaseWriter As CallsController)
		MyBase.New(ConnectionString, DatabaseWriter)
	End Sub

	Public Overrides ReadOnly Property PBXName As String
		Get
			Return PBX_NAME
		End Get
	End Property

	Public Overrides Function IsSupported(featureType As PbxParserFeature) As Boolean
		Select Case featureType
			Case PbxParserFeature.Trunks
				Return True
			Case PbxParserFeature.Stations
				Return True
			Case PbxParserFeature.SetArsCodes
				Return True
			Case PbxParserFeature.SetSaveAllFields
				Return True
			Case PbxParserFeature.DbStructureUpgrades
				Return True
			Case PbxParserFeature.CustomGroups
				Return True
			Case Else
				Return MyBase.IsSupported(featureType)
		End Select
	End Function

	Protected Overrides Sub OnEquipmentChanged()
		MyBase.OnEquipmentChanged()
		' Replacing these maps drops any pending authorisation codes, project codes and transfer
		' starts left over from the previous equipment.
		Authorization = New Dictionary(Of String, CodeInfo)()
		ProjectCodes = New Dictionary(Of String, CodeInfo)()
		TransferStarts = New Dictionary(Of Int64, Common.CallItem)()
		Call ClearResults()
		' Passes a configuration with SaveAllFields on, AgressiveUnanswered off and SkipDRecords
		' on to ReadCdrFormat, which returns the settings actually used.
		_cdrFormat = ReadCdrFormat(Of MeridianConfiguration)(New MeridianConfiguration With {.SaveAllFields = True, .AgressiveUnanswered = False, .SkipDRecords = True})

		Using cn As SqlConnection = MSSQL.GetNewConnection(_connectionString)
			' FMTONLY ON makes the server return only column metadata, so the schema is read
			' without fetching any rows.
			Dim cmd As New SqlCommand(String.Format("SET FMTONLY ON; SELECT * FROM dbo.{0};SET FMTONLY OFF", TABLENAME_DETAILS), cn)

			Dim sqlFields As New System.Text.StringBuilder
			Dim sqlParameters As New System.Text.StringBuilder

			_insertExtendedCommand = New SqlCommand
			Using reader As SqlDataReader = cmd.ExecuteReader
				Dim schema As DataTable = reader.GetSchemaTable
				For Each row As DataRow In schema.Rows
					' Read-only columns, such as identity or computed ones, cannot take inserted
					' values, so they get neither a field nor a parameter.
					If Not CBool(row("IsReadOnly")) Then
						Dim fieldName As String = row("ColumnName").ToString()
						sqlFields.Append(fieldName & ",")
						sqlParameters.Append("@" & fieldName & ",")

						' Each parameter is seeded with an empty string and later set by name in
						' the save callback. Any column that AddResults never sets is inserted as
						' an empty string.
						_insertExtendedCommand.Parameters.AddWithValue("@" & fieldName, "")
					End If
				Next
				' Removes the trailing comma from both lists. With no writable columns the length
				' would drop below zero and this line would throw.
				sqlFields.Length -= 1
				sqlParameters.Length -= 1
			End Using

			' For writable columns RecType and RecNum this yields "INSERT INTO
			' dbo.CallsM1(RecType,RecNum) VALUES(@RecType,@RecNum)".
			_insertExtendedCommand.CommandText = String.Format("INSERT INTO dbo.{2}({0}) VALUES({1})", sqlFields.ToString(), sqlParameters.ToString(), TABLENAME_DETAILS)
		End Using
	End Sub

	Public Overrides Function CustomCommand(parameters() As String) As Object
		' Commands that return here answer directly. SETYEAR and unrecognised commands fall
		' through to the base class result.
		Select Case parameters(0)
			Case "EQUIPMENT"
				Return "Avaya-Nortel Meridian 1, Communication Server 1000, Norstar (SL1)"
			Case "PREFERREDSOURCE"
				Return "Serial port"
			Case "GETDETAILSTABLENAME"
				Return TABLENAME_DETAILS
			Case "SETYEAR"
				' Kept as text and converted with CInt in ParseRow. An empty value means the
				' current year is used.
				_forceYear = parameters(1)
			Case "FORMATAUXID"
				Dim item As String = parameters(1).Trim
				If String.IsNullOrEmpty(item) Then
					Return String.Empty
				ElseIf Not ParserCommon.IsTN(item) Then
					Return String.Empty
				Else
					' A value accepted by IsTN is split on dots, and its first four parts are
					' converted to numbers for ConvertTN. Empty or non-TN input gives an empty
					' string.
					Dim tn = item.Split("."c)
					Return ParserCommon.ConvertTN(tn(0).Val, tn(1).Val, tn(2).Val, tn(3).Val)
				End If
			Case "GETAUXTYPES"
				'http://www.armcl.ualberta.ca/inst/telecom/documents/Nortel_Meridian_Flexible_Data_Union_Printer_Keycode_Printouts.pdf
				Return "500;500M;1250;2000;2003;2006;2006M;2008;2009;2009M;2016;2018;2216;2216M;2250;2616;2616M;2009;3901;3902;3903;3904;3905".Replace(";", vbCr) & _
						";1110;1120;1130;1140;1145;1150;1160;2001;2002;2004;2004p1;2004p2;2007;2033;2210;2211;2212;6140;6140;3903V;3903H;3904V;3904H;I2001;I2002;I2004;I2050;1210;1220;1230".Replace(";", vbCr)
		End Select
		Return MyBase.CustomCommand(parameters)
	End Function

	Public Overrides Sub Close()
		' The base class closes first, then the prepared insert command is released.
		MyBase.Close()
		If _insertExtendedCommand IsNot Nothing Then
			_insertExtendedCommand.Dispose()
		End If
	End Sub

	''' <summary>
	''' Pending authorisation or project code, keyed by party pair until a call for that pair
	''' consumes it. Only Code is read when the code is attached.
	''' </summary>
	Private Class CodeInfo
		Public DN As String
		Public AuxID As String
		Public Code As String
	End Class


	Protected Overrides Sub ParseRow(row As String)
		' NUL characters from the serial line are removed before the blank check, so a line made
		' only of NULs is ignored.
		row = row.Replace(vbNullChar, String.Empty)
		If row.IsNullOrWhitespace Then Return
		' Recomputed for every row. Only its Year is used, as the year appended to the month/day
		' text in timestamps.
		_baseDate = If(_forceYear.IsNotEmpty, New Date(CInt(_forceYear), 1, 1), Date.Now.Date)
		' A first row is longer than 24 characters and begins with a letter, a space and a digit,
		' as in a record type followed by the record number.
		If row.Length > 24 AndAlso row.Substring(0, 1).IsLike("[A-Z]") AndAlso row.Substring(1, 1) = New String(" "c, 1) AndAlso row.Substring(2, 1).IsLike("#") Then
			Call ParseFirstRow(row)
		ElseIf _waitLineNumber = 2 Then
			If row.StartsWith(" &") AndAlso _isNewFormat Then
				Call ParseSecondRowNewFormat(row)
			ElseIf row.StartsWith(" & ") Then
				Call ParseSecondRowGH(row)
			ElseIf row.StartsWith(New String(" "c, 2)) AndAlso Char.IsNumber(row(2)) Then
				Call ParseSecondRowClidOnly(row)
			ElseIf row.StartsWith(New String(" "c, 9)) AndAlso Char.IsNumber(row(9)) OrElse
				row.StartsWith(New String(" "c, 24)) AndAlso row.Substring(24).ToUpper().IsLike("#*X") Then
				Call ParseSecondRowGeneric(row)
			Else
				Call Logger.Debug(String.Format("Waiting for second row, but incorrect row received: {0}", row))
			End If
		ElseIf _waitLineNumber = 3 Then
			' The new format expects " &" with a colon or space at index 4. The old format expects
			' " & " and three digits at columns 39 to 41. Rows that match neither are logged, and
			' _waitLineNumber is left unchanged.
			If If(_isNewFormat,
					row.Length > 5 AndAlso row.Substring(0, 2) = " &" AndAlso (row.Substring(4, 1) = ":" OrElse row.Substring(4, 1) = New String(" "c, 1)),
					row.Length > 40 AndAlso row.Substring(0, 3) = " & " AndAlso row.Substring(39, 3).IsNumeric) Then
				Call ParseThirdRow(row)
			Else
				Call Logger.Debug(String.Format("Waiting for third row, but incorrect row received: {0}", row))
			End If
		End If
	End Sub

	Private Sub ParseFirstRow(row As String)
		' A previous call that was never flushed, because its record had fewer lines than
		' expected, is saved before its state is overwritten.
		If _isNotCleared Then
			Call AddResults()
		End If
		_isNotCleared = True
		_waitLineNumber = 2

		Call ParseMainFields(row)

		_isNewFormat = False
		' A colon at column 36 of a row of at least 50 characters marks the new layout. The flag
		' also steers how the second and third rows are parsed.
		If row.Length >= 50 AndAlso row.Substring(36, 1) = ":" Then _isNewFormat = True

		If _isNewFormat Then
			Call ParseNewFormatDurationDialnumber(row)
		Else
			' Aux ID must be parsed before the duration because it sets _oldFormatShifted, which
			' moves the duration and dial number columns.
			Call ParseAuxID(row)
			Call ParseDurationAndDialnumber(row)
		End If

		Call ParseTimeStamp(row)

		' The raw party texts, with prefixes, are kept for the extended table before the prefixes
		' are stripped. For example, "ATTN01" becomes "01" and "TN123" becomes "123".
		_currentCall.RealOriginator = _currentCall.Originator
		_currentCall.RealTerminator = _currentCall.Terminator

		If _currentCall.Originator.StartsWith("ATTN") Then _currentCall.Originator = _currentCall.Originator.Substring(4)
		If _currentCall.Terminator.StartsWith("ATTN") Then _currentCall.Terminator = _currentCall.Terminator.Substring(4)
		If _currentCall.Originator.StartsWith("TN") Then _currentCall.Originator = _currentCall.Originator.Substring(2)
		If _currentCall.Terminator.StartsWith("TN") Then _currentCall.Terminator = _currentCall.Terminator.Substring(2)

		_currentCall.Originator = MeridianTrunks.ToTariscopeTrunk(_currentCall.Originator)
		_currentCall.Terminator = MeridianTrunks.ToTariscopeTrunk(_currentCall.Terminator)

		' In single-line streams nothing more belongs to this call, so it is flushed immediately.
		If _formatRowCountType = 1 Then Call AddResults()
	End Sub

	Private Sub ParseThirdRow(row As String)
		' Setting 4 means no further line is expected, so any non-first row is ignored until the
		' next first row.
		_waitLineNumber = 4
		' Fixed columns: TTA 2-6, Redir 7, TWT 8-12, BLID 14-29, M911 31, and the hundred-hour
		' count at 39-41. The third row always ends the record.
		_currentCall.TTA = row.Substring(2, 5).Trim()
		_currentCall.Redir = row.Substring(7, 1).Trim()
		_currentCall.TWT = row.Substring(8, 5).Trim()
		_currentCall.BLID = ParserCommon.ParseCLID(row.Substring(14, 16))
		_currentCall.M911 = row.Substring(31, 1).Trim()
		_currentCall.Hour100 = row.Substring(39, 3).Val
		Call AddResults()
	End Sub

	Private Sub ParseSecondRowGeneric(row As String)
		_waitLineNumber = 3
		' The layouts are told apart by blank gaps and by exact row length: TENs with CLID;
		' charges only (21 characters); charges with CLID (40); TENs with charges (37); TENs,
		' charges and CLID (56); and feature-group ANI with DNIS after 39 blanks.
		If row.StartsWith(New String(" "c, 9)) AndAlso row.Substring(12, 5) = New String(" "c, 5) AndAlso row.Substring(20, 4) = New String(" "c, 4) Then
			_currentCall.Origteno = row.Substring(9, 3).Val
			_currentCall.Terteno = row.Substring(17, 3).Val
			_currentCall.CLID = ParserCommon.ParseCLID(row.Substring(24, 16))

			' In two-line streams the second row completes the record, so it is flushed here. The
			' same rule repeats in every branch and in the other second-row parsers.
			If _formatRowCountType = 2 Then Call AddResults()
		ElseIf row.StartsWith(New String(" "c, 9)) AndAlso row.Substring(14, 1) = New String(" "c, 1) AndAlso row.Length = 21 Then
			_currentCall.ChgInfo = row.Substring(9, 5).Val
			_currentCall.CallChg = row.Substring(15, 6).Val
			If _formatRowCountType = 2 Then Call AddResults()
		ElseIf row.StartsWith(New String(" "c, 9)) AndAlso row.Substring(14, 1) = New String(" "c, 1) AndAlso row.Length = 40 Then
			_currentCall.ChgInfo = row.Substring(9, 5).Val
			_currentCall.CallChg = row.Substring(15, 6).Val
			_currentCall.CLID = ParserCommon.ParseCLID(row.Substring(24, 16))
			If _formatRowCountType = 2 Then Call AddResults()
		ElseIf row.StartsWith(New String(" "c, 9)) AndAlso row.Length = 37 Then
			_currentCall.Origteno = row.Substring(9, 3).Val
			_currentCall.Terteno = row.Substring(17, 3).Val
			_currentCall.ChgInfo = row.Substring(25, 5).Val
			_currentCall.CallChg = row.Substring(31, 6).Val
			If _formatRowCountType = 2 Then Call AddResults()
		ElseIf row.StartsWith(New String(" "c, 9)) AndAlso row.Length = 56 Then
			_currentCall.Origteno = row.Substring(9, 3).Val
			_currentCall.Terteno = row.Substring(17, 3).Val
			_currentCall.ChgInfo = row.Substring(25, 5).Val
			_currentCall.CallChg = row.Substring(31, 6).Val
			_currentCall.CLID = ParserCommon.ParseCLID(row.Substring(40, 16))
			If _formatRowCountType = 2 Then Call AddResults()
		ElseIf row.StartsWith(" &") AndAlso row.Substring(2, 39) = New String(" "c, 39) Then
			_currentCall.Fgdani1 = row.Substring(41, 2).Val
			_currentCall.Fgdani2 = row.Substring(44, 3).Val
			_currentCall.Fgdani3 = row.Substring(47, 3).Val
			_currentCall.Fgdani4 = row.Substring(50, 4).Val
			_currentCall.DNIS = row.Substring(55, 4).Trim
			If _formatRowCountType = 2 Then Call AddResults()
		Else
			Call Logger.Debug("Waiting for second row, but no second row detected; row text: {0}", row)
		End If
	End Sub

	Private Sub ParseSecondRowNewFormat(row As String)
		' _waitLineNumber is set before any substring is read, so a malformed row still leaves the
		' parser waiting for the third row.
		Try
			_waitLineNumber = 3

			' Each field is read only when the row reaches its column, so a truncated row still
			' fills the leading fields. Any field whose column is not reached keeps its earlier
			' value.
			If row.Length >= 16 Then _currentCall.CLID = ParserCommon.ParseCLID(row.Substring(2, 16))
			If row.Length >= 24 Then _currentCall.ChgInfo = row.Substring(19, 5).Val
			If row.Length >= 31 Then _currentCall.CallChg = row.Substring(25, 6).Val
			If row.Length >= 35 Then _currentCall.Fgdani1 = row.Substring(32, 2).Val
			If row.Length >= 38 Then _currentCall.Fgdani2 = row.Substring(35, 3).Val
			If row.Length >= 41 Then _currentCall.Fgdani3 = row.Substring(38, 3).Val
			If row.Length >= 45 Then _currentCall.Fgdani4 = row.Substring(41, 4).Val
			If row.Length >= 53 Then _currentCall.DNIS = row.Substring(46, 7).Trim()
			If row.Length >= 65 Then _currentCall.OrigAuxID = row.Substring(54, 11).Trim()
			If row.Length >= 77 Then _currentCall.TermAuxID = row.Substring(66, 11).Trim()
			If row.Length >= 81 Then _currentCall.Origteno = row.Substring(78, 3).Val
			If row.Length >= 85 Then _currentCall.Terteno = row.Substring(82, 3).Val

			If _formatRowCountType = 2 Then Call AddResults()
		Catch ex As Exception
			Call Logger.Debug("Error parsing second row new format: {0}; row text: {1}", ex.Message, row)
		End Try
	End Sub

	Private Sub ParseSecondRowClidOnly(row As String)
		Try
			_waitLineNumber = 3

			Dim testValue As String = row.Substring(2, 16)
			' Accepted only when the 16 characters look like digits followed by an X. A CLID
			' already set from the first row is not overwritten.
			If testValue.IsLike("#*[Xx]*") Then
				If String.IsNullOrEmpty(_currentCall.CLID) Then
					_currentCall.CLID = ParserCommon.ParseCLID(testValue)
				End If
			End If

			If _formatRowCountType = 2 Then Call AddResults()
		Catch ex As Exception
			Call Logger.Debug("Error parsing second row Clid Only: {0}; row text: {1}", ex.Message, row)
		End Try
	End Sub

	Private Sub ParseSecondRowGH(row As String)
		Try
			' Padding by 30 spaces lets the fixed columns up to index 39 be read from short rows
			' without an out-of-range error.
			row &= New String(" "c, 30)
			_waitLineNumber = 3

			_currentCall.InPack = row.Substring(3, 10).Val
			_currentCall.OutPack = row.Substring(14, 10).Val
			_currentCall.CLID = ParserCommon.ParseCLID(row.Substring(24, 16))
			' A CLID that still contains a space after ParseCLID is dropped rather than stored
			' with an embedded gap.
			If _currentCall.CLID.Contains(" ") Then
				_currentCall.CLID = String.Empty
			End If

			If _formatRowCountType = 2 Then Call AddResults()
		Catch ex As Exception
			Call Logger.Debug("Error parsing second row (G,H): {0}; row text: {1}", ex.Message, row)
		End Try
	End Sub

	Private Sub ParseAuxID(row As String)
		Try
			' In the old layout, an aux ID at columns 25-35 pushes the later fields 12 columns to
			' the right, for example duration at 49 instead of 37. _oldFormatShifted records that
			' shift.
			Dim itemValue As String = row.Substring(25, 11).Trim()
			If {"N", "A", "B", "C", "E", "F", "M", "P", "Q", "R", "S", "X", "D"}.Contains(_currentCall.RecType) Then
				If ParserCommon.IsTN(itemValue) Then
					' The TN is given to whichever party is a numeric extension, the originator
					' being checked first. If neither party is numeric, the aux ID is discarded
					' but the shift is still recorded.
					If _currentCall.Originator.Trim().IsLike("#*") Then
						_currentCall.OrigAuxID = itemValue
						_oldFormatShifted = True
					ElseIf _currentCall.Terminator.Trim().IsLike("#*") Then
						_currentCall.TermAuxID = itemValue
						_oldFormatShifted = True
					End If
				ElseIf itemValue = String.Empty Then
					_oldFormatShifted = True
				End If
			ElseIf _currentCall.RecType = "L" Then
				If ParserCommon.IsTN(itemValue) Then
					_currentCall.OrigAuxID = itemValue
					_oldFormatShifted = True
				ElseIf itemValue = New String(" "c, 11) Then
					_oldFormatShifted = True
				End If
				itemValue = row.Substring(37, 11).Trim()
				If ParserCommon.IsTN(itemValue) Then
					_currentCall.TermAuxID = itemValue
				End If
			ElseIf itemValue = New String(" "c, 11) Then
				_oldFormatShifted = True
			End If
		Catch ex As Exception
			Call Logger.Debug(String.Format("Parse Aux ID exception: {0}; row: {1}", ex.Message, row))
		End Try
	End Sub

	Private Sub ParseDurationAndDialnumber(row As String)
		Try
			' The six padding spaces let the fixed-column reads near the end of short rows
			' succeed.
			row &= "      "
			' L records are skipped here because ParseTimeStamp reads their duration together with
			' their TENs.
			If _currentCall.RecType <> "L" Then
				_currentCall.Duration = 0
				Dim value As String
				If _oldFormatShifted Then
					value = row.Substring(49, 8)
					' The duration stays 0 unless the 8 characters look like h:m:s.
					If value.IsLike("*:*:*") Then _currentCall.Duration = TimeSpan.Parse(value).TotalSeconds

					' When the three characters after the duration match a dot, a digit and a
					' space, the dial number starts two columns later, at 60 instead of 58.
					If row.Substring(57, 3).IsLike(".# ") Then
						value = row.Substring(60)
					Else
						value = row.Substring(58)
					End If
					If value.StartsWith("A") OrElse value.StartsWith("E") Then
						_currentCall.DigitType = value.Substring(0, 1)
						value = value.Substring(2)
					End If

					If String.IsNullOrEmpty(value) Then value = " "
					' For A records the whole tail from the duration column is kept as the value.
					' AddResults stores that value as the authorisation code.
					If _currentCall.RecType = "A" Then value = row.Substring(49)
				Else

					' G and H records keep their duration at column 51 and have no dial number, so
					' value becomes a single space.
					If _currentCall.RecType = "G" OrElse _currentCall.RecType = "H" Then
						value = row.Substring(51, 8)
					Else
						value = row.Substring(37, 8)
					End If
					If value.IsLike("*:*:*") Then _currentCall.Duration = TimeSpan.Parse(value).TotalSeconds

					If _currentCall.RecType = "G" OrElse _currentCall.RecType = "H" Then
						value = " "
					Else
						If row.Substring(45, 3).IsLike(".# ") Then
							value = row.Substring(48)
						Else
							value = row.Substring(46)
						End If
					End If

					If String.IsNullOrEmpty(value) Then value = " "
					If _currentCall.RecType = "A" Then value = row.Substring(37)
				End If

				' A two-character prefix sets the digit type. "C " means the rest is a calling
				' number, so it goes to CLID and the dial number is left empty.
				Select Case value.Substring(0, 2)
					Case "A "
						_currentCall.DigitType = "A"
						value = value.Substring(2)
					Case "C "
						_currentCall.DigitType = "C"
						_currentCall.CLID = value.Substring(2).Trim()
						value = String.Empty
					Case "E "
						_currentCall.DigitType = "E"
						value = value.Substring(2)
				End Select
				_currentCall.Dialnumber = ParserCommon.DelAllex(value).Trim()
			End If
		Catch ex As Exception
			Call Logger.Debug(String.Format("Parse Duration and dialnumber exception: {0}; row: {1}", ex.Message, row))
		End Try
	End Sub

	Private Sub ParseMainFields(row As String)
		Try
			' Reset for every record because ParseAuxID sets the flag only when it detects the
			' shifted layout.
			_oldFormatShifted = False
			_currentCall.RecType = row.Substring(0, 1)
			' I, T and P records stop after the type, so their party and number fields keep the
			' defaults of a fresh item.
			If _currentCall.RecType = "I" OrElse _currentCall.RecType = "T" Then Return
			If _currentCall.RecType = "P" Then Return

			Dim value As String = row.Substring(2, 3)
			If value.IsNumeric Then _currentCall.RecNum = value.Val

			value = row.Substring(6, 2)
			If value.IsNumeric Then _currentCall.Customer = value.Val

			' G and H records use four adjacent 7-character columns: originator, originator aux,
			' terminator and terminator aux.
			If _currentCall.RecType = "G" OrElse _currentCall.RecType = "H" Then
				_currentCall.Originator = row.Substring(9, 7).Trim()
				_currentCall.OrigAuxID = row.Substring(16, 7).Trim()
				_currentCall.Terminator = row.Substring(24, 7).Trim()
				_currentCall.TermAuxID = row.Substring(31, 7).Trim()
			Else
				value = row.Substring(9, 7).Trim()
				' A "DN" prefix is removed. Otherwise the text is kept only if it looks like a
				' trunk, an attendant, an extension, a TN or call forward; any other text leaves
				' the field unchanged.
				If value.IsLike("DN*") Then
					_currentCall.Originator = value.Substring(2).Trim
				ElseIf value.StartsWith("T") OrElse value.StartsWith("A") OrElse
						value.IsLike("#*") OrElse value.StartsWith("ATTN") OrElse
							value.StartsWith("TN") OrElse value.StartsWith("CF") Then
					_currentCall.Originator = value
				End If

				value = row.Substring(17, 7).Trim()
				If value.IsLike("DN*") Then
					_currentCall.Terminator = value.Substring(2).Trim
				ElseIf value.StartsWith("T") OrElse value.StartsWith("A") OrElse
						value.IsLike("#*") OrElse value.StartsWith("ATTN") OrElse
						value.StartsWith("TN") OrElse value.StartsWith("CF") Then
					_currentCall.Terminator = value
				End If
			End If
		Catch ex As Exception
			Call Logger.Debug(String.Format("Parse main exception: {0}; row: {1}", ex.Message, row))
		End Try
	End Sub

	Private Sub ParseNewFormatDurationDialnumber(row As String)
		Try
			Dim value As String = row.Substring(40, 8)
			' The duration at columns 40-47 may have more than 23 hours. TimeSpan.Parse rejects
			' that, so it is rewritten as days:hours:minutes:seconds; "25:03:10" becomes
			' "1:1:03:10", which is 90190 seconds.
			Dim dateRe As New System.Text.RegularExpressions.Regex("\d+:\d{2}:\d{2}")
			If dateRe.IsMatch(value) Then
				Dim partValue As String() = value.Split(":")
				If partValue(0).IsNumeric Then
					Dim hoursValue As Integer = CInt(partValue(0))
					If hoursValue > 23 Then
						value = String.Format("{0}:{1}:{2}:{3}", hoursValue \ 24, hoursValue Mod 24, partValue(1), partValue(2))
					End If
				End If
				_currentCall.Duration = CInt(TimeSpan.Parse(value).TotalSeconds)
			End If

			' The digit type sits at column 51 and the dial number runs from column 52 to the end
			' of the row.
			value = row.Substring(51, 1).Trim()
			If Not String.IsNullOrEmpty(value) Then _currentCall.DigitType = value
			value = row.Substring(52).Trim()
			If Not String.IsNullOrEmpty(value) Then
				_currentCall.Dialnumber = ParserCommon.DelAllex(value)
			End If
		Catch ex As Exception
			Call Logger.Debug(String.Format("Parse new format duration exception: {0}; row: {1}", ex.Message, row))
		End Try
	End Sub

	Private Function TryParseTimeStampDateTime(DateCandidate As String, TimeCandidate As String) As Boolean
		Try
			Dim result As Boolean = False
			' The date text is month/day. The year from _baseDate is appended and parsed with the
			' invariant culture, so the result does not depend on the machine's locale.
			If DateCandidate.IsLike("*/*") Then
				_currentCall.RecDateTime = Date.ParseExact(DateCandidate & "/" & _baseDate.Year, "MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
			End If
			' Without a date part, the time is added to whatever date RecDateTime already holds.
			' True is returned only when a time was applied. An exception returns False, but a
			' date already assigned is kept.
			If TimeCandidate.IsLike("*:*") Then
				_currentCall.RecDateTime = _currentCall.RecDateTime.Date.Add(TimeSpan.Parse(TimeCandidate))
				result = True
			Else
				result = False
			End If
			Return result
		Catch
			Return False
		End Try
	End Function

	Private Sub ParseTimeStamp(row As String)
		Try
			If _isNewFormat Then
				' New layout: date at 25-29 and time at 31-38.
				Call TryParseTimeStampDateTime(row.Substring(25, 5), row.Substring(31, 8))
			Else
				If Not {"L", "T", "I"}.Contains(_currentCall.RecType) Then
					' Old layout: shifted rows read the date at 37, G and H rows at 39, and other
					' rows try 25 first and fall back to 31 when no time is found there.
					If _oldFormatShifted Then
						Call TryParseTimeStampDateTime(row.Substring(37, 5), row.Substring(43, 5))
					ElseIf _currentCall.RecType = "G" OrElse _currentCall.RecType = "H" Then
						Call TryParseTimeStampDateTime(row.Substring(39, 5), row.Substring(45, 5))
					Else
						If Not TryParseTimeStampDateTime(row.Substring(25, 5), row.Substring(31, 5)) Then
							Call TryParseTimeStampDateTime(row.Substring(31, 5), row.Substring(37, 5))
						End If
					End If
				ElseIf _currentCall.RecType = "L" Then
					' For L records the date, time, duration and TENs sit together. An unshifted
					' row tries the columns at 25 first and falls back to the ones at 49.
					If _oldFormatShifted Then
						If TryParseTimeStampDateTime(row.Substring(49, 5), row.Substring(55, 5)) Then
							Dim value As String = row.Substring(61, 8)
							If value.IsLike("*:*:*") Then _currentCall.Duration = CInt(TimeSpan.Parse(value).TotalSeconds)

							_currentCall.Origteno = row.Substring(70, 3).Val
							_currentCall.Terteno = row.Substring(74, 3).Val
						End If
					Else
						If TryParseTimeStampDateTime(row.Substring(25, 5), row.Substring(31, 5)) Then
							Dim value As String = row.Substring(37, 8)
							If value.IsLike("*:*:*") Then _currentCall.Duration = CInt(TimeSpan.Parse(value).TotalSeconds)

							_currentCall.Origteno = row.Substring(46, 3).Val
							_currentCall.Terteno = row.Substring(50, 3).Val
						ElseIf TryParseTimeStampDateTime(row.Substring(49, 5), row.Substring(55, 5)) Then
							Dim value As String = row.Substring(61, 8)
							If value.IsLike("*:*:*") Then _currentCall.Duration = CInt(TimeSpan.Parse(value).TotalSeconds)

							_currentCall.Origteno = row.Substring(70, 3).Val
							_currentCall.Terteno = row.Substring(74, 3).Val
						End If
					End If
				ElseIf _currentCall.RecType = "I" OrElse
					_currentCall.RecType = "T" Then
					Call TryParseTimeStampDateTime(row.Substring(25, 5), row.Substring(31, 5))
				End If
			End If
		Catch ex As Exception
			Call Logger.Debug(String.Format("Parse Timestamp exception: {0}; row: {1}", ex.Message, row))
		End Try
	End Sub

	''' <summary>
	''' Set by the SETYEAR command. When empty, timestamps take the current year.
	''' </summary>
	Private _forceYear As String

	''' <summary>
	''' Pending A and C codes keyed by originator text concatenated with terminator text. Each code
	''' is consumed by the first later call record with the same pair.
	''' </summary>
	Private Authorization As Dictionary(Of String, CodeInfo)
	Private ProjectCodes As Dictionary(Of String, CodeInfo)
	''' <summary>
	''' Saved S records keyed by their call ID. They wait to be linked as parents by X or E records,
	''' which remove them once they are linked.
	''' </summary>
	Private TransferStarts As Dictionary(Of Int64, Common.CallItem)

	''' <summary>
	''' 0 until learned, otherwise the number of lines per record. The first flush of a record that
	''' is neither D nor L sets it to _waitLineNumber - 1: a flush from the next first row with wait
	''' 2 gives 1, with wait 3 gives 2, and a flush from the third row (wait 4) gives 3.
	''' </summary>
	Private _formatRowCountType As Integer
	Private _isNewFormat As Boolean
	''' <summary>
	''' 2 after a first row, 3 after a second row, and 4 once the third row has been read.
	''' </summary>
	Private _waitLineNumber As Integer
	Private _oldFormatShifted As Boolean

	Private _baseDate As Date
	''' <summary>
	''' True between a first row and the flush of that call, so the next first row knows whether a
	''' flush is still owed.
	''' </summary>
	Private _isNotCleared As Boolean

	''' <summary>
	''' Filled by the row parsers and replaced by a fresh item in ClearResults after every flush.
	''' </summary>
	Private _currentCall As New MeridianCallItem()

	''' <summary>
	''' Flushes _currentCall. A and C records are only remembered. Other records become a call
	''' through DatabaseWriter, with transfer links and optional extended fields. Every path except
	''' the unlinkable E case ends with ClearResults.
	''' </summary>
	Private Sub AddResults()
		If _formatRowCountType = 0 Then
			If _currentCall.RecType <> "D" AndAlso _currentCall.RecType <> "L" Then
				_formatRowCountType = _waitLineNumber - 1
			End If
		End If

		Dim trunkPair As String = _currentCall.Originator & _currentCall.Terminator
		If _currentCall.RecType = "A" Then
			' A repeated authorisation code for the same pair replaces the pending one.
			Authorization(trunkPair) = New CodeInfo With {
				.AuxID = _currentCall.OrigAuxID,
				.DN = _currentCall.Originator,
				.Code = _currentCall.Dialnumber
				}
			Call ClearResults()
		ElseIf _currentCall.RecType = "C" Then
			' Removing before adding gives the same replace-on-repeat behaviour as the indexer
			' used for authorisation codes.
			If ProjectCodes.ContainsKey(trunkPair) Then
				ProjectCodes.Remove(trunkPair)
			End If
			ProjectCodes.Add(trunkPair, New CodeInfo With {
				.AuxID = _currentCall.OrigAuxID,
				.DN = _currentCall.Originator,
				.Code = _currentCall.Dialnumber
				})
			Call ClearResults()
		Else
			Dim CallDetails As Common.CallItem = DatabaseWriter.CreateCall()
			CallDetails.CallDateTime = _currentCall.RecDateTime

			' A pending code is consumed by this call whatever its record type, including D
			' records that are then skipped from saving.
			If Authorization.ContainsKey(trunkPair) Then
				CallDetails.AuthCode = Authorization(trunkPair).Code
				Authorization.Remove(trunkPair)
			End If
			If ProjectCodes.ContainsKey(trunkPair) Then
				CallDetails.ProjectCode = ProjectCodes(trunkPair).Code
				ProjectCodes.Remove(trunkPair)
			End If

			Select Case _currentCall.RecType
				Case "N", "L"
					CallDetails.RecordType = Common.RecordTypeEnum.Regular
				Case "S", "X", "E"
					CallDetails.RecordType = Common.RecordTypeEnum.Transfer
				Case "B"
					CallDetails.RecordType = Common.RecordTypeEnum.NotAnswered
				Case "Q"
					CallDetails.RecordType = Common.RecordTypeEnum.Conference
				Case "R"
					CallDetails.RecordType = Common.RecordTypeEnum.Regular
				Case "F"
					CallDetails.RecordType = Common.RecordTypeEnum.Regular
				Case Else
					CallDetails.RecordType = Common.RecordTypeEnum.Unknown
			End Select

			' Hour100 counts blocks of 100 hours. Duration 30 with Hour100 = 1 gives 30 + 360000 =
			' 360030 seconds. This value goes only to the extended table.
			_currentCall.RealDuration = _currentCall.Duration + (_currentCall.Hour100 * 100 * 60 * 60)
			_currentCall.RealTTA = _currentCall.TTA

			' A raw terminator starting with T marks a call to a trunk. The measured time becomes
			' ring time and the talk duration becomes 0. Clearing TTA stops it from overriding
			' this ring time below, while RealTTA keeps the original for the extended row.
			If _currentCall.RealTerminator.StartsWith("T") AndAlso _cdrFormat.AgressiveUnanswered Then
				CallDetails.RecordType = Common.RecordTypeEnum.NotAnswered
				CallDetails.RingTimeSeconds = _currentCall.Duration
				_currentCall.TTA = String.Empty
				_currentCall.Duration = 0
			End If

			CallDetails.Originator = MeridianTrunks.ToTariscopeTrunk(_currentCall.Originator)
			CallDetails.OriginatorAux = _currentCall.OrigAuxID
			CallDetails.Terminator = MeridianTrunks.ToTariscopeTrunk(_currentCall.Terminator)
			CallDetails.TerminatorAux = _currentCall.TermAuxID
			CallDetails.CallDurationSeconds = _currentCall.Duration
			CallDetails.Dialnumber = _currentCall.Dialnumber
			CallDetails.CLID = _currentCall.CLID
			CallDetails.DNIS = _currentCall.DNIS

			Try
				' TTA is minutes:seconds, so "01:30" becomes "00:01:30", which is 90 seconds. TWT
				' is a minute count, so "5" becomes "00:5:00", which is 300 seconds. A parse
				' failure is logged and both times keep whatever was already set.
				If _currentCall.TTA.IsNotEmpty Then CallDetails.RingTimeSeconds = CInt(TimeSpan.Parse("00:" & _currentCall.TTA).TotalSeconds)
				If _currentCall.TWT.IsNotEmpty Then CallDetails.HoldTimeSeconds = CInt(TimeSpan.Parse("00:" & _currentCall.TWT & ":00").TotalSeconds)
			Catch ex As Exception
				Call Logger.Debug(String.Format("Parse TTA & TWT exception: {0}; TTA: {1} TWT: {2}", ex.Message, _currentCall.TTA, _currentCall.TWT))
			End Try

			If CallDetails.RecordType = Common.RecordTypeEnum.NotAnswered Then
				' Only unanswered calls take their terminate reason from Redir: B and N have their
				' own reasons, and every other value counts as normal clearing.
				Select Case _currentCall.Redir
					Case "B"
						CallDetails.TerminateReason = Common.EnumTerminateReason.NormalUnspecified
					Case "N"
						CallDetails.TerminateReason = Common.EnumTerminateReason.NoAnswerUserAlterted
					Case Else
						CallDetails.TerminateReason = Common.EnumTerminateReason.NormalCallClearing
				End Select
			Else
				CallDetails.TerminateReason = Common.EnumTerminateReason.NormalCallClearing
			End If

			Dim transferedFromCall As Common.CallItem = Nothing

			If _currentCall.RecType = "X" Then
				' The party that is not an extension is used to find the S record, the originator
				' being checked first.
				If Not CallDetails.Originator.IsLike("#*") Then
					transferedFromCall = GetSRecord(CallDetails.Originator, CallDetails.CallDateTime)
				ElseIf Not CallDetails.Terminator.IsLike("#*") Then
					transferedFromCall = GetSRecord(CallDetails.Terminator, CallDetails.CallDateTime)
				End If
				If transferedFromCall IsNot Nothing Then
					CallDetails.ParentCallID = transferedFromCall.ID
				End If
			ElseIf _currentCall.RecType = "E" Then
				Dim transferedToCall As Common.CallItem = Nothing
				' The E lookup depends on which sides are extensions. When both sides are
				' non-extensions and the terminator matches, the originator's match is the
				' transferred-to call.
				If CallDetails.Originator.StartsWith("CF") Then
					transferedFromCall = GetSRecord(CallDetails.Terminator, CallDetails.CallDateTime)
				ElseIf CallDetails.Originator.IsLike("#*") AndAlso Not CallDetails.Terminator.IsLike("#*") Then
					transferedFromCall = GetSRecord(CallDetails.Terminator, CallDetails.CallDateTime)
				ElseIf Not CallDetails.Originator.IsLike("#*") AndAlso Not CallDetails.Terminator.IsLike("#*") Then
					transferedFromCall = GetSRecord(CallDetails.Terminator, CallDetails.CallDateTime)
					If transferedFromCall Is Nothing Then
						transferedFromCall = GetSRecord(CallDetails.Originator, CallDetails.CallDateTime)
					Else
						transferedToCall = GetSRecord(CallDetails.Originator, CallDetails.CallDateTime)
					End If
				ElseIf Not CallDetails.Originator.IsLike("#*") AndAlso CallDetails.Terminator.IsLike("#*") Then
					transferedFromCall = GetSRecord(CallDetails.Originator, CallDetails.CallDateTime)
				Else
					' An E record whose parties are both extensions cannot be linked, so it is
					' discarded without being saved.
					Call ClearResults()
					Exit Sub
				End If
				If transferedFromCall IsNot Nothing Then
					CallDetails.ParentCallID = transferedFromCall.ID
					' An E record without a dial number inherits the number of the call it was
					' transferred from.
					If CallDetails.Dialnumber.IsNullOrEmpty Then
						CallDetails.Dialnumber = transferedFromCall.Dialnumber
					End If
					' Removing the linked S record ensures that each transfer start is matched at
					' most once.
					TransferStarts.Remove(transferedFromCall.ID)
				End If

				If transferedToCall IsNot Nothing Then
					Using cn As SqlConnection = MSSQL.GetNewConnection(_connectionString)
						' This branch runs only when a from-call was found, so
						' transferedFromCall.ID is available. The to-call's parent is rewritten in
						' the database to the from-call.
						DatabaseWriter.UpdateParent(cn, transferedToCall.ID, transferedFromCall.ID)
						TransferStarts.Remove(transferedToCall.ID)
					End Using
				End If

			End If
			If Not _cdrFormat.SkipDRecords OrElse _currentCall.RecType <> "D" Then
				' The callback receives the connection used for the save and writes the extended
				' row under CallDetails.ID. A failure there is logged and does not undo the main
				' save.
				DatabaseWriter.Save(CallDetails, Sub(cn As SqlConnection)
													 If _cdrFormat.SaveAllFields Then
														 Try
															 _insertExtendedCommand.Connection = cn

															 With _insertExtendedCommand.Parameters
																 .Item("@RecType").Value = _currentCall.RecType
																 .Item("@RecNum").Value = _currentCall.RecNum
																 .Item("@Customer").Value = _currentCall.Customer
																 ' The extended row keeps the raw party texts, with
																 ' their ATTN and TN prefixes, and the duration that
																 ' includes the Hour100 blocks.
																 .Item("@Originator").Value = _currentCall.RealOriginator
																 .Item("@Terminator").Value = _currentCall.RealTerminator
																 .Item("@RecDate").Value = _currentCall.RecDateTime.Date
																 ' The time-only column is stored as a datetime on
																 ' the fixed base date 1899-12-30, carrying only the
																 ' time of day.
																 .Item("@RecTime").Value = New Date(1899, 12, 30).Add(_currentCall.RecDateTime.TimeOfDay)
																 .Item("@Duration").Value = _currentCall.RealDuration
																 .Item("@DigitType").Value = _currentCall.DigitType
																 .Item("@Dialnumber").Value = _currentCall.Dialnumber
																 .Item("@CLID").Value = _currentCall.CLID
																 .Item("@ChgInfo").Value = _currentCall.ChgInfo
																 .Item("@CallChg").Value = _currentCall.CallChg
																 .Item("@Fgdani1").Value = _currentCall.Fgdani1
																 .Item("@Fgdani2").Value = _currentCall.Fgdani2
																 .Item("@Fgdani3").Value = _currentCall.Fgdani3
																 .Item("@Fgdani4").Value = _currentCall.Fgdani4
																 .Item("@DNIS").Value = _currentCall.DNIS
																 .Item("@OrigAuxID").Value = _currentCall.OrigAuxID
																 .Item("@TermAuxID").Value = _currentCall.TermAuxID
																 .Item("@Origteno").Value = _currentCall.Origteno
																 .Item("@Terteno").Value = _currentCall.Terteno
																 .Item("@TTA").Value = _currentCall.RealTTA
																 .Item("@Redir").Value = _currentCall.Redir
																 .Item("@TWT").Value = _currentCall.TWT
																 .Item("@BLID").Value = _currentCall.BLID
																 .Item("@M911").Value = _currentCall.M911
																 .Item("@Hour100").Value = _currentCall.Hour100
																 .Item("@InPack").Value = _currentCall.InPack
																 .Item("@OutPack").Value = _currentCall.OutPack
																 .Item("@CallID").Value = CallDetails.ID
															 End With
															 Call _insertExtendedCommand.ExecuteNonQuery()
														 Catch ex As Exception
															 Call Logger.Debug(String.Format("Add call details error: {0}; call: {1}", ex.Message, CallDetails.ID))
														 End Try
													 End If
												 End Sub)
			End If
			' S records are remembered after saving so that later X and E records can find them by
			' party and time.
			If _currentCall.RecType = "S" Then
				TransferStarts.Add(CallDetails.ID, CallDetails)
			End If
			Call ClearResults()
		End If
	End Sub

	Private Sub ClearResults()
		_isNotCleared = False
		_currentCall = New MeridianCallItem()
	End Sub

	Private Function GetSRecord(Line As String, EndDateTime As Date) As Common.CallItem
		' Returns the first remembered S record in which either party equals Line and which
		' started no later than EndDateTime. Dictionary enumeration order decides which one is
		' returned when several match.
		For Each call_item As Common.CallItem In TransferStarts.Values
			If ((call_item.Terminator = Line) OrElse (call_item.Originator = Line)) AndAlso (call_item.CallDateTime <= EndDateTime) Then Return call_item
		Next
		Return Nothing
	End Function
End Class
