Imports ValmeZo.Language
Imports Sydadex.Sql

#If DATA Or NET Then

''' <summary>
''' Type of DI studio catalog item
''' </summary>
Public Enum ObjectNature
    ''' <summary>
    ''' Default. Non especified
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "_Default")>
    [Default]

#Region "Folders"
    ''' <summary>
    ''' It represent folders that admit multivalue
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Multivalue")>
    <Image(Images16.FolderAdd)>
    [MultiValuefolder]

    ''' <summary>
    ''' Folders that shows information
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Information")>
    <Image(Images16.FolderInfo)>
    InfoFolder

    ''' <summary>
    ''' Folders that shows warnings
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Warning")>
    <Image(Images16.FolderWarning)>
    Warningfolder

    ''' <summary>
    ''' New folder
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "_New")>
    <Image(Images16.FolderNew)>
    [NewFolder]


    ''' <summary>
    ''' Obsolete folder
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Obsolete")>
    <Image(Images16.FolderForbidden)>
    ObsoleteFolder

#End Region

#Region "Items"

    ''' <summary>
    ''' Items of date type
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "_Date")>
    <Image(Images16.DimensionDate)>
    [DateItem]
    ''' <summary>
    ''' Items of date number type
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Numerical")>
    <Image(Images16.DimensionNumber)>
    [NumericItem]
    ''' <summary>
    ''' Items that shows information
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Information")>
    <Image(Images16.DimensionInfo)>
    InfoItem
    ''' <summary>
    ''' Secondary item
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Secondary")>
    <Image(Images16.BallBlueOpacity)>
    [SecondaryItem]


    ''' <summary>
    ''' Values are implicit: Default is 0, folder kinds run from 1 to 5 and item kinds from 6 to
    ''' 11, with HiperlinkItem at 10. Inserting a member anywhere shifts every later value, and
    ''' a stored number would then name a different kind. HiperlinkItem takes its description
    ''' from the Hyperlink literal and its image from Link. The whole enum exists only when DATA
    ''' or NET is defined.
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Hyperlink")>
    <Image(Images16.Link)>
    HiperlinkItem

    ''' <summary>
    ''' Obsolete item
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Obsolete")>
    <Image(Images16.Forbidden)>
    ObsoleteItem

#End Region
End Enum
#End If
