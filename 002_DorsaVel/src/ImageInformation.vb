' Pairs an image with an optional tooltip text for binding; the one-argument constructor leaves
' ToolTip as Nothing.
Imports System.Windows.Media
Imports ValmeZo
Imports Crono.Sql

Public Class ImageInformation

    Public Property ImageSource As ImageSource
    Public Property ToolTip As String

    Public Sub New(imgSource As ImageSource)
        Me.ImageSource = imgSource
    End Sub

    Public Sub New(imgSource As ImageSource, toolTip As String)
        Me.New(imgSource)
        Me.ToolTip = toolTip
    End Sub

End Class
