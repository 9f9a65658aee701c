' Gathers shared contracts and enumerations: update release metadata, user groups, image keys at
' three sizes, the documentation tree, message boxes, layout positions, link test results and
' keyboard modifier state. The documentation tree is split across two interfaces.
' IDocumentableTreeItem reaches upward through DocumentationParent, and
' IDocumentableTreeItemContainer, itself a tree item, reaches downward through DocumentationItems,
' so a container has both a parent and children.
#Region "GENERIC INTERFACES"

#Region "UPDATE INFO"

<Sql.SDL("SQUIRREL UPDATE INFO")>
Public Interface IUpdateInfo
    Property ReleaseName As String
    Property Name As String
    Property PublicationDate As Date
    Property UpdatesLocation As String
    ''' <summary>
    ''' System.Version compares component by component, so 2.10 counts as greater than 2.9, which a
    ''' plain string comparison would get the other way round.
    ''' </summary>
    Property Version As System.Version
    Property ReleaseMode As ReleaseMode
    Property VersionExpirationDate As Date
    Property Architecture As Architectures
    Property ImmediateUpdate As Boolean
End Interface

#End Region

#Region "USER GROUP"

''' <summary>
''' A group is itself an IUserBase and holds a List(Of IUserBase), so its Users can include other
''' groups as well as single users.
''' </summary>
<Sql.SDL("User Group")>
Public Interface IUserGroup
    Inherits IUserBase
    Property Path As String
    Property Users As List(Of IUserBase)
End Interface
#End Region

#End Region

#Region "DOCUMENTABLE"

''' <summary>
''' No member has an explicit value, so each value is its position from zero: Folder is 0, FolderAdd
''' is 1 and Server is 14. Inserting a member shifts every later value, which matters wherever these
''' values are kept as numbers.
''' </summary>
Public Enum Images16
    Folder
    FolderAdd
    FolderInfo
    FolderWarning
    FolderNew
    FolderForbidden
    Catalog
    DimensionDate
    DimensionNumber
    DimensionInfo
    BallBlueOpacity
    SquareYellow
    Link
    Forbidden
    Server
    ServerUnknown
    AmazonS3
    GitHub
    Gear
    Branch
    Package
    Document
    DocumentChart
    Flash
    Database
    DatabaseView
    TableSql
    TableSqlSelected
    Calculator
    FlagSpain
    FlagCatalonia
    FlagBasque
    FlagArab
    FlagItaly
    FlagFrance
    FlagPortugal
    FlagEngland
    FlagGermany
    FlagNorway
    FlagRussia
    Check
    Loading
    RedLoading
    Delete
    ActiveDirectoryUserProperty_16x16
    table_16x16
    DataTable_Yellow_16x16
    CubesBlue16x16
    folder_16x16
    VisualBasicView_16x16
    function_16x16
    Cube_Blue_16x16
    Schema
End Enum

Public Enum Images24
    Clock
    Check
    Loading
    RedLoading
    Delete
End Enum

''' <summary>
''' Images32 numbers its own members from zero, independently of Images16, so the same name has
''' different values: Server is 1 here but 14 in Images16.
''' </summary>
Public Enum Images32
    Folder
    Server
    ServerUnknown
    AmazonS3
    GitHub
    Worker
    DocumentChart
    FlagGeneric
    FlagSpain
    FlagCatalonia
    FlagBasque
    FlagArab
    FlagItaly
    FlagFrance
    FlagPortugal
    FlagEngland
    FlagGermany
    FlagNorway
    FlagRussia
End Enum

''' <summary>
''' DocumentationParent returns this type, so every parent in the documentation tree is a container.
''' </summary>
Public Interface IDocumentableTreeItemContainer
    Inherits IDocumentableTreeItem
    Function DocumentationItems() As IEnumerable(Of IDocumentableTreeItem)
End Interface

Public Interface IDocumentableTreeItem
    Inherits IDocumentable
    Function DocumentationParent() As IDocumentableTreeItemContainer
End Interface

#End Region

Public Interface IMessageBox
    Sub Message(msg As Message)
    Function Question(msg As Message) As QuestionResult
End Interface

Public Enum ItemPosition
    Left
    Right
    Top
    Bottom
    Center
End Enum

''' <summary>
''' Twelve members: each of the four sides on its own and together with each of its two ends.
''' </summary>
Public Enum ItemFullPosition
    Top
    TopLeft
    TopRight
    Left
    LeftTop
    LeftBottom
    Bottom
    BottomLeft
    BottomRight
    Right
    RightTop
    RightBottom
End Enum

Public Enum ItemPositionAlignment
    Start
    Center
    ''' <summary>
    ''' The brackets are needed because End is a Visual Basic keyword.
    ''' </summary>
    [End]
End Enum

Public Interface ILogMessage
    Property Text As String
    Property TextStyle As MessageStyleEnum
End Interface

<Sql.SDL("TEST LINKS")>
Public Interface ITestLinksInfo
    Property StartDate As Date
    Property EndDate As Date
    ''' <summary>
    ''' Duration and LinksCount are read-only, unlike StartDate and EndDate, which have setters.
    ''' </summary>
    ReadOnly Property Duration As Integer
    ReadOnly Property LinksCount As Integer
    <Sql.DontSerializeInOneLine>
    Property LinksResult As Sql.Dictionary
End Interface

Public Interface IKeyboard
    ReadOnly Property Control As Boolean
    ReadOnly Property Shift As Boolean
    ReadOnly Property Alt As Boolean
    ReadOnly Property Esc As Boolean
End Interface
