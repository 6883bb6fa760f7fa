' Asks the Windows shell, through SHGetFileInfo in shell32, for a path's display name or its icon
' handle. Each method builds a fresh SHFILEINFO with its character arrays allocated, measures it,
' makes one call with a single flag set, and reads back one field of the filled structure.
Imports System.Runtime.InteropServices
Public Class ExtractIcon
    Private Const SHGFI_DISPLAYNAME As Int32 = &H200
    Private Const SHGFI_LARGEICON As Int32 = &H0   ' large icon 
    Private Const SHGFI_SMALLICON As Int32 = &H1   ' small icon
    Private Const SHGFI_OPENICON As Int32 = &H2    ' open icon
    Private Const SHGFI_ICON As Int32 = &H100      ' get icon 

    Structure SHFILEINFO
        Public hIcon As IntPtr ' : icon
        Public iIcon As Int32 ' : icoIndex 
        Public dwAttributes As Int32 'SFGAO_ flags 
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=260)> Public szDisplayName() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=80)> Public szTypeName() As Char
    End Structure

    Declare Function SHGetFileInfo Lib "shell32.dll" Alias "SHGetFileInfo" (ByVal sFile As String, ByVal dwAttribs As Int32, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Int32, ByVal uFlags As Int32) As Int32

    Function displayname(ByVal strpath As String) As String
        Dim strname As String
        Dim structfi As SHFILEINFO, SizeFI As Int32
        ' The two ByValArray fields must be allocated at exactly their SizeConst lengths (260 and
        ' 80) before Marshal.SizeOf and the call, so the measured size and marshalled layout match
        ' the buffer the shell fills.
        ReDim structfi.szDisplayName(259)
        ReDim structfi.szTypeName(79)
        SizeFI = Marshal.SizeOf(structfi)
        SHGetFileInfo(strpath, 0, structfi, SizeFI, SHGFI_DISPLAYNAME)
        strname = New String(structfi.szDisplayName)
        ' The name sits in a fixed 260-char buffer padded with null characters, so trimming Chr(0)
        ' leaves only the text.
        displayname = strname.Trim(Chr(0))
    End Function

    Public Function GetIcon(ByVal strPath As String, ByVal bSmall As Boolean) As IntPtr
        Dim uFlags As Int32, SizeFi As Int32, structfi As SHFILEINFO

        ReDim structfi.szDisplayName(259)
        ReDim structfi.szTypeName(79)
        SizeFi = System.Runtime.InteropServices.Marshal.SizeOf(structfi)

        ' A small icon adds the SHGFI_SMALLICON bit, so &H100 Or &H1 gives &H101; otherwise the
        ' large icon is returned, since SHGFI_LARGEICON is zero.
        If bSmall Then
            uFlags = SHGFI_ICON Or SHGFI_SMALLICON
        Else
            uFlags = SHGFI_ICON
        End If
        SHGetFileInfo(strPath, 0, structfi, SizeFi, uFlags)
        Return structfi.hIcon
    End Function
End Class
