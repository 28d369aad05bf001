Option Explicit On

Imports System.Runtime.InteropServices


Module basIniFile

    ''' <summary>
    ''' The Profile routines take the file name as a parameter that hides this field; they never
    ''' read it.
    ''' </summary>
    Public sIniFile As String

    'KERNEL API Functions
    Private Declare Function GetPrivateProfileString _
        Lib "kernel32" Alias "GetPrivateProfileStringA" _
        (ByVal lpSectionName As String, ByVal lpKeyName As String, _
        ByVal lpDefault As String, ByVal lpReturnedString As String, _
        ByVal nBuffSize As Integer, ByVal lpFileName As String) _
        As Integer

    ''' <summary>
    ''' Both calls use the ANSI entry points, so text passes through the system code page and
    ''' characters outside it are not kept.
    ''' </summary>
    Private Declare Function WritePrivateProfileString _
        Lib "kernel32" Alias "WritePrivateProfileStringA" _
        (ByVal lpSectionName As String, ByVal lpKeyName As String, _
        ByVal lpString As String, ByVal lpFileName As String) _
        As Integer

    ''' <summary>
    ''' The same entry point for the calls that pass a null key or value, which Mono can't pass
    ''' through the Declare above, whose strings come back by reference.
    ''' </summary>
    Private Declare Function WritePrivateProfileNullString _
        Lib "kernel32" Alias "WritePrivateProfileStringA" _
        (<MarshalAs(UnmanagedType.LPStr)> ByVal lpSectionName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, _
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) _
        As Integer

    'load the value for the specified key in the specified section.  The value is the default value if the key
    'is not found
    'INPUT: sSection:  Section to get the Value for. Case Insensitive.
    '       sKeyName:   Key to get the value for. Case Insensitive.
    '       sDefValue:  Default value to be returned if the key is not found.
    '       sIniFile:   The name of the INI file.
    Public Function ProfileGetItem(ByVal sSection As String, _
                                   ByVal sKeyName As String, _
                                   ByVal sDefValue As String, _
                                   ByVal sIniFile As String) As String
        Dim sHolder As String
        Dim lRetLen As Integer
        Dim lLength As Integer

        ' Values longer than this buffer come back cut to 2047 characters, because the API keeps
        ' one slot for the terminating null.
        sHolder = Space$(2048)
        lLength = Len(sHolder)
        lRetLen = GetPrivateProfileString(sSection, _
                                          sKeyName, _
                                          sDefValue, _
                                          sHolder, _
                                          lLength, _
                                          sIniFile)
        ' The return is the count of characters copied, not counting the null. A missing key
        ' yields sDefValue, and an empty value with an empty default yields "".
        If lRetLen > 0 Then
            ProfileGetItem = Left$(sHolder, lRetLen)
        Else
            ProfileGetItem = ""
        End If
    End Function


    'save the specified value for the specified key in the specified section
    'INPUT: sSection:   Section to save the Value for. Case Insensitive.
    '       sKeyName:   Key to save the value for. Case Insensitive.
    '       vValue:     Value to be saved.
    '       sIniFile:   The name of the INI file.
    Public Sub ProfileSaveItem(ByVal sSection As String, _
                               ByVal sKeyName As String, _
                               ByVal sValue As String, _
                               ByVal sIniFile As String)
        Dim rtn As Integer
        ' The result is not checked, so a failed write goes unnoticed.
        rtn = WritePrivateProfileString(sSection, _
                                        sKeyName, _
                                        sValue, _
                                        sIniFile)
    End Sub

    'Deletes an item from the ini file
    'INPUT: sSection: Section to delete.
    '       sKeyName: Key to delete.
    '       sIniFile: The name of the INI file.
    Public Sub ProfileDeleteItem(ByVal sSection As String, _
                                 ByVal sKeyName As String, _
                                 ByVal sIniFile As String)
        Dim lRet As Integer

        ' A null value makes the API delete the key.
        lRet = WritePrivateProfileNullString(sSection, _
                                             sKeyName, _
                                             vbNullString, _
                                             sIniFile)
    End Sub

    'Deletes an entire section from the ini file
    Public Sub ProfileDeleteSection(ByVal sSection As String, ByVal sIniFile As String)
        Dim lRet As Integer

        ' A null key name makes the API delete the whole section with all its keys.
        lRet = WritePrivateProfileNullString(sSection, _
                                         vbNullString, _
                                         vbNullString, _
                                         sIniFile)
    End Sub

End Module
