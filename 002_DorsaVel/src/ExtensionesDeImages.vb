Imports System.Windows.Media.Imaging
Imports ValmeZo
Imports System.Runtime.CompilerServices
Imports DorsaVel.Recursos

''' <summary>
''' Maps icon enums to images bundled under /Resources/img, with one folder per pixel size. Any
''' member without a case returns Nothing, so each new enum member needs its own line here.
''' </summary>
Public Module ExtensionesDeImages
    ''' <summary>
    ''' The Extension attribute lets callers write value.ToBitmapImage(), and the overload is chosen
    ''' by the enum's type, so the same member name can resolve to different folders: Images16.Check
    ''' gives 16x16/check.png, while Images24.Check gives 24x24/check.png.
    ''' </summary>
    <Extension()>
    Public Function ToBitmapImage(img As Images16) As BitmapImage
        ' Every mapped case hands a fixed resource path string to BitmapImage. Renaming or moving
        ' a file under /Resources/img means editing that path string here, because nothing in this
        ' function looks the file up by enum name.
        Select Case img
            Case Images16.Folder : Return BitmapImage("/Resources/img/16x16/folder.png")
            Case Images16.FolderAdd : Return BitmapImage("/Resources/img/16x16/folder_add.png")
            Case Images16.FolderInfo : Return BitmapImage("/Resources/img/16x16/folder_information.png")
            Case Images16.FolderWarning : Return BitmapImage("/Resources/img/16x16/folder_warning.png")
            Case Images16.FolderNew : Return BitmapImage("/Resources/img/16x16/folder_new.png")
            Case Images16.FolderForbidden : Return BitmapImage("/Resources/img/16x16/folder_forbidden.png")
            ' The file name does not follow the member name here: Catalog is shown with
            ' book_open.png.
            Case Images16.Catalog : Return BitmapImage("/Resources/img/16x16/book_open.png")

            ' DimensionDate and DimensionNumber use the dimension_ images.
            Case Images16.DimensionDate : Return BitmapImage("/Resources/img/16x16/dimension_date.png")
            Case Images16.DimensionNumber : Return BitmapImage("/Resources/img/16x16/dimension_number.png")

            ' DimensionInfo does not follow the dimension_ pattern of the two cases above; it is
            ' shown with information2.png.
            Case Images16.DimensionInfo : Return BitmapImage("/Resources/img/16x16/information2.png")
            Case Images16.BallBlueOpacity : Return BitmapImage("/Resources/img/16x16/bullet_ball_blue_opacity.png")
            Case Images16.SquareYellow : Return BitmapImage("/Resources/img/16x16/bullet_square_yellow.png")

            Case Images16.Link : Return BitmapImage("/Resources/img/16x16/link.png")
            Case Images16.Forbidden : Return BitmapImage("/Resources/img/16x16/forbidden.png")

            ' Server, ServerUnknown, AmazonS3 and GitHub use the same file names in the 32x32 map,
            ' so a new image for any of them needs a file in both folders.
            Case Images16.Server : Return BitmapImage("/Resources/img/16x16/server.png")
            Case Images16.ServerUnknown : Return BitmapImage("/Resources/img/16x16/server_unknown.png")
            Case Images16.AmazonS3 : Return BitmapImage("/Resources/img/16x16/amazon_s3.png")
            Case Images16.GitHub : Return BitmapImage("/Resources/img/16x16/github.png")
            Case Images16.Gear : Return BitmapImage("/Resources/img/16x16/gear.png")

            Case Images16.Branch : Return BitmapImage("/Resources/img/16x16/branch.png")
            Case Images16.Package : Return BitmapImage("/Resources/img/16x16/package.png")
            Case Images16.Document : Return BitmapImage("/Resources/img/16x16/document.png")
            ' DocumentChart is shown with document_chart.png in both the 16 and 32 maps.
            Case Images16.DocumentChart : Return BitmapImage("/Resources/img/16x16/document_chart.png")
            Case Images16.Flash : Return BitmapImage("/Resources/img/16x16/flash.png")

            ' Database is shown with data.png, not a file named after the member.
            Case Images16.Database : Return BitmapImage("/Resources/img/16x16/data.png")
            ' DataBaseView is the only GIF in the 16x16 folder; every other 16x16 entry here is a
            ' PNG.
            Case Images16.DataBaseView : Return BitmapImage("/Resources/img/16x16/icon_databaseview.gif")
            Case Images16.TableSql : Return BitmapImage("/Resources/img/16x16/table_sql.png")
            ' The selected table state uses table_selection_all.png instead of a table_sql
            ' variant.
            Case Images16.TableSqlSelected : Return BitmapImage("/Resources/img/16x16/table_selection_all.png")
            Case Images16.Calculator : Return BitmapImage("/Resources/img/16x16/calculator.png")

            ' Flag file names are the countries' names, capitalized with underscores.
            Case Images16.FlagEngland : Return BitmapImage("/Resources/img/16x16/United_Kingdom.png")
            Case Images16.FlagFrance : Return BitmapImage("/Resources/img/16x16/France.png")
            Case Images16.FlagGermany : Return BitmapImage("/Resources/img/16x16/Germany.png")
            Case Images16.FlagPortugal : Return BitmapImage("/Resources/img/16x16/Portugal.png")
            Case Images16.FlagSpain : Return BitmapImage("/Resources/img/16x16/Spain.png")
            Case Images16.FlagCatalonia : Return BitmapImage("/Resources/img/16x16/Catalonia.png")
            Case Images16.FlagBasque : Return BitmapImage("/Resources/img/16x16/Basque_Country.png")
            Case Images16.FlagItaly : Return BitmapImage("/Resources/img/16x16/Italy.png")
            Case Images16.FlagArab : Return BitmapImage("/Resources/img/16x16/Arab_League.png")
            Case Images16.FlagNorway : Return BitmapImage("/Resources/img/16x16/Norway.png")
            Case Images16.FlagRussia : Return BitmapImage("/Resources/img/16x16/Russian_Federation.png")

            ' Check, Delete and RedLoading also have cases in the 24 pixel map. Loading does as
            ' well, but there it returns the same LoadingAnimado member rather than a path.
            Case Images16.Check : Return BitmapImage("/Resources/img/16x16/check.png")
            ' Loading comes from ImagenesAnimadas rather than from a path. RedLoading reads
            ' loading_red.gif from /Resources/img itself, outside any size folder, and Images24
            ' reuses that same file.
            Case Images16.Loading : Return Controls.ImagenesAnimadas.LoadingAnimado
            Case Images16.RedLoading : Return BitmapImage("/Resources/img/loading_red.gif")
            Case Images16.Delete : Return BitmapImage("/Resources/img/16x16/delete.png")
            ' Case Else also covers any integer cast to Images16 that matches no listed member, so
            ' callers must handle a Nothing result for any unlisted value.
            Case Else : Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Images24 maps only five members; every other value returns Nothing.
    ''' </summary>
    <Extension()>
    Public Function ToBitmapImage(img As Images24) As BitmapImage
        ' Clock has a case only in this map. Check and Delete read from the 24x24 folder, and the
        ' two loading cases match the 16 pixel map exactly.
        Select Case img
            Case Images24.Clock : Return BitmapImage("/Resources/img/24x24/clock.png")
            Case Images24.Check : Return BitmapImage("/Resources/img/24x24/check.png")
            ' This returns the same LoadingAnimado member as Images16.Loading, so both sizes show
            ' whatever image that member holds.
            Case Images24.Loading : Return Controls.ImagenesAnimadas.LoadingAnimado
            Case Images24.RedLoading : Return BitmapImage("/Resources/img/loading_red.gif")
            ' Delete at 24 pixels is shown with delete.png.
            Case Images24.Delete : Return BitmapImage("/Resources/img/24x24/delete.png")
            Case Else : Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' There is no case here for Check, Delete, Loading or RedLoading, so asking for any of them at
    ''' 32 pixels falls through to Case Else and gives Nothing.
    ''' </summary>
    <Extension()>
    Public Function ToBitmapImage(img As Images32) As BitmapImage
        Select Case img
            Case Images32.Folder : Return BitmapImage("/Resources/img/32x32/folder.png")
            Case Images32.Server : Return BitmapImage("/Resources/img/32x32/server.png")
            Case Images32.ServerUnknown : Return BitmapImage("/Resources/img/32x32/server_unknown.png")
            Case Images32.AmazonS3 : Return BitmapImage("/Resources/img/32x32/amazon_s3.png")
            Case Images32.GitHub : Return BitmapImage("/Resources/img/32x32/github.png")
            ' Worker has a case only in this 32 pixel map.
            Case Images32.Worker : Return BitmapImage("/Resources/img/32x32/worker.png")
            Case Images32.DocumentChart : Return BitmapImage("/Resources/img/32x32/document_chart.png")

            ' FlagGeneric has a case only in this 32 pixel map.
            Case Images32.FlagGeneric : Return BitmapImage("/Resources/img/32x32/flag_generic.png")
            ' These flag file names repeat the ones in the 16x16 folder. Adding a new flag
            ' therefore takes a file in each folder and a case in each of the two functions.
            Case Images32.FlagEngland : Return BitmapImage("/Resources/img/32x32/United_Kingdom.png")
            Case Images32.FlagFrance : Return BitmapImage("/Resources/img/32x32/France.png")
            Case Images32.FlagGermany : Return BitmapImage("/Resources/img/32x32/Germany.png")
            Case Images32.FlagPortugal : Return BitmapImage("/Resources/img/32x32/Portugal.png")
            Case Images32.FlagSpain : Return BitmapImage("/Resources/img/32x32/Spain.png")
            Case Images32.FlagCatalonia : Return BitmapImage("/Resources/img/32x32/Catalonia.png")
            Case Images32.FlagBasque : Return BitmapImage("/Resources/img/32x32/Basque_Country.png")
            Case Images32.FlagItaly : Return BitmapImage("/Resources/img/32x32/Italy.png")
            Case Images32.FlagArab : Return BitmapImage("/Resources/img/32x32/Arab_League.png")
            Case Images32.FlagNorway : Return BitmapImage("/Resources/img/32x32/Norway.png")
            Case Images32.FlagRussia : Return BitmapImage("/Resources/img/32x32/Russian_Federation.png")

            ' As in the other two maps, any unlisted Images32 value returns Nothing instead of a
            ' placeholder image.
            Case Else : Return Nothing
        End Select
    End Function
End Module
