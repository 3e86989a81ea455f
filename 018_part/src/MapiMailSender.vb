' Declares the Simple MAPI MAPISendMail entry point from MAPI32.DLL and keeps per-instance state
' for a send: a fixed array of file-type patterns, a recipient list, and a list and count of
' checked items.
Imports System.Runtime.InteropServices

Public NotInheritable Class MapiMailSender

    Private ReadOnly sfilter() As String = New String() {
        "*.PNG", "*.JPEG", "*.JPG", "*.BMP", "*.DIB", "*.TIFF", "*.TIF", "*.WMF", "*.EMF", "*.GIF", "*.ICO",
        ".abw",
        ".azw",
        ".bin",
        ".bmp",
        ".bz",
        ".bz2",
        ".cda",
        ".csh",
        ".css",
        ".csv",
        ".doc",
        ".docx",
        ".eot",
        ".epub",
        ".gif",
        ".htm"}

    ''' <summary>
    ''' The message structure is passed by value, and the session and window handles are plain
    ''' pointers.
    ''' </summary>
    <DllImport("MAPI32.DLL")> Private Shared Function MAPISendMail(ByVal sess As IntPtr, ByVal hwnd As IntPtr, ByVal message As MapiMessage,
    ByVal flg As Integer, ByVal rsv As Integer) As Integer
    End Function

    Dim Recipients As New List(Of MapiRecipDesc)
    Dim Checkeds As New List(Of String)
    Dim CheckedsCount As Integer

End Class
