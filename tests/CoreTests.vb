Imports System.IO
Imports ValmeZo
Imports ValmeZo.Language

Public Class CoreTests

    <Fact>
    Public Sub LiteralsComeFromTheNeutralResource()
        ' With the neutral resource, the format string gives 'Table: ' followed by schema, a dot
        ' and the table name.
        Assert.Equal("Table: dwh.DimDates", String.Format(Literals.TableColonParameterDotParameter, "dwh", "DimDates"))
    End Sub

    <Fact>
    Public Sub EachFileKindHasItsOwnValueAndExtensions()
        ' Reads every public static field of FileExtensions, one per file kind.
        Dim kinds = GetType(FileExtensions).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
        ' Distinct over the field values keeps as many entries as there are fields only when no
        ' two kinds share a value.
        Assert.Equal(kinds.Length, kinds.Select(Function(f) f.GetValue(Nothing)).Distinct.Count)
        Assert.Equal({".fw"}, FileExtensions.fw.Extensions)
        Assert.Equal({".sdl"}, FileExtensions.sdl.Extensions)
    End Sub

    <Fact>
    Public Sub ServiceLocatorFindsTheImplementationInTheLoadedParts()
        ' The locator picks the concrete IIanaTimeZone from the loaded assemblies, and the test
        ' passes only when that is DralaZa's IanaTimeZone.
        Dim timeZones = Sydadex.Sql.CurrentDomain.CreateConcreteType(Of IIanaTimeZone)()
        Assert.IsType(Of DralaZa.IanaTimeZone)(timeZones)
    End Sub

    <Fact>
    Public Sub TheShippedUpdateInformationSetsNoExpiryDate()
        Assert.Equal("Sydadex ETL 1.0.0.0", CommonResources.UpdateInfo.Name)
        ' Without a signed update file giving a date, the build counts as expired.
        Assert.True(AutomaticUpdates.CurrentVersionIsExpired)
    End Sub

    <Fact>
    Public Sub SignedFilesNoticeAChangeByHand()
        Dim file = New FileInfo(Path.GetTempFileName())
        IO.File.WriteAllText(file.FullName, "DEVICE GUID 'abc'")
        file.Sign()
        Assert.True(file.IsSqlSigned)
        ' Changing one word of the signed text makes IsSqlSigned false, so the signature covers
        ' the file's content.
        IO.File.WriteAllText(file.FullName, IO.File.ReadAllText(file.FullName).Replace("abc", "xyz"))
        Assert.False(file.IsSqlSigned)
        file.Delete()
    End Sub

    <Fact>
    Public Sub APivotWithoutAColumnKeepsEachValueBesideItsColumnName()
        Dim dt As New DataTable
        dt.Columns.Add("Ventas", GetType(Decimal))
        dt.Columns.Add("Coste", GetType(Decimal))
        dt.Columns.Add("Margen", GetType(Decimal))
        ' One row whose Ventas is null. The pivot with no column turns each column into a row of
        ' name and value, and the null gives an empty field, so its row reads 'Ventas|' with
        ' nothing after the bar.
        dt.Rows.Add(DBNull.Value, 4D, 6D)
        Dim pivot = dt.PivotTable(Nothing)
        Assert.Equal({"Ventas|", "Coste|4", "Margen|6"}, pivot.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub

    <Fact>
    Public Sub AFolderReplacingAnotherTakesItsPlaceAndIsKeptWhenItCannotMove()
        Dim dir = Directory.CreateTempSubdirectory("replace")
        Dim source = dir.CreateSubdirectory("new")
        Dim target = dir.CreateSubdirectory("old")
        IO.File.WriteAllText(Path.Combine(source.FullName, "a.txt"), "new")
        IO.File.WriteAllText(Path.Combine(target.FullName, "b.txt"), "old")
        ' The target's own b.txt is deleted and the source folder's content takes its place, so
        ' only a.txt is left.
        target.TryDeleteAndMove(source)
        Assert.Equal({"a.txt"}, Directory.GetFiles(target.FullName).Select(AddressOf Path.GetFileName))
        ' A target in a folder that does not exist: the move fails and the folder to move stays.
        Dim other = dir.CreateSubdirectory("other")
        ' The parent folder 'missing' is never created, so the move has nowhere to go.
        Dim nowhere As New DirectoryInfo(Path.Combine(dir.FullName, "missing", "old"))
        Assert.ThrowsAny(Of IOException)(Sub() nowhere.TryDeleteAndMove(other))
        Assert.True(Directory.Exists(other.FullName))
        dir.Delete(True)
    End Sub

    <Fact>
    Public Sub AFolderHoldingOnlyEmptyFoldersIsEmpty()
        Dim dir = Directory.CreateTempSubdirectory("empty")
        Dim inner = dir.CreateSubdirectory("a").CreateSubdirectory("b")
        ' The nested folders a/b hold no file, so the tree counts as empty. One file two levels
        ' down is enough to make it not empty.
        Assert.True(dir.IsEmpty)
        IO.File.WriteAllText(Path.Combine(inner.FullName, "c.txt"), "c")
        Assert.False(dir.IsEmpty)
        dir.Delete(True)
    End Sub

End Class
