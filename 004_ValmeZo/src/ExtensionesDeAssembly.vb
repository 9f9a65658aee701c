Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeAssembly

#Region " Names "
    ''' <summary>Devuelve el nombre de archivo del la librería o ejecutable.
    ''' (P. ej.: 'DataBases.dll')</summary>
    <Extension()> Public Function AssemblyFileName(assembly As [Assembly]) As String
        Return assembly.FileInfo.Name
    End Function

    ''' <summary>
    ''' Devuelve el nombre del ensamblado, sin extensión y sin ruta.
    ''' Por ejemplo 'SydadexDesk' para el ensamblado 'd:\cronosdk\SydadexDesk.dll'
    ''' </summary>
    <Extension()> Public Function NameWithoutExtension([assembly] As [Assembly]) As String
        Return [assembly].FileInfo.NameWithoutExtension
    End Function
#End Region

#Region " AssemblyAttributes "

    <Extension()> Public Function Company(assembly As Assembly) As String
        Return assembly.CustomAttribute(Of AssemblyCompanyAttribute)?.Company
    End Function

    <Extension()> Public Function Description(assembly As Assembly) As String
        Return assembly.CustomAttribute(Of AssemblyDescriptionAttribute)?.Description
    End Function

    <Extension()> Public Function AssemblyProduct(assembly As Assembly) As String
        Return assembly.CustomAttribute(Of AssemblyProductAttribute)?.Product
    End Function

    ''' <summary>
    ''' Assemblies without a colour attribute always get the same fixed default colour rather than
    ''' Nothing.
    ''' </summary>
    <Extension()> Public Function MainColor(assembly As Assembly) As NamedColor
        Dim colorAttribute = assembly.CustomAttribute(Of AssemblyColorAttribute)
        If colorAttribute Is Nothing Then
            Return New NamedColor("#FFD24726")
        Else
            Return colorAttribute.Color
        End If
    End Function

    <Extension()> Public Function Product(assembly As Assembly) As SydadexProducts
        Dim productAttribute = assembly.CustomAttribute(Of AssemblySydadexProductAttribute)
        ' Or evaluates both sides, so IsSydadexAware is read even when the attribute is missing;
        ' either condition yields None.
        If productAttribute Is Nothing Or Not assembly.IsSydadexAware Then
            Return SydadexProducts.None
        Else
            Return productAttribute.Product
        End If
    End Function
#End Region

    ''' <summary>
    ''' Dynamic assemblies and assemblies with no location on disk report a length of 0 instead of
    ''' throwing.
    ''' </summary>
    <Extension>
    Public Function Length(assembly As Reflection.Assembly) As Long
        If Not assembly.IsDynamic Then
            Dim path = assembly.Location
            If Not path.IsNullOrEmpty Then
                Return path.ToFileInfo.Length
            End If
        End If
        Return 0
    End Function

    <Extension>
    Public Function AssemblyFile(assembly As Assembly) As FileInfo
        ' Returns Nothing for a null assembly or a null location, so callers must check the
        ' result.
        If assembly Is Nothing Then Return Nothing
        Dim location = assembly.Location
        If location Is Nothing Then Return Nothing
        Return location.ToFileInfo()
    End Function

    <Extension>
    Public Function ExecutableFile(assembly As Assembly) As FileInfo
        ' Returns Nothing unless the assembly file exists on disk.
        Dim asmFile = assembly.AssemblyFile()
        If asmFile Is Nothing OrElse Not asmFile.Exists Then Return Nothing
        If asmFile.FileExtension = FileExtensions.exe Then Return asmFile
        ' For a library, looks for an executable with the same base name in the same folder, e.g.
        ' "App.dll" leads to "App.exe".
        Dim executable = asmFile.Directory.Combine(asmFile.NameWithoutExtension, FileExtensions.exe)
        Return If(executable.Exists, executable, Nothing)
    End Function

#Region " Types "
    ''' <summary>Devuelve los tipos que tienen asignado el atributo T</summary>
    <Extension> Public Function TypesWithAttribute(Of T As Attribute)(assembly As Assembly) As IEnumerable(Of Type)
        ' GetTypes runs at once, and it throws ReflectionTypeLoadException if some types fail to
        ' load. Only the filtering is deferred.
        Return assembly.GetTypes.Where(Function(ty) ty.HasAttribute(Of T)())
    End Function

    ''' <summary>
    ''' The types of the product's loaded assemblies (classes and interfaces) that carry the
    ''' attribute, inherited from a base class or not.
    ''' </summary>
    Public Function TypesWithAttribute(attributeType As Type) As IEnumerable(Of Type)
        Return Sydadex.Sql.CurrentDomain.ProductAssemblies.SelectMany(
            Function(a)
                Try
                    Return a.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    Return ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                End Try
            End Function).Where(Function(t) t.IsDefined(attributeType, True)).ToList()
    End Function

    <Extension> Public Function IsZeroVersion(assembly As [Assembly]) As Boolean
        Return assembly.GetName().Version.ToString = "0.0.0.0"
    End Function
#End Region

#Region " API "

    ''' <summary>Devuelve las clases del assembly marcadas con el atributo ApiController.</summary>
    <Extension> Public Function ApiControllers(assembly As [Assembly]) As IEnumerable(Of Type)
        Return assembly.TypesWithAttribute(Of Microsoft.AspNetCore.Mvc.ApiControllerAttribute)()
    End Function


    ''' <summary>
    ''' Devuelve los metodos asignados por 'Route' en 'assembly' y sus clases marcadas con el atributo
    ''' ApiController.
    ''' </summary>
    <Extension> Public Function ApiControllerEndpoints(assembly As [Assembly]) As List(Of MethodInfo)
        ' Controllers with no Route-marked methods add nothing. The list is built at once.
        Return assembly.ApiControllers.SelectMany(Function(c) c.ApiControllerEndpoints).ToList
    End Function

    ''' <summary>
    ''' Devuelve los métodos marcados con el atributo Route.
    ''' </summary>
    <Extension> Public Function ApiControllerEndpoints(controller As Type) As IEnumerable(Of MethodInfo)
        Return controller.GetMethodsWithAttribute(Of Microsoft.AspNetCore.Mvc.RouteAttribute)()
    End Function
#End Region

#Region " Identity and resources "

    <Extension()> Public Function CustomAttribute(Of T As Attribute)(assembly As Assembly) As T
        Return If(assembly Is Nothing, Nothing, assembly.GetCustomAttribute(Of T)())
    End Function

    ''' <summary>
    ''' The simple name of the assembly ("ValmeZo").
    ''' </summary>
    <Extension()> Public Function AssemblyName(assembly As Assembly) As String
        Return assembly?.GetName().Name
    End Function

    ''' <summary>
    ''' The file of the assembly (Nothing for one loaded from memory).
    ''' </summary>
    <Extension()> Public Function FileInfo(assembly As Assembly) As FileInfo
        Return assembly.AssemblyFile()
    End Function

    ''' <summary>
    ''' True for the core library and the assemblies built on it.
    ''' </summary>
    <Extension()> Public Function IsSydadexAware(assembly As Assembly) As Boolean
        If assembly Is Nothing Then Return False
        Dim core = GetType(ExtensionesDeAssembly).Assembly
        Return assembly Is core OrElse assembly.GetReferencedAssemblies().Any(Function(r) String.Equals(r.Name, core.GetName().Name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The UTF-8 text of the embedded resource of that name, or of the one whose name ends with
    ''' "." and that name; Nothing when there is none.
    ''' </summary>
    <Extension()> Public Function GetStringResource(assembly As Assembly, name As String) As String
        Dim resourceName = assembly.GetManifestResourceNames().FirstOrDefault(Function(n) n = name)
        If resourceName Is Nothing Then resourceName = assembly.GetManifestResourceNames().FirstOrDefault(Function(n) n.EndsWith("." & name, StringComparison.OrdinalIgnoreCase))
        If resourceName Is Nothing Then Return Nothing
        Using s = assembly.GetManifestResourceStream(resourceName), reader As New StreamReader(s, Text.Encoding.UTF8)
            Return reader.ReadToEnd()
        End Using
    End Function

#End Region

End Module
