Imports Sydadex.Sql
Imports Sydadex.Sql.SydadexViews
Imports Sydadex.Sql.CoreModule


Public Class LogTableInfo
    Inherits ItemInfo(Of SydadexViews.LogTable)

    Property SchemaName As String
    Property TableName As String
    Property AuditIdColumn As String
    Property AuditParentIdColumn As String
    Property AuditRootIdColumn As String
    Property AuditStartDateColumn As String
    Property AuditEndDateColumn As String
    Property AuditDescriptionColumn As String
    Property AuditRowsCountColumn As String
    Property AuditMessageErrorColumn As String
    Property AuditUserColumn As String
    Property AuditSpidColumn As String
    Private ReadOnly AuditTable As IIdentifier
    Private ReadOnly Connection As IDataSource

    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="ds">posibilidad de crear un loggerTable con una conexion distinta de la que usa en engine que es la que esta en Cfg</param>
    ''' <remarks>Originalmente el log table jugaba con la cfg, ahora se puede alimentar el objeto con la conexión.</remarks>
    Sub New(row As DataRow, ds As IDataSource)
        MyBase.New(row)
        Connection = ds
        ' This runs after MyBase.New, so SchemaName and TableName already hold the row's values.
        AuditTable = String.Format("{0}.{1}", EncorchetaSiToca(SchemaName), EncorchetaSiToca(TableName)).ToIdentifier
    End Sub
    Sub LogStart(action As EngineAction)

        Dim ins As New InsertBuilder(AuditTable)
        ins.AddColumn(AuditStartDateColumn, Date.Now)
        ins.AddColumn(AuditDescriptionColumn, action.ToString)
        If action.Parent IsNot Nothing Then
            'hay parent si: 1. es el engine root; 2. no es el engine root
            If action.Parent.DbLogId.HasValue Then
                ins.AddColumn(AuditParentIdColumn, action.Parent.DbLogId.Value)
            Else
                'no hay Parent si me itero con otro engine de Cfg= new cfg 
            End If
        End If
        'hay rootParent si: 1. es el engine root; 2. itero con el mismo cfg; no hay si itero con new cfg 
        If action.RootParent.DbLogId.HasValue Then ins.AddColumn(AuditRootIdColumn, action.RootParent.DbLogId.Value)

        ' The returned identity becomes action.DbLogId. LogEnd writes nothing unless that value is
        ' set.
        Dim idValue As Int64 = ins.ExecuteAndRetriveIdentity(Connection)

        'actualiza dbLogId
        action.DbLogId = idValue

        'actualiza RootId, solo en la accion principal
        If action.RootParent Is action Then
            Dim up As New UpdateBuilder(AuditTable)
            up.AddKeyColumn(AuditIdColumn, idValue)
            up.AddColumn(AuditRootIdColumn, idValue)
            up.ExecuteNonQuery(Connection)
        End If

    End Sub
    Sub LogEnd(action As EngineAction, Optional ex As Exception = Nothing)

        ' If LogStart never stored an id, no end row is written.
        If action.DbLogId Is Nothing = False Then

            Dim up As New UpdateBuilder(AuditTable)
            up.AddKeyColumn(AuditIdColumn, action.DbLogId.Value)
            up.AddColumn(AuditEndDateColumn, Date.Now)
            ' A null row count or message leaves its column as the insert left it.
            If action.RowCount Is Nothing = False Then up.AddColumn(AuditRowsCountColumn, action.RowCount)
            If action.ExceptionMessage Is Nothing = False Then
                Dim msg As String = String.Format("ERROR: {0}", action.ExceptionMessage)
                up.AddColumn(AuditMessageErrorColumn, msg.NoTranslate)
            End If
            up.ExecuteNonQuery(Connection)


        End If
    End Sub
End Class
