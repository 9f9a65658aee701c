' Describes a relational schema as typed objects. A SqlDatabase subclass owns one instance of each
' nested SqlTable subclass. Each table exposes SqlColumn(Of T) properties: the constructor
' argument is the column's name and the type argument is the .NET type of its values. The
' Sql.Description attribute on the database class carries the schema name, and the one on each
' table class carries the qualified table name. Every table instance is created by a field
' initializer that passes the database itself, so either constructor builds the whole set of
' tables and columns once. Column objects are read-only properties, assigned only in their own
' table's constructor.
Imports ValmeZo
Imports Sydadex.API.Calendas
Imports System

Namespace Global.Sydadex.API.Calendas

''' <summary>
''' Every table description below starts with this same text followed by a dot, so renaming the
''' schema means changing this attribute and all twelve table attributes together.
''' </summary>
<Sql.Description("calendas")>
Public Class CatalogDatabase
     Inherits SqlDatabase
     
     ''' <summary>
     ''' Maps the Calendars table. The base constructor receives the owning database before any
     ''' column object is built. Columns whose values may be absent are typed as Nullable(Of ...).
     ''' String columns need no wrapper, because String is a reference type and can already hold
     ''' Nothing.
     ''' </summary>
     <Sql.Description("calendas.Calendars")>
     Public Class CalendarsTable
           Inherits SqlTable
          
           ''' <summary>
           ''' A ReadOnly auto-property can be assigned only in this class's constructor or
           ''' initializer, so the set of column objects is fixed once the table object exists and
           ''' no caller can replace one.
           ''' </summary>
           Public ReadOnly Property CalendasId as SqlColumn(Of System.String)
           Public ReadOnly Property Owner as SqlColumn(Of System.String)
           Public ReadOnly Property TimeZone as SqlColumn(Of System.String)
           Public ReadOnly Property Name as SqlColumn(Of System.String)
           Public ReadOnly Property ShortName as SqlColumn(Of System.String)
           Public ReadOnly Property Color as SqlColumn(Of System.String)
           Public ReadOnly Property Logo as SqlColumn(Of System.String)
           Public ReadOnly Property Description as SqlColumn(Of System.String)
           Public ReadOnly Property GithubOwner as SqlColumn(Of System.String)
           Public ReadOnly Property RepositoryName as SqlColumn(Of System.String)
           ''' <summary>
           ''' FechaAlta and FechaModificacion use Nullable DateTime rather than DateTimeOffset, so
           ''' values in these two columns carry no UTC offset of their own. The same pair appears
           ''' with the same types in the events, followers and users mappings.
           ''' </summary>
           Public ReadOnly Property FechaAlta as SqlColumn(Of Nullable(Of System.DateTime))
           Public ReadOnly Property FechaModificacion as SqlColumn(Of Nullable(Of System.DateTime))
           ''' <summary>
           ''' IsPrivate is a plain Boolean, unlike Following in the followers table. Nothing is
           ''' therefore not a distinct value for this column: it reads as False.
           ''' </summary>
           Public ReadOnly Property IsPrivate as SqlColumn(Of System.Boolean)
           Public ReadOnly Property Token as SqlColumn(Of System.String)
           Public ReadOnly Property SupportUrl as SqlColumn(Of System.String)
           ''' <summary>
           ''' The brackets only escape the identifier. The column object receives nothing but the
           ''' unbracketed string passed to it in the constructor, so that string is the only name
           ''' it knows.
           ''' </summary>
           Public ReadOnly Property [Server] as SqlColumn(Of System.String)
           
           ''' <summary>
           ''' Each string must match the real column name exactly. The compiler checks property
           ''' names but not these strings, so a typo or a renamed database column only shows up
           ''' when the column is used at run time.
           ''' </summary>
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               CalendasId = new SqlColumn(Of System.String)("CalendasId")
               Owner = new SqlColumn(Of System.String)("Owner")
               TimeZone = new SqlColumn(Of System.String)("TimeZone")
               Name = new SqlColumn(Of System.String)("Name")
               ShortName = new SqlColumn(Of System.String)("ShortName")
               Color = new SqlColumn(Of System.String)("Color")
               Logo = new SqlColumn(Of System.String)("Logo")
               Description = new SqlColumn(Of System.String)("Description")
               GithubOwner = new SqlColumn(Of System.String)("GithubOwner")
               RepositoryName = new SqlColumn(Of System.String)("RepositoryName")
               FechaAlta = new SqlColumn(Of Nullable(Of System.DateTime))("FechaAlta")
               FechaModificacion = new SqlColumn(Of Nullable(Of System.DateTime))("FechaModificacion")
               IsPrivate = new SqlColumn(Of System.Boolean)("IsPrivate")
               Token = new SqlColumn(Of System.String)("Token")
               SupportUrl = new SqlColumn(Of System.String)("SupportUrl")
               [Server] = new SqlColumn(Of System.String)("Server")
           End Sub
           
     End Class
     ''' <summary>
     ''' Maps the Events table. It has two columns whose names refer to calendars: CalendasId as
     ''' String and Calendars_Id as Nullable Int32. These are separate columns of different types,
     ''' so code comparing against a calendar key must pick the one whose type matches that key.
     ''' </summary>
     <Sql.Description("calendas.Events")>
     Public Class EventsTable
           Inherits SqlTable
          
           Public ReadOnly Property Id as SqlColumn(Of System.String)
           Public ReadOnly Property CalendasId as SqlColumn(Of System.String)
           Public ReadOnly Property Name as SqlColumn(Of System.String)
           Public ReadOnly Property TimeZone as SqlColumn(Of System.String)
           ''' <summary>
           ''' Start and end use DateTimeOffset, so each value keeps its own UTC offset. This sits
           ''' alongside a separate TimeZone string column, and nothing in this class keeps the two
           ''' consistent.
           ''' </summary>
           Public ReadOnly Property StartDate as SqlColumn(Of Nullable(Of System.DateTimeOffset))
           Public ReadOnly Property EndDate as SqlColumn(Of Nullable(Of System.DateTimeOffset))
           Public ReadOnly Property Status as SqlColumn(Of System.String)
           Public ReadOnly Property LogUrl as SqlColumn(Of System.String)
           Public ReadOnly Property IssueUrl as SqlColumn(Of System.String)
           Public ReadOnly Property Calendars_Id as SqlColumn(Of Nullable(Of System.Int32))
           Public ReadOnly Property FechaAlta as SqlColumn(Of Nullable(Of System.DateTime))
           Public ReadOnly Property FechaModificacion as SqlColumn(Of Nullable(Of System.DateTime))
           ''' <summary>
           ''' Content and ContentType are plain strings that appear only in this table, not in the
           ''' LastEvent mapping below.
           ''' </summary>
           Public ReadOnly Property Content as SqlColumn(Of System.String)
           Public ReadOnly Property ContentType as SqlColumn(Of System.String)
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               Id = new SqlColumn(Of System.String)("Id")
               CalendasId = new SqlColumn(Of System.String)("CalendasId")
               Name = new SqlColumn(Of System.String)("Name")
               TimeZone = new SqlColumn(Of System.String)("TimeZone")
               StartDate = new SqlColumn(Of Nullable(Of System.DateTimeOffset))("StartDate")
               EndDate = new SqlColumn(Of Nullable(Of System.DateTimeOffset))("EndDate")
               Status = new SqlColumn(Of System.String)("Status")
               LogUrl = new SqlColumn(Of System.String)("LogUrl")
               IssueUrl = new SqlColumn(Of System.String)("IssueUrl")
               Calendars_Id = new SqlColumn(Of Nullable(Of System.Int32))("Calendars_Id")
               FechaAlta = new SqlColumn(Of Nullable(Of System.DateTime))("FechaAlta")
               FechaModificacion = new SqlColumn(Of Nullable(Of System.DateTime))("FechaModificacion")
               Content = new SqlColumn(Of System.String)("Content")
               ContentType = new SqlColumn(Of System.String)("ContentType")
           End Sub
           
     End Class
     ''' <summary>
     ''' Maps the Followers table, pairing a UserName with a CalendasId. Following is Nullable
     ''' Boolean, so a value read from it can be True, False or absent, and code that tests it must
     ''' decide how to treat the absent case.
     ''' </summary>
     <Sql.Description("calendas.Followers")>
     Public Class FollowersTable
           Inherits SqlTable
          
           Public ReadOnly Property UserName as SqlColumn(Of System.String)
           Public ReadOnly Property CalendasId as SqlColumn(Of System.String)
           Public ReadOnly Property Following as SqlColumn(Of Nullable(Of System.Boolean))
           Public ReadOnly Property FechaAlta as SqlColumn(Of Nullable(Of System.DateTime))
           Public ReadOnly Property FechaModificacion as SqlColumn(Of Nullable(Of System.DateTime))
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               UserName = new SqlColumn(Of System.String)("UserName")
               CalendasId = new SqlColumn(Of System.String)("CalendasId")
               Following = new SqlColumn(Of Nullable(Of System.Boolean))("Following")
               FechaAlta = new SqlColumn(Of Nullable(Of System.DateTime))("FechaAlta")
               FechaModificacion = new SqlColumn(Of Nullable(Of System.DateTime))("FechaModificacion")
           End Sub
           
     End Class
     ''' <summary>
     ''' Maps the Invitations table. InvitationId is a non-nullable Int32 and CreationDate a
     ''' non-nullable DateTimeOffset. AcceptedDate and LastMailSend are nullable, so a row is typed
     ''' to allow no acceptance time and no mail time.
     ''' </summary>
     <Sql.Description("calendas.Invitations")>
     Public Class InvitationsTable
           Inherits SqlTable
          
           ''' <summary>
           ''' InvitationId is the only Int32 column here that is not wrapped in Nullable. A value
           ''' assigned through it therefore always has a number, never Nothing.
           ''' </summary>
           Public ReadOnly Property InvitationId as SqlColumn(Of System.Int32)
           Public ReadOnly Property InvitationKey as SqlColumn(Of System.String)
           Public ReadOnly Property CalendasId as SqlColumn(Of System.String)
           Public ReadOnly Property CreationDate as SqlColumn(Of System.DateTimeOffset)
           Public ReadOnly Property AcceptedDate as SqlColumn(Of Nullable(Of System.DateTimeOffset))
           Public ReadOnly Property Name as SqlColumn(Of System.String)
           Public ReadOnly Property Email as SqlColumn(Of System.String)
           Public ReadOnly Property LastMailSend as SqlColumn(Of Nullable(Of System.DateTimeOffset))
           Public ReadOnly Property UserName as SqlColumn(Of System.String)
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               InvitationId = new SqlColumn(Of System.Int32)("InvitationId")
               InvitationKey = new SqlColumn(Of System.String)("InvitationKey")
               CalendasId = new SqlColumn(Of System.String)("CalendasId")
               CreationDate = new SqlColumn(Of System.DateTimeOffset)("CreationDate")
               AcceptedDate = new SqlColumn(Of Nullable(Of System.DateTimeOffset))("AcceptedDate")
               Name = new SqlColumn(Of System.String)("Name")
               Email = new SqlColumn(Of System.String)("Email")
               LastMailSend = new SqlColumn(Of Nullable(Of System.DateTimeOffset))("LastMailSend")
               UserName = new SqlColumn(Of System.String)("UserName")
           End Sub
           
     End Class
     ''' <summary>
     ''' Maps the Issues table. IssueId is a String while IssueNumber is a nullable Int32, so an
     ''' issue row is typed to have an identifier without necessarily having a number.
     ''' </summary>
     <Sql.Description("calendas.Issues")>
     Public Class IssuesTable
           Inherits SqlTable
          
           Public ReadOnly Property IssueId as SqlColumn(Of System.String)
           Public ReadOnly Property CalendasId as SqlColumn(Of System.String)
           Public ReadOnly Property Source as SqlColumn(Of System.String)
           Public ReadOnly Property IssueNumber as SqlColumn(Of Nullable(Of System.Int32))
           Public ReadOnly Property Title as SqlColumn(Of System.String)
           Public ReadOnly Property Url as SqlColumn(Of System.String)
           Public ReadOnly Property CreationDate as SqlColumn(Of System.DateTimeOffset)
           ''' <summary>
           ''' CreationDate is required while ClosedDate is nullable, matching the Invitations
           ''' pattern of a mandatory creation time and an optional later time.
           ''' </summary>
           Public ReadOnly Property ClosedDate as SqlColumn(Of Nullable(Of System.DateTimeOffset))
           Public ReadOnly Property Author as SqlColumn(Of System.String)
           Public ReadOnly Property Description as SqlColumn(Of System.String)
           Public ReadOnly Property SourceKey as SqlColumn(Of System.String)
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               IssueId = new SqlColumn(Of System.String)("IssueId")
               CalendasId = new SqlColumn(Of System.String)("CalendasId")
               Source = new SqlColumn(Of System.String)("Source")
               IssueNumber = new SqlColumn(Of Nullable(Of System.Int32))("IssueNumber")
               Title = new SqlColumn(Of System.String)("Title")
               Url = new SqlColumn(Of System.String)("Url")
               CreationDate = new SqlColumn(Of System.DateTimeOffset)("CreationDate")
               ClosedDate = new SqlColumn(Of Nullable(Of System.DateTimeOffset))("ClosedDate")
               Author = new SqlColumn(Of System.String)("Author")
               Description = new SqlColumn(Of System.String)("Description")
               SourceKey = new SqlColumn(Of System.String)("SourceKey")
           End Sub
           
     End Class
     ''' <summary>
     ''' Maps LastEvent. Its nine columns repeat nine of the Events columns with the same names and
     ''' types, listed with CalendasId first. It has no Calendars_Id, FechaAlta, FechaModificacion,
     ''' Content or ContentType. A type change to one of the shared columns in EventsTable needs the
     ''' same change here to keep the two aligned.
     ''' </summary>
     <Sql.Description("calendas.LastEvent")>
     Public Class LastEventTable
           Inherits SqlTable
          
           Public ReadOnly Property CalendasId as SqlColumn(Of System.String)
           Public ReadOnly Property Id as SqlColumn(Of System.String)
           Public ReadOnly Property Name as SqlColumn(Of System.String)
           Public ReadOnly Property TimeZone as SqlColumn(Of System.String)
           Public ReadOnly Property StartDate as SqlColumn(Of Nullable(Of System.DateTimeOffset))
           Public ReadOnly Property EndDate as SqlColumn(Of Nullable(Of System.DateTimeOffset))
           Public ReadOnly Property Status as SqlColumn(Of System.String)
           Public ReadOnly Property LogUrl as SqlColumn(Of System.String)
           Public ReadOnly Property IssueUrl as SqlColumn(Of System.String)
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               CalendasId = new SqlColumn(Of System.String)("CalendasId")
               Id = new SqlColumn(Of System.String)("Id")
               Name = new SqlColumn(Of System.String)("Name")
               TimeZone = new SqlColumn(Of System.String)("TimeZone")
               StartDate = new SqlColumn(Of Nullable(Of System.DateTimeOffset))("StartDate")
               EndDate = new SqlColumn(Of Nullable(Of System.DateTimeOffset))("EndDate")
               Status = new SqlColumn(Of System.String)("Status")
               LogUrl = new SqlColumn(Of System.String)("LogUrl")
               IssueUrl = new SqlColumn(Of System.String)("IssueUrl")
           End Sub
           
     End Class
     ''' <summary>
     ''' Maps PomodoroDedication. StartDate is nullable while EndDate is not, so this class types a
     ''' dedication as always carrying an end value but possibly no start value.
     ''' </summary>
     <Sql.Description("calendas.PomodoroDedication")>
     Public Class PomodoroDedicationTable
           Inherits SqlTable
          
           ''' <summary>
           ''' DedicationId, PomodoroId and TaskId are all strings, the same type as the identically
           ''' named columns in PomodorosTable and PomodoroTasksTable.
           ''' </summary>
           Public ReadOnly Property DedicationId as SqlColumn(Of System.String)
           Public ReadOnly Property PomodoroId as SqlColumn(Of System.String)
           Public ReadOnly Property TaskId as SqlColumn(Of System.String)
           Public ReadOnly Property StartDate as SqlColumn(Of Nullable(Of System.DateTimeOffset))
           Public ReadOnly Property EndDate as SqlColumn(Of System.DateTimeOffset)
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               DedicationId = new SqlColumn(Of System.String)("DedicationId")
               PomodoroId = new SqlColumn(Of System.String)("PomodoroId")
               TaskId = new SqlColumn(Of System.String)("TaskId")
               StartDate = new SqlColumn(Of Nullable(Of System.DateTimeOffset))("StartDate")
               EndDate = new SqlColumn(Of System.DateTimeOffset)("EndDate")
           End Sub
           
     End Class
     ''' <summary>
     ''' Maps Pomodoros. WorkDuration is Nullable Double while BreakDuration is a plain Double, so
     ''' only the work duration can be read back as absent.
     ''' </summary>
     <Sql.Description("calendas.Pomodoros")>
     Public Class PomodorosTable
           Inherits SqlTable
          
           Public ReadOnly Property PomodoroId as SqlColumn(Of System.String)
           Public ReadOnly Property StartDate as SqlColumn(Of Nullable(Of System.DateTimeOffset))
           Public ReadOnly Property WorkDuration as SqlColumn(Of Nullable(Of System.Double))
           Public ReadOnly Property UserName as SqlColumn(Of System.String)
           Public ReadOnly Property BreakDuration as SqlColumn(Of System.Double)
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               PomodoroId = new SqlColumn(Of System.String)("PomodoroId")
               StartDate = new SqlColumn(Of Nullable(Of System.DateTimeOffset))("StartDate")
               WorkDuration = new SqlColumn(Of Nullable(Of System.Double))("WorkDuration")
               UserName = new SqlColumn(Of System.String)("UserName")
               BreakDuration = new SqlColumn(Of System.Double)("BreakDuration")
           End Sub
           
     End Class
     ''' <summary>
     ''' Maps PomodoroTasks. It shares the column name TimeSheetId with TimeSheetTable and
     ''' CalendasId with several other tables, all as strings. ClosingDate is nullable while
     ''' CreationDate is not.
     ''' </summary>
     <Sql.Description("calendas.PomodoroTasks")>
     Public Class PomodoroTasksTable
           Inherits SqlTable
          
           Public ReadOnly Property TaskId as SqlColumn(Of System.String)
           Public ReadOnly Property TaskName as SqlColumn(Of System.String)
           Public ReadOnly Property CalendasId as SqlColumn(Of System.String)
           Public ReadOnly Property ClosingDate as SqlColumn(Of Nullable(Of System.DateTimeOffset))
           Public ReadOnly Property CreationDate as SqlColumn(Of System.DateTimeOffset)
           Public ReadOnly Property UserName as SqlColumn(Of System.String)
           Public ReadOnly Property TimeSheetId as SqlColumn(Of System.String)
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               TaskId = new SqlColumn(Of System.String)("TaskId")
               TaskName = new SqlColumn(Of System.String)("TaskName")
               CalendasId = new SqlColumn(Of System.String)("CalendasId")
               ClosingDate = new SqlColumn(Of Nullable(Of System.DateTimeOffset))("ClosingDate")
               CreationDate = new SqlColumn(Of System.DateTimeOffset)("CreationDate")
               UserName = new SqlColumn(Of System.String)("UserName")
               TimeSheetId = new SqlColumn(Of System.String)("TimeSheetId")
           End Sub
           
     End Class
     ''' <summary>
     ''' Maps the TimeSheet table, whose Date and Duration columns are non-nullable, unlike most
     ''' date and number columns in this schema.
     ''' </summary>
     <Sql.Description("calendas.TimeSheet")>
     Public Class TimeSheetTable
           Inherits SqlTable
          
           Public ReadOnly Property TimeSheetId as SqlColumn(Of System.String)
           Public ReadOnly Property UserName as SqlColumn(Of System.String)
           Public ReadOnly Property CalendasId as SqlColumn(Of System.String)
           ''' <summary>
           ''' Date is a Visual Basic keyword, so the property name must be bracketed. The column
           ''' name string below stays plain.
           ''' </summary>
           Public ReadOnly Property [Date] as SqlColumn(Of System.DateTime)
           Public ReadOnly Property Duration as SqlColumn(Of System.Double)
           Public ReadOnly Property Description as SqlColumn(Of System.String)
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               TimeSheetId = new SqlColumn(Of System.String)("TimeSheetId")
               UserName = new SqlColumn(Of System.String)("UserName")
               CalendasId = new SqlColumn(Of System.String)("CalendasId")
               [Date] = new SqlColumn(Of System.DateTime)("Date")
               Duration = new SqlColumn(Of System.Double)("Duration")
               Description = new SqlColumn(Of System.String)("Description")
           End Sub
           
     End Class
     ''' <summary>
     ''' Maps calendas.Users with fifteen columns. OwnersTable and IssueAuthorsTable below carry the
     ''' same description and the same fifteen columns with the same types. A column added to,
     ''' removed from or retyped in this table must be changed in all three classes.
     ''' </summary>
     <Sql.Description("calendas.Users")>
     Public Class UsersTable
           Inherits SqlTable
          
           Public ReadOnly Property UserName as SqlColumn(Of System.String)
           Public ReadOnly Property Name as SqlColumn(Of System.String)
           Public ReadOnly Property ShortName as SqlColumn(Of System.String)
           Public ReadOnly Property Mail as SqlColumn(Of System.String)
           Public ReadOnly Property FechaAlta as SqlColumn(Of Nullable(Of System.DateTime))
           Public ReadOnly Property FechaModificacion as SqlColumn(Of Nullable(Of System.DateTime))
           Public ReadOnly Property Token as SqlColumn(Of System.String)
           ''' <summary>
           ''' TimesheetsEnabled, PomodoroEnabled and SoundEnabled are plain Booleans, so an absent
           ''' database value cannot be told apart from False through these types.
           ''' </summary>
           Public ReadOnly Property TimesheetsEnabled as SqlColumn(Of System.Boolean)
           Public ReadOnly Property PomodoroEnabled as SqlColumn(Of System.Boolean)
           ''' <summary>
           ''' CurrentTask, CurrentDedication and CurrentPomodoro are plain strings, the same type
           ''' as TaskId, DedicationId and PomodoroId in the pomodoro tables.
           ''' </summary>
           Public ReadOnly Property CurrentTask as SqlColumn(Of System.String)
           ''' <summary>
           ''' WorkTime and BreakTime are non-nullable Doubles here, while WorkDuration in
           ''' PomodorosTable is nullable.
           ''' </summary>
           Public ReadOnly Property WorkTime as SqlColumn(Of System.Double)
           Public ReadOnly Property BreakTime as SqlColumn(Of System.Double)
           Public ReadOnly Property CurrentDedication as SqlColumn(Of System.String)
           Public ReadOnly Property CurrentPomodoro as SqlColumn(Of System.String)
           Public ReadOnly Property SoundEnabled as SqlColumn(Of System.Boolean)
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               UserName = new SqlColumn(Of System.String)("UserName")
               Name = new SqlColumn(Of System.String)("Name")
               ShortName = new SqlColumn(Of System.String)("ShortName")
               Mail = new SqlColumn(Of System.String)("Mail")
               FechaAlta = new SqlColumn(Of Nullable(Of System.DateTime))("FechaAlta")
               FechaModificacion = new SqlColumn(Of Nullable(Of System.DateTime))("FechaModificacion")
               Token = new SqlColumn(Of System.String)("Token")
               TimesheetsEnabled = new SqlColumn(Of System.Boolean)("TimesheetsEnabled")
               PomodoroEnabled = new SqlColumn(Of System.Boolean)("PomodoroEnabled")
               CurrentTask = new SqlColumn(Of System.String)("CurrentTask")
               WorkTime = new SqlColumn(Of System.Double)("WorkTime")
               BreakTime = new SqlColumn(Of System.Double)("BreakTime")
               CurrentDedication = new SqlColumn(Of System.String)("CurrentDedication")
               CurrentPomodoro = new SqlColumn(Of System.String)("CurrentPomodoro")
               SoundEnabled = new SqlColumn(Of System.Boolean)("SoundEnabled")
           End Sub
           
     End Class
     ''' <summary>
     ''' Second mapping of calendas.Users, identical column for column to UsersTable. As a distinct
     ''' class with its own instance and its own property on the database, it gives a separate
     ''' object for the same table.
     ''' </summary>
     <Sql.Description("calendas.Users")>
     Public Class OwnersTable
           Inherits SqlTable
          
           Public ReadOnly Property UserName as SqlColumn(Of System.String)
           Public ReadOnly Property Name as SqlColumn(Of System.String)
           Public ReadOnly Property ShortName as SqlColumn(Of System.String)
           Public ReadOnly Property Mail as SqlColumn(Of System.String)
           Public ReadOnly Property FechaAlta as SqlColumn(Of Nullable(Of System.DateTime))
           Public ReadOnly Property FechaModificacion as SqlColumn(Of Nullable(Of System.DateTime))
           Public ReadOnly Property Token as SqlColumn(Of System.String)
           Public ReadOnly Property TimesheetsEnabled as SqlColumn(Of System.Boolean)
           Public ReadOnly Property PomodoroEnabled as SqlColumn(Of System.Boolean)
           Public ReadOnly Property CurrentTask as SqlColumn(Of System.String)
           Public ReadOnly Property WorkTime as SqlColumn(Of System.Double)
           Public ReadOnly Property BreakTime as SqlColumn(Of System.Double)
           Public ReadOnly Property CurrentDedication as SqlColumn(Of System.String)
           Public ReadOnly Property CurrentPomodoro as SqlColumn(Of System.String)
           Public ReadOnly Property SoundEnabled as SqlColumn(Of System.Boolean)
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               UserName = new SqlColumn(Of System.String)("UserName")
               Name = new SqlColumn(Of System.String)("Name")
               ShortName = new SqlColumn(Of System.String)("ShortName")
               Mail = new SqlColumn(Of System.String)("Mail")
               FechaAlta = new SqlColumn(Of Nullable(Of System.DateTime))("FechaAlta")
               FechaModificacion = new SqlColumn(Of Nullable(Of System.DateTime))("FechaModificacion")
               Token = new SqlColumn(Of System.String)("Token")
               TimesheetsEnabled = new SqlColumn(Of System.Boolean)("TimesheetsEnabled")
               PomodoroEnabled = new SqlColumn(Of System.Boolean)("PomodoroEnabled")
               CurrentTask = new SqlColumn(Of System.String)("CurrentTask")
               WorkTime = new SqlColumn(Of System.Double)("WorkTime")
               BreakTime = new SqlColumn(Of System.Double)("BreakTime")
               CurrentDedication = new SqlColumn(Of System.String)("CurrentDedication")
               CurrentPomodoro = new SqlColumn(Of System.String)("CurrentPomodoro")
               SoundEnabled = new SqlColumn(Of System.Boolean)("SoundEnabled")
           End Sub
           
     End Class
     ''' <summary>
     ''' Third mapping of calendas.Users with the same fifteen columns. Its name echoes the Author
     ''' column of IssuesTable, but nothing in this class ties the two together.
     ''' </summary>
     <Sql.Description("calendas.Users")>
     Public Class IssueAuthorsTable
           Inherits SqlTable
          
           Public ReadOnly Property UserName as SqlColumn(Of System.String)
           Public ReadOnly Property Name as SqlColumn(Of System.String)
           Public ReadOnly Property ShortName as SqlColumn(Of System.String)
           Public ReadOnly Property Mail as SqlColumn(Of System.String)
           Public ReadOnly Property FechaAlta as SqlColumn(Of Nullable(Of System.DateTime))
           Public ReadOnly Property FechaModificacion as SqlColumn(Of Nullable(Of System.DateTime))
           Public ReadOnly Property Token as SqlColumn(Of System.String)
           Public ReadOnly Property TimesheetsEnabled as SqlColumn(Of System.Boolean)
           Public ReadOnly Property PomodoroEnabled as SqlColumn(Of System.Boolean)
           Public ReadOnly Property CurrentTask as SqlColumn(Of System.String)
           Public ReadOnly Property WorkTime as SqlColumn(Of System.Double)
           Public ReadOnly Property BreakTime as SqlColumn(Of System.Double)
           Public ReadOnly Property CurrentDedication as SqlColumn(Of System.String)
           Public ReadOnly Property CurrentPomodoro as SqlColumn(Of System.String)
           Public ReadOnly Property SoundEnabled as SqlColumn(Of System.Boolean)
           
           Public Sub New(ByVal db As SqlDatabase)
               MyBase.New(db)
               
               UserName = new SqlColumn(Of System.String)("UserName")
               Name = new SqlColumn(Of System.String)("Name")
               ShortName = new SqlColumn(Of System.String)("ShortName")
               Mail = new SqlColumn(Of System.String)("Mail")
               FechaAlta = new SqlColumn(Of Nullable(Of System.DateTime))("FechaAlta")
               FechaModificacion = new SqlColumn(Of Nullable(Of System.DateTime))("FechaModificacion")
               Token = new SqlColumn(Of System.String)("Token")
               TimesheetsEnabled = new SqlColumn(Of System.Boolean)("TimesheetsEnabled")
               PomodoroEnabled = new SqlColumn(Of System.Boolean)("PomodoroEnabled")
               CurrentTask = new SqlColumn(Of System.String)("CurrentTask")
               WorkTime = new SqlColumn(Of System.Double)("WorkTime")
               BreakTime = new SqlColumn(Of System.Double)("BreakTime")
               CurrentDedication = new SqlColumn(Of System.String)("CurrentDedication")
               CurrentPomodoro = new SqlColumn(Of System.String)("CurrentPomodoro")
               SoundEnabled = new SqlColumn(Of System.Boolean)("SoundEnabled")
           End Sub
           
     End Class
     
     ''' <summary>
     ''' In Visual Basic, instance field initializers run after the base constructor call and before
     ''' the rest of the constructor body. So Me is already a constructed SqlDatabase when passed
     ''' here, and both constructors below get every table.
     ''' </summary>
     Private _Calendars as CalendarsTable = new CalendarsTable(me)
     ''' <summary>
     ''' Every read returns the one instance made at construction. There is no setter, so callers
     ''' always share the same table and column objects.
     ''' </summary>
     Public ReadOnly Property Calendars as CalendarsTable
         Get
             Return _Calendars
         End Get
     End Property
     ''' <summary>
     ''' As with Calendars, this instance is created once per database object and never rebuilt, so
     ''' its column objects stay the same for the database's lifetime.
     ''' </summary>
     Private _Events as EventsTable = new EventsTable(me)
     Public ReadOnly Property Events as EventsTable
         Get
             Return _Events
         End Get
     End Property
     ''' <summary>
     ''' Exposes the followers mapping through the same create-once, read-only pattern as the other
     ''' tables.
     ''' </summary>
     Private _Followers as FollowersTable = new FollowersTable(me)
     Public ReadOnly Property Followers as FollowersTable
         Get
             Return _Followers
         End Get
     End Property
     ''' <summary>
     ''' Built like the other tables during field initialization, so it is available as soon as
     ''' either constructor returns.
     ''' </summary>
     Private _Invitations as InvitationsTable = new InvitationsTable(me)
     Public ReadOnly Property Invitations as InvitationsTable
         Get
             Return _Invitations
         End Get
     End Property
     ''' <summary>
     ''' Exposes the issues mapping. Its Author column is a plain string, with no typed link to
     ''' IssueAuthors.
     ''' </summary>
     Private _Issues as IssuesTable = new IssuesTable(me)
     Public ReadOnly Property Issues as IssuesTable
         Get
             Return _Issues
         End Get
     End Property
     ''' <summary>
     ''' Exposes LastEvent as an independent object from Events, even though the two share nine
     ''' column names.
     ''' </summary>
     Private _LastEvent as LastEventTable = new LastEventTable(me)
     Public ReadOnly Property LastEvent as LastEventTable
         Get
             Return _LastEvent
         End Get
     End Property
     ''' <summary>
     ''' Exposes the dedication mapping, created alongside the Pomodoros and PomodoroTasks instances
     ''' that share its identifier column names.
     ''' </summary>
     Private _PomodoroDedication as PomodoroDedicationTable = new PomodoroDedicationTable(me)
     Public ReadOnly Property PomodoroDedication as PomodoroDedicationTable
         Get
             Return _PomodoroDedication
         End Get
     End Property
     ''' <summary>
     ''' Exposes the pomodoro mapping. Its PomodoroId column object is distinct from the one in
     ''' PomodoroDedication, even though the name string is the same.
     ''' </summary>
     Private _Pomodoros as PomodorosTable = new PomodorosTable(me)
     Public ReadOnly Property Pomodoros as PomodorosTable
         Get
             Return _Pomodoros
         End Get
     End Property
     ''' <summary>
     ''' Exposes the task mapping, whose TimeSheetId column shares its name with the TimeSheet
     ''' table's TimeSheetId.
     ''' </summary>
     Private _PomodoroTasks as PomodoroTasksTable = new PomodoroTasksTable(me)
     Public ReadOnly Property PomodoroTasks as PomodoroTasksTable
         Get
             Return _PomodoroTasks
         End Get
     End Property
     ''' <summary>
     ''' Exposes the timesheet mapping, including the bracketed Date column.
     ''' </summary>
     Private _TimeSheet as TimeSheetTable = new TimeSheetTable(me)
     Public ReadOnly Property TimeSheet as TimeSheetTable
         Get
             Return _TimeSheet
         End Get
     End Property
     ''' <summary>
     ''' Users, Owners and IssueAuthors each get their own instance, so three independent table
     ''' objects exist for the one described table.
     ''' </summary>
     Private _Users as UsersTable = new UsersTable(me)
     Public ReadOnly Property Users as UsersTable
         Get
             Return _Users
         End Get
     End Property
     ''' <summary>
     ''' Separate instance over the same described table as Users, reachable through its own
     ''' property.
     ''' </summary>
     Private _Owners as OwnersTable = new OwnersTable(me)
     Public ReadOnly Property Owners as OwnersTable
         Get
             Return _Owners
         End Get
     End Property
     ''' <summary>
     ''' The third and last instance over calendas.Users, created at the same point in
     ''' initialization as the others.
     ''' </summary>
     Private _IssueAuthors as IssueAuthorsTable = new IssueAuthorsTable(me)
     Public ReadOnly Property IssueAuthors as IssueAuthorsTable
         Get
             Return _IssueAuthors
         End Get
     End Property
     
     ''' <summary>
     ''' Calls the base class's parameterless constructor with no data source argument. The table
     ''' fields are initialized right after this base call returns.
     ''' </summary>
     Public Sub New()
         MyBase.new()

     End Sub

     ''' <summary>
     ''' Passes the given data source straight to the base class. The field initializers then build
     ''' all twelve tables against this database, exactly as with the parameterless constructor.
     ''' </summary>
     Public Sub New(ByVal connection as Sydadex.Sql.IDataSource)
     	 MyBase.New(connection)

     End Sub
     
End Class

End Namespace
