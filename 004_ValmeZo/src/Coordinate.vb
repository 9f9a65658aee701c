' Builds a map coordinate from a DataRow, always copying Name and leaving Latitude, Longitude and
' MapId unset when their columns hold DBNull.
Imports System.Data

Public Class Coordinate
    Public Property Name As String

    Public Property Latitude As Double?

    Public Property Longitude As Double?

    Public Property MapId As String

    Public Sub New(row As DataRow)
        ' A DBNull name becomes an empty string through ToString, not Nothing.
        Me.Name = row("Name").ToString
        If Not row.IsNull("Latitude") Then
            Me.Latitude = CDbl(row("Latitude"))
        End If
        If Not row.IsNull("Longitude") Then
            Me.Longitude = CDbl(row("Longitude"))
        End If
        If Not row.IsNull("MapId") Then
            Me.MapId = CStr(row("MapId"))
        End If
    End Sub
End Class
