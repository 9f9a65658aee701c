Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Kind of a parsed statement; the deploy steps (Types, Schemas, CreateTable, CreateView ...)
    ''' select the statements by this same value.
    ''' </summary>
    Public Enum InstructionType As Integer
        ''' <summary>
        ''' Every member has an explicit number, so adding or moving members does not change the
        ''' others' values, and values saved or compared as integers stay valid.
        ''' </summary>
        <System.ComponentModel.Description("Statements")> Statements = 0
        ''' <summary>
        ''' The Description text is the display name read through DescriptionAttribute and often
        ''' differs from the member name: Blocks shows as Block, CreateTable as Table.
        ''' </summary>
        <System.ComponentModel.Description("Block")> Blocks = 1
        <System.ComponentModel.Description("Use")> Use = 2
        <System.ComponentModel.Description("Database")> CreateDatabase = 3
        <System.ComponentModel.Description("Schema")> Schemas = 4
        <System.ComponentModel.Description("Type")> Types = 5
        <System.ComponentModel.Description("Column type")> Types_ColumnsTypes = 6
        <System.ComponentModel.Description("Table type")> Types_TableTypes = 7
        <System.ComponentModel.Description("Sequence")> Sequences = 8
        <System.ComponentModel.Description("Table")> CreateTable = 9
        <System.ComponentModel.Description("View")> CreateView = 10
        ''' <summary>
        ''' Tables_Fks (11) comes after CreateTable (9) and CreateView (10), so foreign keys sort
        ''' after the tables they link when kinds are ordered by number.
        ''' </summary>
        <System.ComponentModel.Description("Foreign key")> Tables_Fks = 11
        <System.ComponentModel.Description("Index")> CreateIndex = 12
        <System.ComponentModel.Description("Function")> CreateFunction = 13
        <System.ComponentModel.Description("Procedure")> CreateProcedure = 14
        <System.ComponentModel.Description("Trigger")> Triggers = 15
        <System.ComponentModel.Description("Strategy")> Strategy = 16
        <System.ComponentModel.Description("If schema")> IfSchema = 17
        <System.ComponentModel.Description("If not exists")> IfNotExists = 18
        <System.ComponentModel.Description("Bulk")> Bulk = 19
        <System.ComponentModel.Description("ETL process")> CreateEtlProcess = 20
        <System.ComponentModel.Description("Exec")> Exec = 21
        <System.ComponentModel.Description("Logger")> Logger = 22
        <System.ComponentModel.Description("Select")> [Select] = 23
        <System.ComponentModel.Description("Insert")> Insert = 24
        ''' <summary>
        ''' The LOAD_ members (25 and 29 to 31) keep an upper-case style of their own; their
        ''' Descriptions still give readable names such as Upsert.
        ''' </summary>
        <System.ComponentModel.Description("Insert values")> LOAD_INSERT_VALUES = 25
        <System.ComponentModel.Description("Update")> Update = 26
        <System.ComponentModel.Description("Delete")> Delete = 27
        <System.ComponentModel.Description("Merge")> Merge = 28
        <System.ComponentModel.Description("Upsert")> LOAD_UPSERT = 29
        <System.ComponentModel.Description("Replace")> LOAD_REPLACE = 30
        <System.ComponentModel.Description("Replace all")> LOAD_REPLACE_ALL = 31
        <System.ComponentModel.Description("Truncate table")> TruncateTable = 32
        <System.ComponentModel.Description("Rebuild indexes")> RebuildIndexes = 33
        <System.ComponentModel.Description("Check table")> CheckTable = 34
        ''' <summary>
        ''' [Select], [Declare] and [Set] are bracketed because they are Visual Basic keywords; the
        ''' brackets are not part of the name.
        ''' </summary>
        <System.ComponentModel.Description("Declare")> [Declare] = 35
        <System.ComponentModel.Description("Set")> [Set] = 36
        <System.ComponentModel.Description("Drop")> Drop = 37
        <System.ComponentModel.Description("Alter")> Alter = 38
        <System.ComponentModel.Description("Control of flow")> ControlFlow = 39
        ''' <summary>
        ''' Grid, Chart and Csv are the kinds that IQueryStatement's summary names as statements
        ''' over a SELECT.
        ''' </summary>
        <System.ComponentModel.Description("Grid")> Grid = 40
        <System.ComponentModel.Description("Chart")> Chart = 41
        <System.ComponentModel.Description("Csv")> Csv = 42
        <System.ComponentModel.Description("Run")> Run = 43
        <System.ComponentModel.Description("Cmd")> Cmd = 44
        <System.ComponentModel.Description("Action")> Action = 45
        ''' <summary>
        ''' Other sits at 99, leaving 46 to 98 free, so a new kind can be numbered below it without
        ''' moving the catch-all.
        ''' </summary>
        <System.ComponentModel.Description("Statement")> Other = 99
    End Enum
End Namespace
