' Holds the shared app state: a record pairing a tab index with a path, file-name constants for
' the XML storage, and the two working folders. InitApp must run first; it creates the lnk and ini
' folders under the startup folder when absent and stores their paths, which xmlPath and lnkPath
' return. RunOnStartup adds or removes the current user's Run registry value named after the
' product.
Option Strict On
Friend Module Common

    Public Structure IconDetails
        Private mTabIndex As Integer
        Private mPath As String
        Public Property TabIndex() As Int32
            Get
                Return mTabIndex
            End Get
            Set(ByVal Value As Int32)
                mTabIndex = Value
            End Set
        End Property

        Public Property Path() As String
            Get
                Return mPath
            End Get
            Set(ByVal Value As String)
                mPath = Value
            End Set
        End Property
    End Structure

    Public Const XMLEXTENSION As String = ".xml"
    Public Const BACKSLASH As Char = "\"c
    Public Const TABHEADER As String = "tab.xml"
    Public Const TABDETAILS As String = "details.xml"
    Private mstrXmlPath As String
    Private mstrLnkPath As String

    Public Sub InitApp()
        Dim strLnkPath As String, strXmlPath As String
        strLnkPath = Application.StartupPath & BACKSLASH & "lnk"
        ' Dir returns an empty string when no such directory exists, so the folder is created only
        ' when it is missing and an existing one is reused.
        If Dir(strLnkPath, FileAttribute.Directory) = "" Then
            MkDir(strLnkPath)
        End If
        mstrLnkPath = strLnkPath

        strXmlPath = Application.StartupPath & BACKSLASH & "ini"
        If Dir(strXmlPath, FileAttribute.Directory) = "" Then
            MkDir(strXmlPath)
        End If

        mstrXmlPath = strXmlPath
    End Sub

    Public ReadOnly Property xmlPath() As String
        Get
            Return mstrXmlPath
        End Get
    End Property

    Public ReadOnly Property lnkPath() As String
        Get
            Return mstrLnkPath
        End Get
    End Property

    Public Sub RunOnStartup(ByVal blnSet As Boolean)
        Const strKeyName As String = "Software\Microsoft\Windows\CurrentVersion\Run"
        Dim ky As Microsoft.Win32.RegistryKey
        Dim strAppname As String, strExe As String
        Dim arrValues() As String
        Dim i As Integer
        Dim blnFound As Boolean

        ' Open the key in read write mode.
        ky = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strKeyName, True)

        ' Get the name of this application
        strAppname = Application.ProductName
        strExe = Application.ExecutablePath

        ' Get all the values associate with this key
        If ky IsNot Nothing Then
            arrValues = ky.GetValueNames
            ' Names are compared exactly against the product name. Any existing entry is deleted
            ' first and written back only when blnSet is True, so False just removes it and True
            ' rewrites it with the current executable path.
            For i = 0 To UBound(arrValues)
                If arrValues(i) = strAppname Then
                    blnFound = True
                    Exit For
                End If
            Next
            ' Delete the value from the registry if exists
            If blnFound = True Then
                ky.DeleteValue(strAppname)
            End If
            If blnSet = True Then
                ky.SetValue(strAppname, strExe)
            End If
            ky.Close()
        End If
    End Sub

End Module
