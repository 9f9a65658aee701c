' Removes the icon from a WPF window's title bar through Win32 calls on its native handle. It adds
' a modal dialog frame to the extended style, redraws the frame in place, then clears both icon
' slots. The handle is zero until the window has a native window, so call this after that point.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop

Public Module WindowHelper

    Private Const GWL_EXSTYLE As Integer = -20
    Private Const WS_EX_DLGMODALFRAME As Integer = 1
    Private Const SWP_NOSIZE As Integer = 1
    Private Const SWP_NOMOVE As Integer = 2
    Private Const SWP_NOZORDER As Integer = 4
    Private Const SWP_FRAMECHANGED As Integer = 32
    Private Const WM_SETICON As UInt32 = 128

    <DllImport("user32.dll", EntryPoint:="GetWindowLong")>
    Private Function GetWindowLong(hwnd As IntPtr, Index As Integer) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="SetWindowLong")>
    Private Function SetWindowLong(hwnd As IntPtr, Index As Integer, newStyle As Integer) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="SetWindowPos")>
    Private Function SetWindowPos(hwnd As IntPtr, hwndInsertAfter As IntPtr, X As Integer, Y As Integer, Width As Integer, Height As Integer, flags As UInt32) As Boolean
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Private Function SendMessage(hwnd As IntPtr, msg As UInt32, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function


    Public Sub RemoveIcon(window As Window)
        ' Get this window's handle
        Dim hwnd As IntPtr = New WindowInteropHelper(window).Handle
        ' Change the extended window style to not show a window icon
        Dim extendedStyle As Integer = GetWindowLong(hwnd, GWL_EXSTYLE)
        ' OR-ing keeps every existing extended style bit and only adds the modal frame flag.
        SetWindowLong(hwnd, GWL_EXSTYLE, extendedStyle Or WS_EX_DLGMODALFRAME)
        ' Update the window's non-client area to reflect the changes
        SetWindowPos(hwnd, IntPtr.Zero, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE Or SWP_NOZORDER Or SWP_FRAMECHANGED)
        ' A wParam of 1 clears the large icon, and 0 on the next line clears the small one.
        SendMessage(hwnd, WM_SETICON, (New IntPtr(1)), IntPtr.Zero)
        SendMessage(hwnd, WM_SETICON, IntPtr.Zero, IntPtr.Zero)
    End Sub

End Module
