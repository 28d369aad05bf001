''' <summary>
''' Wraps the kernel32 ANSI private profile functions to read, write and delete INI entries.
''' ProfileGetItem reads one key into a fixed buffer and returns the copied text. The save and
''' delete routines call WritePrivateProfileString, pass null strings to remove a key or a whole
''' section, and ignore its result. Each routine takes the file path as an argument, while sIniFile
''' only holds a path set by callers.
''' </summary>
Module basIniFile
    Private Declare Function GetPrivateProfileString Lib "kernel32" _
    Alias "GetPrivateProfileStringA" ( _
                                      ByVal lpSectionName As String, _
                                      ByVal lpKeyName As String, _
                                      ByVal lpDefault As String, _
                                      ByVal lpReturnedString As String, _
                                      ByVal nBuffSize As Integer, _
                                      ByVal lpFileName As String) _
                                      As Integer

    Private Declare Function WritePrivateProfileString Lib "kernel32" _
    Alias "WritePrivateProfileStringA" ( _
                                        ByVal lpSectionName As String, _
                                        ByVal lpKeyName As String, _
                                        ByVal lpString As String, _
                                        ByVal lpFileName As String) _
                                        As Integer

    Public sIniFile As String

    ''Increase the string length returned to 2048 bytes (2KB)
    Function ProfileGetItem(ByVal sSection As String, _
                    ByVal sKeyName As String, _
                    ByVal sDefValue As String, _
                    ByVal sIniFile As String) As String

        Dim vItem As String
        Dim nSuccess As Long
        Dim nSize As Long


        ' The API copies the value into this 2048-space buffer and returns the number of
        ' characters copied, so longer values come back truncated.
        vItem = Space$(2048)
        nSize = Len(vItem)

        nSuccess = GetPrivateProfileString(sSection, _
                        sKeyName, _
                        sDefValue, _
                        vItem, _
                        nSize, _
                        sIniFile)


        ' A return of 6 for Delete keeps the first 6 characters and drops the space padding; zero,
        ' for a missing key with an empty default or an empty value, gives an empty string.
        If nSuccess > 0 Then
            ProfileGetItem = Left$(vItem, nSuccess)
        Else
            ProfileGetItem = ""
        End If

    End Function

    'Save item into specific section and key

    Sub ProfileSaveItem(ByVal sSection As String, _
                        ByVal sKeyName As String, _
                        ByVal sValue As String, _
                        ByVal sIniFile As String)
        Dim nSuccess As Long
        nSuccess = WritePrivateProfileString(sSection, _
                      sKeyName, _
                      sValue, _
                      sIniFile)


    End Sub

    'Delete a specific key.

    Sub ProfileDeleteItem(ByVal sSection As String, _
                        ByVal sKeyName As String, _
                        ByVal sIniFile As String)
        Dim nSuccess As Long
        ' A null value makes the API remove the key from the section.
        nSuccess = WritePrivateProfileString(sSection, sKeyName, vbNullString, sIniFile)
    End Sub

    'Delete a given section.

    Sub ProfileDeleteSection(ByVal sSection As String, _
                            ByVal sIniFile As String)

        Dim nSuccess As Long

        ' A null key name makes the API remove the whole section.
        nSuccess = WritePrivateProfileString(sSection, _
            vbNullString, vbNullString, sIniFile)
    End Sub
End Module
