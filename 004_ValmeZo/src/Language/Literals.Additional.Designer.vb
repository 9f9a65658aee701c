Namespace Language
Partial Public Class Literals

    Public Shared ReadOnly Property AddLicense As String
        Get
            Return ResourceManager.GetString("AddLicense", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AddServerSydadexExamples As String
        Get
            Return ResourceManager.GetString("AddServerSydadexExamples", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AllowSaveWithErrors As String
        Get
            Return ResourceManager.GetString("AllowSaveWithErrors", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property [And] As String
        Get
            Return ResourceManager.GetString("And", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AyudaInvertirFiltro As String
        Get
            Return ResourceManager.GetString("AyudaInvertirFiltro", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property AyudaMostrarResultado As String
        Get
            Return ResourceManager.GetString("AyudaMostrarResultado", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ButNot As String
        Get
            Return ResourceManager.GetString("ButNot", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property CatalogsFiles As String
        Get
            Return ResourceManager.GetString("CatalogsFiles", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ChangeLicense As String
        Get
            Return ResourceManager.GetString("ChangeLicense", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Checking As String
        Get
            Return ResourceManager.GetString("Checking", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property City As String
        Get
            Return ResourceManager.GetString("City", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Company As String
        Get
            Return ResourceManager.GetString("Company", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfigurationFolderIsCustomCaption As String
        Get
            Return ResourceManager.GetString("ConfigurationFolderIsCustomCaption", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ConfigurationFolderIsCustomTooltip As String
        Get
            Return ResourceManager.GetString("ConfigurationFolderIsCustomTooltip", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ContactColon As String
        Get
            Return ResourceManager.GetString("ContactColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Country As String
        Get
            Return ResourceManager.GetString("Country", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Credits As String
        Get
            Return ResourceManager.GetString("Credits", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DataModel As String
        Get
            Return ResourceManager.GetString("DataModel", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DataModelTable As String
        Get
            Return ResourceManager.GetString("DataModelTable", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DataSources As String
        Get
            Return ResourceManager.GetString("DataSources", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DeleteKey As String
        Get
            Return ResourceManager.GetString("DeleteKey", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property DeviceIdentifierColon As String
        Get
            Return ResourceManager.GetString("DeviceIdentifierColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property EditCredential As String
        Get
            Return ResourceManager.GetString("EditCredential", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Editor As String
        Get
            Return ResourceManager.GetString("Editor", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExpirationColon As String
        Get
            Return ResourceManager.GetString("ExpirationColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExploreServerContent As String
        Get
            Return ResourceManager.GetString("ExploreServerContent", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExportToExcel As String
        Get
            Return ResourceManager.GetString("ExportToExcel", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExportToolBar As String
        Get
            Return ResourceManager.GetString("ExportToolBar", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ExternalDatabases As String
        Get
            Return ResourceManager.GetString("ExternalDatabases", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FlowDirection As String
        Get
            Return ResourceManager.GetString("FlowDirection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Form As String
        Get
            Return ResourceManager.GetString("Form", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property FrameworkDotNetColon As String
        Get
            Return ResourceManager.GetString("FrameworkDotNetColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property GenerateTableCreationScript As String
        Get
            Return ResourceManager.GetString("GenerateTableCreationScript", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Hello As String
        Get
            Return ResourceManager.GetString("Hello", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HelpAboutCronoFunctions As String
        Get
            Return ResourceManager.GetString("HelpAboutCronoFunctions", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Home As String
        Get
            Return ResourceManager.GetString("Home", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property HostColon As String
        Get
            Return ResourceManager.GetString("HostColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property IfIHaveALicenceKey As String
        Get
            Return ResourceManager.GetString("IfIHaveALicenceKey", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ImportationJobBulkBeteenParentheses As String
        Get
            Return ResourceManager.GetString("ImportationJobBulkBeteenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ImportQuery As String
        Get
            Return ResourceManager.GetString("ImportQuery", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property InsertCodeSnippet As String
        Get
            Return ResourceManager.GetString("InsertCodeSnippet", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Invert As String
        Get
            Return ResourceManager.GetString("Invert", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property License As String
        Get
            Return ResourceManager.GetString("License", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property LocalDBCrono As String
        Get
            Return ResourceManager.GetString("LocalDBCrono", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Mail As String
        Get
            Return ResourceManager.GetString("Mail", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ManageSources As String
        Get
            Return ResourceManager.GetString("ManageSources", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property MaximumNumberOfAllowedErrors As String
        Get
            Return ResourceManager.GetString("MaximumNumberOfAllowedErrors", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property NewExportJob As String
        Get
            Return ResourceManager.GetString("NewExportJob", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property NewImportationJobBulkBetweenParentheses As String
        Get
            Return ResourceManager.GetString("NewImportationJobBulkBetweenParentheses", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property NewMarkdownMail As String
        Get
            Return ResourceManager.GetString("NewMarkdownMail", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property NoStrategiesFilesHaveBeenConfiguredInThisProject As String
        Get
            Return ResourceManager.GetString("NoStrategiesFilesHaveBeenConfiguredInThisProject", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property OperatingSystemColon As String
        Get
            Return ResourceManager.GetString("OperatingSystemColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property [Or] As String
        Get
            Return ResourceManager.GetString("Or", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property OrNot As String
        Get
            Return ResourceManager.GetString("OrNot", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ParameterParenthesesLineParameter As String
        Get
            Return ResourceManager.GetString("ParameterParenthesesLineParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property QueryOfCatalogParameterBetweenBrakets As String
        Get
            Return ResourceManager.GetString("QueryOfCatalogParameterBetweenBrakets", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property RefreshStatus As String
        Get
            Return ResourceManager.GetString("RefreshStatus", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SelectFilter As String
        Get
            Return ResourceManager.GetString("SelectFilter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ServerName As String
        Get
            Return ResourceManager.GetString("ServerName", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SetAsKeyField As String
        Get
            Return ResourceManager.GetString("SetAsKeyField", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SetProxy As String
        Get
            Return ResourceManager.GetString("SetProxy", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowDataModel As String
        Get
            Return ResourceManager.GetString("ShowDataModel", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowExecutingAction As String
        Get
            Return ResourceManager.GetString("ShowExecutingAction", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowGanttDiagram As String
        Get
            Return ResourceManager.GetString("ShowGanttDiagram", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowHtml As String
        Get
            Return ResourceManager.GetString("ShowHtml", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowLoadsHistory As String
        Get
            Return ResourceManager.GetString("ShowLoadsHistory", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowResult As String
        Get
            Return ResourceManager.GetString("ShowResult", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowSourceValues As String
        Get
            Return ResourceManager.GetString("ShowSourceValues", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowSourceValuesParenthesesOnlyParameterRows As String
        Get
            Return ResourceManager.GetString("ShowSourceValuesParenthesesOnlyParameterRows", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowStatistics As String
        Get
            Return ResourceManager.GetString("ShowStatistics", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ShowValuesParenthesesOnlyThousandRows As String
        Get
            Return ResourceManager.GetString("ShowValuesParenthesesOnlyThousandRows", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SourceTableDefaultDatabaseConnection As String
        Get
            Return ResourceManager.GetString("SourceTableDefaultDatabaseConnection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SpecifyAddressOfSydadexSrv As String
        Get
            Return ResourceManager.GetString("SpecifyAddressOfSydadexSrv", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SpecifyBackupDirectory As String
        Get
            Return ResourceManager.GetString("SpecifyBackupDirectory", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SQL As String
        Get
            Return ResourceManager.GetString("SQL", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StagingAreaDatabaseConnection As String
        Get
            Return ResourceManager.GetString("StagingAreaDatabaseConnection", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StandarExtraction As String
        Get
            Return ResourceManager.GetString("StandarExtraction", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property StrategiesFile As String
        Get
            Return ResourceManager.GetString("StrategiesFile", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SydadexAnalysisServer As String
        Get
            Return ResourceManager.GetString("SydadexAnalysisServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SydadexApiServer As String
        Get
            Return ResourceManager.GetString("SydadexApiServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SydadexServerConnectionHasBeenEstablished As String
        Get
            Return ResourceManager.GetString("SydadexServerConnectionHasBeenEstablished", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SydadexWebServer As String
        Get
            Return ResourceManager.GetString("SydadexWebServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property SydadexXmlSiteParenthesesDiscontinued As String
        Get
            Return ResourceManager.GetString("SydadexXmlSiteParenthesesDiscontinued", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TestingSmtpServer As String
        Get
            Return ResourceManager.GetString("TestingSmtpServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TestServer As String
        Get
            Return ResourceManager.GetString("TestServer", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheParentTypeIsParameterWithCronoSqlColonParameter As String
        Get
            Return ResourceManager.GetString("TheParentTypeIsParameterWithCronoSqlColonParameter", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheStrategiesFileDoesNotExist As String
        Get
            Return ResourceManager.GetString("TheStrategiesFileDoesNotExist", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheTableNameMustBeSpecified As String
        Get
            Return ResourceManager.GetString("TheTableNameMustBeSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property TheTargetTableNameMustBeSpecified As String
        Get
            Return ResourceManager.GetString("TheTargetTableNameMustBeSpecified", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property ThisIsASampleTextYouCanAddTablesToTheMailContentUsingTheButtonTablesBetweenQuotes As String
        Get
            Return ResourceManager.GetString("ThisIsASampleTextYouCanAddTablesToTheMailContentUsingTheButtonTablesBetweenQuotes", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Tools As String
        Get
            Return ResourceManager.GetString("Tools", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property UserPassword As String
        Get
            Return ResourceManager.GetString("UserPassword", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property Validate As String
        Get
            Return ResourceManager.GetString("Validate", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property VerifyLocalDB As String
        Get
            Return ResourceManager.GetString("VerifyLocalDB", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property VerifyYourInstallation As String
        Get
            Return ResourceManager.GetString("VerifyYourInstallation", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property YouCanAlsoUpdateCronoAtAnyTimeByRunningThisApplicationFromTheCommandLineCmdColon As String
        Get
            Return ResourceManager.GetString("YouCanAlsoUpdateCronoAtAnyTimeByRunningThisApplicationFromTheCommandLineCmdColon", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property YouNeedLinceseNumberToUseCronoSolutionCanGetOneFromDemoCrono As String
        Get
            Return ResourceManager.GetString("YouNeedLinceseNumberToUseCronoSolutionCanGetOneFromDemoCrono", resourceCulture)
        End Get
    End Property

    Public Shared ReadOnly Property YourName As String
        Get
            Return ResourceManager.GetString("YourName", resourceCulture)
        End Get
    End Property

End Class
End Namespace
