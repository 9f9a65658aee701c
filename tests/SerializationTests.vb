Imports ValmeZo
Imports Sydadex.Sql

Public Class SerializationTests

    <Fact>
    Public Sub BulkDatasetActionIsReadFromItsSdlTextAndWrittenBack()
        ' In this SDL, BDORIGEN[staging] gives the target schema staging, CLEAN DROP gives
        ' CleanTableMode.Drop, and PREFIX 'Q' gives the table prefix.
        Dim action = "BULK DATASET 'D:\datos_origen.ds' INTO BDORIGEN[staging] CLEAN DROP PREFIX 'Q'".SydadexDeserialize(Of BulkDatasetAction)()
        Assert.Equal("staging", action.TargetSchema)
        Assert.Equal("Q", action.TablePrefix)
        Assert.Equal(CleanTableMode.Drop, action.CleanMode)

        ' The written text need not match the input text. It must, however, be a fixed point:
        ' reading it and writing it again gives the same text.
        Dim text = action.SydadexSerialize()
        Assert.StartsWith("BULK DATASET", text)
        Dim again = text.SydadexDeserialize(Of BulkDatasetAction)()
        Assert.Equal(text, again.SydadexSerialize())
    End Sub

    <Fact>
    Public Sub AJobKeepsItsNestedActionsThroughARoundTrip()
        ' A job holding an action group that holds two shell commands checks that nesting and
        ' order survive the round trip.
        Dim job As New JobAction With {
            .Name = "Nightly",
            .Actions = {New ExecuteActionsAction With {
                .Name = "inner",
                .Actions = {New ShellCommandAction With {.Arguments = {"one"}}, New ShellCommandAction With {.Arguments = {"two"}}}}}}

        Dim text = job.SydadexSerialize()
        Dim read = text.SydadexDeserialize(Of JobAction)()
        Assert.Equal("Nightly", read.Name)
        Dim inner = Assert.IsType(Of ExecuteActionsAction)(read.Actions.Single())
        ' The last command must still carry "two", so order inside the nested list is kept.
        Assert.Equal({"two"}, inner.Actions.OfType(Of ShellCommandAction)().Last().Arguments)
        Assert.Equal(text, read.SydadexSerialize())
    End Sub

    <Fact>
    Public Sub JsonDataWithALargeNumberInExponentFormReadsIntoADataset()
        ' 3.0e9 is 3000000000, above the Int32 maximum of 2147483647. The value must be read into
        ' a column wide enough to convert to Int64 without overflow.
        Dim ds = "{""Ventas"":[{""Id"":1,""Importe"":3.0e9}]}".JsonToDataset
        Assert.Equal(3000000000L, Convert.ToInt64(ds.Tables("Ventas").Rows(0)("Importe")))
    End Sub

    <Fact>
    Public Sub AListWithAnEmptyEntryIsWrittenAsJson()
        ' Whitespace is stripped before comparing, so indentation in the JSON does not matter. The
        ' Nothing entry must appear as null.
        Dim json = New String() {"a", Nothing}.JsonSydadexSerialize
        Assert.Equal("[""a"",null]", String.Concat(json.Where(Function(c) Not Char.IsWhiteSpace(c))))
    End Sub

    <Fact>
    Public Sub UnknownKeywordIsASyntaxError()
        ' ThrowsAny also accepts any exception type derived from SydadexException.
        Assert.ThrowsAny(Of SydadexException)(Function() "NO SUCH ACTION 'x'".SydadexDeserialize(Of EngineAction)())
    End Sub

End Class
