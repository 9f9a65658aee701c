''' <summary>
''' Clase para gestionar los trabajos vinculados a planes definitivo
''' </summary>
''' <remarks></remarks>
Public Class RegisteredJob
  Implements IRegisteredJob

#Region "IRegisteredJob"
  ''' <summary>
  ''' Plain holder with no validation; Name and File start as Nothing.
  ''' </summary>
  Public Property Name As String Implements IRegisteredJob.Name

  Public Property File As IO.FileInfo Implements IRegisteredJob.File

#End Region

End Class
