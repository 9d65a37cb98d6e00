''' <summary>
''' Exercises the typed dataset dsData and its four tables, HealthSummary, Comments, Povs and
''' Weight: adding, reading and removing rows, null handling, row events, copying, cloning and three
''' serialization paths. Filled builds one known row per table and AssertFilled checks those exact
''' values. The round-trip tests therefore compare whatever comes back against that same fixture.
''' Several tests also check that a typed table property is the same object as the matching entry in
''' Tables after deserializing, cloning or removing a table.
''' </summary>
Public Class DsDataTests

    ''' <summary>
    ''' Uses the parameter-list Add overloads; the Weight arguments go in the order begin, end,
    ''' date, weight, patient, chart.
    ''' </summary>
    Private Shared Function Filled() As dsData
        Dim ds As New dsData()
        ds.HealthSummary.AddHealthSummaryRow("A1c 6.8")
        ds.Comments.AddCommentsRow("Fasting")
        ds.Povs.AddPovsRow("250.00", "Diabetes")
        ds.Weight.AddWeightRow("01/01/2026", "12/31/2026", "03/15/2026", "180", "Patient A", "1001")
        Return ds
    End Function

    ''' <summary>
    ''' Checks every value written by Filled, so any test can verify a dataset rebuilt from it.
    ''' </summary>
    Private Shared Sub AssertFilled(ds As dsData)
        Assert.Equal("A1c 6.8", ds.HealthSummary(0).DATA)
        Assert.Equal("Fasting", ds.Comments(0).COMMENTS)
        Assert.Equal({"250.00", "Diabetes"}, {ds.Povs(0).Pov, ds.Povs(0).Description})
        Dim row = ds.Weight(0)
        Assert.Equal({"01/01/2026", "12/31/2026", "03/15/2026", "180", "Patient A", "1001"},
                     {row.Begin_Date, row.End_Date, row._Date, row.Weight, row.Patient, row.Chart})
        ' The typed property is _Date but the underlying column is named Date, so the untyped
        ' lookup must use that name.
        Assert.Equal("03/15/2026", ds.Tables("Weight").Rows(0)("Date"))
    End Sub

    ''' <summary>
    ''' Adds a second row to each table through New...Row then Add...Row, removes the first rows,
    ''' then checks by reference that exactly the added rows remain.
    ''' </summary>
    <Fact>
    Public Sub TypedRowsAreAddedReadAndRemoved()
        Dim ds = Filled()
        AssertFilled(ds)
        Dim h = ds.HealthSummary.NewHealthSummaryRow() : h.DATA = "BP 120/80" : ds.HealthSummary.AddHealthSummaryRow(h)
        Dim c = ds.Comments.NewCommentsRow() : c.COMMENTS = "After meal" : ds.Comments.AddCommentsRow(c)
        Dim p = ds.Povs.NewPovsRow() : p.Pov = "278.00" : p.Description = "Obesity" : ds.Povs.AddPovsRow(p)
        Dim w = ds.Weight.NewWeightRow()
        w.Begin_Date = "b" : w.End_Date = "e" : w._Date = "d" : w.Weight = "175" : w.Patient = "Patient B" : w.Chart = "1002"
        ds.Weight.AddWeightRow(w)
        ' Rows keep insertion order, so the fixture row comes before the new one.
        Assert.Equal({"Patient A", "Patient B"}, ds.Weight.Cast(Of dsData.WeightRow)().Select(Function(r) r.Patient))
        Assert.Equal("Obesity", ds.Povs(1).Description)
        ds.HealthSummary.RemoveHealthSummaryRow(ds.HealthSummary(0))
        ds.Comments.RemoveCommentsRow(ds.Comments(0))
        ds.Povs.RemovePovsRow(ds.Povs(0))
        ds.Weight.RemoveWeightRow(ds.Weight(0))
        Assert.Equal({1, 1, 1, 1}, {ds.HealthSummary.Count, ds.Comments.Count, ds.Povs.Count, ds.Weight.Count})
        Assert.Same(h, ds.HealthSummary(0))
        Assert.Same(c, ds.Comments(0))
        Assert.Same(p, ds.Povs(0))
        Assert.Same(w, ds.Weight(0))
    End Sub

    ''' <summary>
    ''' A new detached row holds DBNull in every column, so reading a typed property throws
    ''' StrongTypingException naming the column and table, and Is...Null and Set...Null track that
    ''' state.
    ''' </summary>
    <Fact>
    Public Sub ReadingANullColumnThrowsNamingColumnAndTable()
        Dim ds As New dsData()
        Dim row = ds.Weight.NewWeightRow()
        Assert.True(row.Is_DateNull())
        Dim ex = Assert.Throws(Of StrongTypingException)(Function() row._Date)
        Assert.Equal("The value for column 'Date' in table 'Weight' is DBNull.", ex.Message)
        row._Date = "03/15/2026"
        Assert.False(row.Is_DateNull())
        ' Set_DateNull puts DBNull back, so the null check flips to true again.
        row.Set_DateNull()
        Assert.True(row.Is_DateNull())
        ' For the other three tables only the column and table part of the message is matched.
        Assert.Contains("'DATA' in table 'HealthSummary'", Assert.Throws(Of StrongTypingException)(Function() ds.HealthSummary.NewHealthSummaryRow().DATA).Message)
        Assert.Contains("'COMMENTS' in table 'Comments'", Assert.Throws(Of StrongTypingException)(Function() ds.Comments.NewCommentsRow().COMMENTS).Message)
        Assert.Contains("'Description' in table 'Povs'", Assert.Throws(Of StrongTypingException)(Function() ds.Povs.NewPovsRow().Description).Message)
    End Sub

    ''' <summary>
    ''' Logs each of the sixteen typed events with the sending table, the event name, the action,
    ''' and whether the row passed is the same instance as target.
    ''' </summary>
    <Fact>
    Public Sub RowEventsFireWithTheTypedRowAndAction()
        Dim ds As New dsData()
        Dim seen As New List(Of String)
        Dim target As DataRow = Nothing
        Dim note = Sub(sender As Object, name As String, row As DataRow, action As DataRowAction) _
            seen.Add(CType(sender, DataTable).TableName & " " & name & " " & action.ToString() & " " & (row Is target).ToString())
        AddHandler ds.HealthSummary.HealthSummaryRowChanging, Sub(s, e) note(s, "Changing", e.Row, e.Action)
        AddHandler ds.HealthSummary.HealthSummaryRowChanged, Sub(s, e) note(s, "Changed", e.Row, e.Action)
        AddHandler ds.HealthSummary.HealthSummaryRowDeleting, Sub(s, e) note(s, "Deleting", e.Row, e.Action)
        AddHandler ds.HealthSummary.HealthSummaryRowDeleted, Sub(s, e) note(s, "Deleted", e.Row, e.Action)
        AddHandler ds.Comments.CommentsRowChanging, Sub(s, e) note(s, "Changing", e.Row, e.Action)
        AddHandler ds.Comments.CommentsRowChanged, Sub(s, e) note(s, "Changed", e.Row, e.Action)
        AddHandler ds.Comments.CommentsRowDeleting, Sub(s, e) note(s, "Deleting", e.Row, e.Action)
        AddHandler ds.Comments.CommentsRowDeleted, Sub(s, e) note(s, "Deleted", e.Row, e.Action)
        AddHandler ds.Povs.PovsRowChanging, Sub(s, e) note(s, "Changing", e.Row, e.Action)
        AddHandler ds.Povs.PovsRowChanged, Sub(s, e) note(s, "Changed", e.Row, e.Action)
        AddHandler ds.Povs.PovsRowDeleting, Sub(s, e) note(s, "Deleting", e.Row, e.Action)
        AddHandler ds.Povs.PovsRowDeleted, Sub(s, e) note(s, "Deleted", e.Row, e.Action)
        AddHandler ds.Weight.WeightRowChanging, Sub(s, e) note(s, "Changing", e.Row, e.Action)
        AddHandler ds.Weight.WeightRowChanged, Sub(s, e) note(s, "Changed", e.Row, e.Action)
        AddHandler ds.Weight.WeightRowDeleting, Sub(s, e) note(s, "Deleting", e.Row, e.Action)
        AddHandler ds.Weight.WeightRowDeleted, Sub(s, e) note(s, "Deleted", e.Row, e.Action)

        ' target is set before each add so every logged row can be compared by reference; per
        ' table, the add, one field change and Delete should give Changing and Changed for Add and
        ' Change, then Deleting and Deleted for Delete.
        Dim h = ds.HealthSummary.NewHealthSummaryRow() : target = h
        ds.HealthSummary.AddHealthSummaryRow(h) : h.DATA = "x" : h.Delete()
        Dim c = ds.Comments.NewCommentsRow() : target = c
        ds.Comments.AddCommentsRow(c) : c.COMMENTS = "x" : c.Delete()
        Dim p = ds.Povs.NewPovsRow() : target = p
        ds.Povs.AddPovsRow(p) : p.Pov = "x" : p.Delete()
        Dim w = ds.Weight.NewWeightRow() : target = w
        ds.Weight.AddWeightRow(w) : w.Weight = "x" : w.Delete()

        ' Tables form the outer loop and events the inner one, which yields the exact order of the
        ' 24 expected entries.
        Dim expected = From table In {"HealthSummary", "Comments", "Povs", "Weight"}
                       From e In {"Changing Add", "Changed Add", "Changing Change", "Changed Change", "Deleting Delete", "Deleted Delete"}
                       Select table & " " & e & " True"
        Assert.Equal(expected, seen)
    End Sub

    ''' <summary>
    ''' WriteSchema embeds the schema in the XML, so ReadXml into an empty dsData restores every
    ''' fixture value.
    ''' </summary>
    <Fact>
    Public Sub WriteXmlWithSchemaReadsBackIntoANewDataSet()
        Dim text As New StringWriter()
        Filled().WriteXml(text, XmlWriteMode.WriteSchema)
        Dim back As New dsData()
        back.ReadXml(New StringReader(text.ToString()))
        AssertFilled(back)
    End Sub

    ''' <summary>
    ''' Runs XmlSerializer with the schema embedded and without it; both modes must bring back the
    ''' fixture values and a Weight property that is the same object as the Weight entry in Tables.
    ''' </summary>
    <Theory>
    <InlineData(SchemaSerializationMode.IncludeSchema)>
    <InlineData(SchemaSerializationMode.ExcludeSchema)>
    Public Sub XmlSerializerRoundTripKeepsTypedTables(mode As SchemaSerializationMode)
        Dim ds = Filled()
        ds.SchemaSerializationMode = mode
        Dim serializer As New XmlSerializer(GetType(dsData))
        Dim text As New StringWriter()
        serializer.Serialize(text, ds)
        Dim back = CType(serializer.Deserialize(New StringReader(text.ToString())), dsData)
        AssertFilled(back)
        Assert.Same(back.Tables("Weight"), back.Weight)
    End Sub

    ''' <summary>
    ''' Asking twice for the dataset schema and once for each table schema must still leave one
    ''' schema in the set, because all five calls share a single target namespace.
    ''' </summary>
    <Fact>
    Public Sub TypedSchemasAreAddedToASchemaSetOnce()
        Dim xs As New XmlSchemaSet()
        dsData.GetTypedDataSetSchema(xs)
        dsData.GetTypedDataSetSchema(xs)
        dsData.HealthSummaryDataTable.GetTypedTableSchema(xs)
        dsData.CommentsDataTable.GetTypedTableSchema(xs)
        dsData.PovsDataTable.GetTypedTableSchema(xs)
        dsData.WeightDataTable.GetTypedTableSchema(xs)
        Assert.Equal(1, xs.Count)
        Assert.True(xs.Contains("http://tempuri.org/dsData.xsd"))
    End Sub

    ''' <summary>
    ''' The three cases pair the XML remoting format with both schema modes and the binary format
    ''' with the schema included.
    ''' </summary>
    <Theory>
    <InlineData(SchemaSerializationMode.IncludeSchema, SerializationFormat.Xml)>
    <InlineData(SchemaSerializationMode.ExcludeSchema, SerializationFormat.Xml)>
    <InlineData(SchemaSerializationMode.IncludeSchema, SerializationFormat.Binary)>
    Public Sub BinaryFormatterRoundTripRestoresTypedTables(mode As SchemaSerializationMode, format As SerializationFormat)
        Dim ds = Filled()
        ds.SchemaSerializationMode = mode
        ds.RemotingFormat = format
        Dim stream As New MemoryStream()
        Dim formatter As New BinaryFormatter()
        formatter.Serialize(stream, ds)
        ' Rewinding lets Deserialize read from the start of what Serialize wrote.
        stream.Position = 0
        Dim back = CType(formatter.Deserialize(stream), dsData)
        AssertFilled(back)
        ' Adding a row after the round trip checks that the typed columns are bound on the
        ' restored table; it lands at index 1 after the fixture row.
        back.Weight.AddWeightRow("b", "e", "d", "w", "p", "c")
        Assert.Equal("d", back.Weight(1)._Date)
    End Sub

    ''' <summary>
    ''' Copy keeps the rows while Clone keeps only the structure; each result, and each cloned
    ''' table, must be typed and its Add overloads must still fill the right columns.
    ''' </summary>
    <Fact>
    Public Sub CopiesAndClonesAreTypedAndWired()
        Dim ds = Filled()
        AssertFilled(CType(ds.Copy(), dsData))
        Dim clone = CType(ds.Clone(), dsData)
        Assert.Equal(0, clone.Weight.Count)
        Assert.Same(clone.Tables("Weight"), clone.Weight)
        Assert.Equal("d", clone.Weight.AddWeightRow("b", "e", "d", "w", "p", "c")._Date)
        Assert.Equal("x", CType(ds.HealthSummary.Clone(), dsData.HealthSummaryDataTable).AddHealthSummaryRow("x").DATA)
        Assert.Equal("x", CType(ds.Comments.Clone(), dsData.CommentsDataTable).AddCommentsRow("x").COMMENTS)
        Assert.Equal("d", CType(ds.Povs.Clone(), dsData.PovsDataTable).AddPovsRow("p", "d").Description)
        Assert.Equal("d", CType(ds.Weight.Clone(), dsData.WeightDataTable).AddWeightRow("b", "e", "d", "w", "p", "c")._Date)

        ' Removing Povs from Tables makes the typed Povs property return Nothing, while Weight
        ' stays bound to its table.
        ds.Tables.Remove("Povs")
        Assert.Null(ds.Povs)
        Assert.Same(ds.Tables("Weight"), ds.Weight)
    End Sub
End Class
