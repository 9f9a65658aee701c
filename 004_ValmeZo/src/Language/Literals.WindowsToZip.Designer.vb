Namespace Language

    Partial Public Class Literals

        '''<summary>
        '''  Busca una cadena traducida similar a Windows:.
        '''</summary>
        Public Shared ReadOnly Property WindowsAuthenticationColon() As String
            Get
                Return ResourceManager.GetString("WindowsAuthenticationColon", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a La consulta de LINQ tine
        '''que incluir algún dato para mostrar en el informe
        '''..
        '''</summary>
        Public Shared ReadOnly Property WithoutDataInput() As String
            Get
                Return ResourceManager.GetString("WithoutDataInput", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Sin propagación.
        '''</summary>
        Public Shared ReadOnly Property WithoutPropagation() As String
            Get
                Return ResourceManager.GetString("WithoutPropagation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Sin proxy.
        '''</summary>
        Public Shared ReadOnly Property WithoutProxy() As String
            Get
                Return ResourceManager.GetString("WithoutProxy", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Con proxy.
        '''</summary>
        Public Shared ReadOnly Property WithProxy() As String
            Get
                Return ResourceManager.GetString("WithProxy", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Propiedades del libro.
        '''</summary>
        Public Shared ReadOnly Property WorkbookProperties() As String
            Get
                Return ResourceManager.GetString("WorkbookProperties", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Laboral.
        '''</summary>
        Public Shared ReadOnly Property Workweek() As String
            Get
                Return ResourceManager.GetString("Workweek", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a ¿Desea definirlo ahora?.
        '''</summary>
        Public Shared ReadOnly Property WouldYouLikeToDefineItNow() As String
            Get
                Return ResourceManager.GetString("WouldYouLikeToDefineItNow", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a ¿Desea definirlas ahora?.
        '''</summary>
        Public Shared ReadOnly Property WouldYouLikeToDefineThemNow() As String
            Get
                Return ResourceManager.GetString("WouldYouLikeToDefineThemNow", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Aplicación WPF cargada.
        '''</summary>
        Public Shared ReadOnly Property WpfApplicationLoaded() As String
            Get
                Return ResourceManager.GetString("WpfApplicationLoaded", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Escriba el Select de la vista.
        '''</summary>
        Public Shared ReadOnly Property WriteTheSelectOfTheView() As String
            Get
                Return ResourceManager.GetString("WriteTheSelectOfTheView", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a No se ha especificado el archivo XML, de modo que no se pueden
        '''agregar ciertos elementos del modelo..
        '''</summary>
        Public Shared ReadOnly Property XmlFileNotSpecified() As String
            Get
                Return ResourceManager.GetString("XmlFileNotSpecified", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Archivos XPS.
        '''</summary>
        Public Shared ReadOnly Property XpsFiles() As String
            Get
                Return ResourceManager.GetString("XpsFiles", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Año.
        '''</summary>
        Public Shared ReadOnly Property Year() As String
            Get
                Return ResourceManager.GetString("Year", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Año:.
        '''</summary>
        Public Shared ReadOnly Property YearFieldColon() As String
            Get
                Return ResourceManager.GetString("YearFieldColon", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Año del parámetro.
        '''</summary>
        Public Shared ReadOnly Property YearOfParameter() As String
            Get
                Return ResourceManager.GetString("YearOfParameter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a El submarion amarillo.
        '''</summary>
        Public Shared ReadOnly Property YellowSubmarine() As String
            Get
                Return ResourceManager.GetString("YellowSubmarine", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Sí.
        '''</summary>
        Public Shared ReadOnly Property Yes() As String
            Get
                Return ResourceManager.GetString("Yes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe guardar los cambios antes de establecer el archivo en modo de sólo lectura..
        '''</summary>
        Public Shared ReadOnly Property YoMustSaveChangesBeforeSettingThisFileOnReadonlyMode() As String
            Get
                Return ResourceManager.GetString("YoMustSaveChangesBeforeSettingThisFileOnReadonlyMode", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Está utilizando una versión superior a la versión recomendada..
        '''</summary>
        Public Shared ReadOnly Property YouAreUsingAVersionHigherThanTheRecommendedVersion() As String
            Get
                Return ResourceManager.GetString("YouAreUsingAVersionHigherThanTheRecommendedVersion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a También puede tratar de actualizarlo mediante el siguiente comando: .
        '''</summary>
        Public Shared ReadOnly Property YouCanAlsoTryToUpdateTheProgramByRunningTheFollowingCommandColon() As String
            Get
                Return ResourceManager.GetString("YouCanAlsoTryToUpdateTheProgramByRunningTheFollowingCommandColon", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a También puede actualizar Sydadex en cualquier momento ejecutando esta aplicación desde línea de comandos CMD: .
        '''</summary>
        Public Shared ReadOnly Property YouCanAlsoUpdateSydadexAtAnyTimeByRunningThisApplicationFromTheCommandLineCmdColon() As String
            Get
                Return ResourceManager.GetString("YouCanAlsoUpdateSydadexAtAnyTimeByRunningThisApplicationFromTheCommandLineCmdColon", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Puede cambiar esta configuración desde las propiedades del proyecto..
        '''</summary>
        Public Shared ReadOnly Property YouCanChangeThisSettingFromTheProjectProperties() As String
            Get
                Return ResourceManager.GetString("YouCanChangeThisSettingFromTheProjectProperties", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Puede definir varios destinatarios, separándolos con el parámetro;.
        '''</summary>
        Public Shared ReadOnly Property YouCanDefineMultipleRecipientsBySeparatingThemWithParameter() As String
            Get
                Return ResourceManager.GetString("YouCanDefineMultipleRecipientsBySeparatingThemWithParameter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Puede generar un Token para interactuar con GitHub desde: .
        '''</summary>
        Public Shared ReadOnly Property YouCanGenerateATokenToInteractWithGitHubFrom() As String
            Get
                Return ResourceManager.GetString("YouCanGenerateATokenToInteractWithGitHubFrom", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a No tiene permisos para usar el catálogo.
        '''</summary>
        Public Shared ReadOnly Property YouDoNotHavePermissionsToUseTheCatalog() As String
            Get
                Return ResourceManager.GetString("YouDoNotHavePermissionsToUseTheCatalog", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a No tiene un servidor registrado que soporte publicación. ¿Desea añadir uno ahora?.
        '''</summary>
        Public Shared ReadOnly Property YouHaveNoRegisteredServerThatSupportsPublishingAskWantToAddOneNow() As String
            Get
                Return ResourceManager.GetString("YouHaveNoRegisteredServerThatSupportsPublishingAskWantToAddOneNow", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Ya puede cerrar esta ventana.
        '''</summary>
        Public Shared ReadOnly Property YouMayNowCloseThisWindow() As String
            Get
                Return ResourceManager.GetString("YouMayNowCloseThisWindow", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe elegir el nombre del informe.
        '''</summary>
        Public Shared ReadOnly Property YouMustChooseTheNameOfTheReport() As String
            Get
                Return ResourceManager.GetString("YouMustChooseTheNameOfTheReport", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe definir al menos una variable para poder usarlas.
        '''</summary>
        Public Shared ReadOnly Property YouMustDefinieVariableToUseThem() As String
            Get
                Return ResourceManager.GetString("YouMustDefinieVariableToUseThem", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe selecionar un elemento del negocio.
        '''</summary>
        Public Shared ReadOnly Property YouMustSelectaBusinessItem() As String
            Get
                Return ResourceManager.GetString("YouMustSelectaBusinessItem", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe selecionar una dimensión del catálogo.
        '''</summary>
        Public Shared ReadOnly Property YouMustSelectACatalogDimension() As String
            Get
                Return ResourceManager.GetString("YouMustSelectACatalogDimension", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe selecionar una carpeta.
        '''</summary>
        Public Shared ReadOnly Property YouMustSelectAFolder() As String
            Get
                Return ResourceManager.GetString("YouMustSelectAFolder", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe selecionar un tipo de autorización.
        '''</summary>
        Public Shared ReadOnly Property YouMustSelectAnAuthorizationType() As String
            Get
                Return ResourceManager.GetString("YouMustSelectAnAuthorizationType", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe selecionar un campo a importar.
        '''</summary>
        Public Shared ReadOnly Property YouMustSelectAnImportedField() As String
            Get
                Return ResourceManager.GetString("YouMustSelectAnImportedField", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe selecionar un elemento.
        '''</summary>
        Public Shared ReadOnly Property YouMustSelectAnItem() As String
            Get
                Return ResourceManager.GetString("YouMustSelectAnItem", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe seleccionar al menos un campo de las dos tablos para poder generar la unión.
        '''</summary>
        Public Shared ReadOnly Property YouMustSelectAtLeastOneFieldFromTheTwoTablesInOrderToGenerateTheJoin() As String
            Get
                Return ResourceManager.GetString("YouMustSelectAtLeastOneFieldFromTheTwoTablesInOrderToGenerateTheJoin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe selecionar un usuario.
        '''</summary>
        Public Shared ReadOnly Property YouMustSelectAUser() As String
            Get
                Return ResourceManager.GetString("YouMustSelectAUser", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe elegir las columnas a las que desea realizar la comprobación en función del valor mínimo.
        '''</summary>
        Public Shared ReadOnly Property YouMustSelectColumnsToCheck() As String
            Get
                Return ResourceManager.GetString("YouMustSelectColumnsToCheck", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe seleccionar el campo mapa por el que se vincula con la Dimensión.
        '''</summary>
        Public Shared ReadOnly Property YouMustSelectTheMapFieldByWhichItLinksToTheDimension() As String
            Get
                Return ResourceManager.GetString("YouMustSelectTheMapFieldByWhichItLinksToTheDimension", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especificar una clave correcta para el parámetro.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyACorrectKeyForParameter() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyACorrectKeyForParameter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especifcar un nombre para esta columna.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyANameForThisColumn() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyANameForThisColumn", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especifcar un nombre para esta carpeta.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyANameForThisFolder() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyANameForThisFolder", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especifcar un nombre válido para esta variable.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyAValidNameForThisVariable() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyAValidNameForThisVariable", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especificair un nombre de conexión.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyConnectionName() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyConnectionName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especificar un nombre de database para el cubo local.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyDataBaseNameForLocalCubes() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyDataBaseNameForLocalCubes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especificar un nombre de archivo.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyFileName() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyFileName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especificar un nombre para el parámetro.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyParameterName() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyParameterName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especificar el elemento del negocio a usar en los informes que usan el parámetro entre comillas.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyTheBusinessElementToUseInReportsThatUseParameterBetweenQuotes() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyTheBusinessElementToUseInReportsThatUseParameterBetweenQuotes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especificar un nombre para el elemento.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyTheItemName() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyTheItemName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especificar la columna de parámetros para el gráfico.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyTheParameterColumnForTheChart() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyTheParameterColumnForTheChart", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Debe especificar el usuario o grupo.
        '''</summary>
        Public Shared ReadOnly Property YouMustSpecifyUserOrGroup() As String
            Get
                Return ResourceManager.GetString("YouMustSpecifyUserOrGroup", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a Necesita un número de licencia para poder utilizar Sydadex. Puede obtener uno desde la web comercial de Sydadex..
        '''</summary>
        Public Shared ReadOnly Property YouNeedLinceseNumberToUseSydadexSolutionCanGetOneFromDemoSydadex() As String
            Get
                Return ResourceManager.GetString("YouNeedLinceseNumberToUseSydadexSolutionCanGetOneFromDemoSydadex", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena traducida similar a El zip no contiene un único archivo.
        '''</summary>
        Public Shared ReadOnly Property ZipNotContainsSingleFile() As String
            Get
                Return ResourceManager.GetString("ZipNotContainsSingleFile", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
