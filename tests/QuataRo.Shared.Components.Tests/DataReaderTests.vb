Imports QuataRo.Shared.Components.DAL

Public Class DataReaderTests

    ''' <summary>
    ''' Builds one column per type the DataReader helpers read. Rows.Add matches values by position,
    ''' so the columns must stay in this order for both row tests below.
    ''' </summary>
    Private Shared Function NewTable() As DataTable
        Dim t As New DataTable()
        t.Columns.Add("Name", GetType(String))
        t.Columns.Add("Count", GetType(Short))
        t.Columns.Add("Amount", GetType(Decimal))
        t.Columns.Add("Active", GetType(Boolean))
        t.Columns.Add("When", GetType(Date))
        t.Columns.Add("Uid", GetType(Guid))
        t.Columns.Add("Big", GetType(Long))
        t.Columns.Add("Ratio", GetType(Double))
        Return t
    End Function

    <Fact>
    Public Sub RowValuesAreReadAsTypedValues()
        Dim t = NewTable()
        Dim uid = Guid.NewGuid()
        ' Values go in column order. 9000000000 is above Int32.MaxValue (2147483647), so Big only
        ' round-trips if GetInt64 reads all 64 bits. Count is stored as Short, so the Int32
        ' getters are expected to widen it.
        t.Rows.Add("abc", 7S, 12.5D, True, New Date(2024, 1, 2), uid, 9000000000L, 0.25)
        ' CreateDataReader gives a forward-only reader over t, and Read must succeed once before
        ' any getter runs. The getters then read the single row by column name.
        Using rs = t.CreateDataReader()
            Assert.True(rs.Read())
            Assert.Equal("abc", DataReader.GetStringValue(rs, "Name"))
            Assert.Equal(7, DataReader.GetInt32Value(rs, "Count"))
            Assert.Equal(New Integer?(7), DataReader.GetNullableInt32(rs, "Count"))
            Assert.Equal(12.5D, DataReader.GetDecimalValue(rs, "Amount"))
            Assert.True(DataReader.GetBooleanValue(rs, "Active"))
            Assert.Equal(New Date?(New Date(2024, 1, 2)), DataReader.GetNullableDate(rs, "When"))
            Assert.Equal(uid, DataReader.GetGuid(rs, "Uid"))
            Assert.Equal(9000000000L, DataReader.GetInt64(rs, "Big"))
            Assert.Equal(0.25, DataReader.GetDoubleValue(rs, "Ratio"))
        End Using
    End Sub

    <Fact>
    Public Sub NullColumnsGiveDefaultsOrNothing()
        Dim t = NewTable()
        ' Every column is DBNull, including the string and Guid ones, so each getter's null
        ' handling is tested on the same row.
        t.Rows.Add(DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value)
        Using rs = t.CreateDataReader()
            Assert.True(rs.Read())
            ' Non-nullable getters are expected to map DBNull to a type default: empty string, 0,
            ' Date.MinValue and Guid.Empty. The Nullable getters return Nothing instead.
            Assert.Equal(String.Empty, DataReader.GetString(rs, "Name"))
            Assert.Equal(0, DataReader.GetInt32(rs, "Count"))
            Assert.Null(DataReader.GetNullableInt32(rs, "Count"))
            Assert.Null(DataReader.GetNullableDecimal(rs, "Amount"))
            Assert.Null(DataReader.GetNullableBoolean(rs, "Active"))
            Assert.Null(DataReader.GetNullableDate(rs, "When"))
            Assert.Equal(Date.MinValue, DataReader.GetDate(rs, "When"))
            Assert.Equal(Guid.Empty, DataReader.GetGuid(rs, "Uid"))
        End Using
    End Sub

    <Fact>
    Public Sub MissingParameterValueBecomesDBNull()
        Dim noValue As Integer? = Nothing
        ' An empty Nullable is expected to come back as the DBNull.Value instance itself, since
        ' Assert.Same compares references, not just an equal value.
        Assert.Same(DBNull.Value, DALHelper.ValidateParameter(noValue))
        ' A present value passes through unchanged. CObj boxes 5 so Assert.Equal compares Object
        ' with Object.
        Assert.Equal(CObj(5), DALHelper.ValidateParameter(5))
    End Sub

End Class
