' Declares a pair of directories: a working Directory and a Target.
Imports System.IO

Imports Sydadex.Sql
Imports ValmeZo

Public Interface INpmBuildAction

    Property Directory As DirectoryInfo
    Property Target As DirectoryInfo

End Interface
