Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Enum AmazonRegions
    ''' <summary>
    ''' Descriptions are the literal region codes, not translated text.
    ''' </summary>
    <NonTranslatableDescription("eu-west-1")>
    EUWest1
    <NonTranslatableDescription("eu-west-2")>
    EUWest2
    <NonTranslatableDescription("eu-west-3")>
    EUWest3
End Enum

Public Enum Architectures
    ''' <summary>
    ''' The x32 and x64 descriptions equal the member names.
    ''' </summary>
    <NonTranslatableDescription("x32")>
    x32
    <NonTranslatableDescription("x64")>
    x64
    <NonTranslatableDescription("AnyCPU")>
    AnyCPU
End Enum

Public Enum ExecutionResultType
    Correct
    Warning
    [Error]
    Cancel
    ''' <summary>
    ''' Nothing was run: the result is known without running (a join guaranteed by a foreign key).
    ''' </summary>
    [Nothing]
End Enum
