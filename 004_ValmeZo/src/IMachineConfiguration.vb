''' <summary>
''' Pairs a flag for using machine-level configuration with the directory that holds that
''' configuration.
''' </summary>
Public Interface IMachineConfiguration
    Property UseMachineConfiguration As Boolean
    Property ConfigurationDirectory As IO.DirectoryInfo
End Interface
