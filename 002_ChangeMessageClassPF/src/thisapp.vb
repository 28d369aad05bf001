''' <summary>
''' Caches the executing assembly's file name, folder and file version in shared fields at type
''' initialization and exposes them through read-only properties.
''' </summary>
Public Class ThisApp
    Private Shared mExeName As String = Dir(Reflection.Assembly.GetExecutingAssembly.Location)
    Private Shared mPath As String = Reflection.Assembly.GetExecutingAssembly.Location
    ''' <summary>
    ''' The folder is the full path minus the file name, so C:\x\a.dll gives C:\x\ with its trailing
    ''' backslash.
    ''' </summary>
    Private Shared mAppPath As String = System.IO.Path.GetFullPath(Left(mPath, Len(mPath) - Len(mExeName)))
    Private Shared mExeVersion As String = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileVersion


    Public Shared ReadOnly Property AppPath() As String
        Get
            Return mAppPath
        End Get
    End Property

    Public Shared ReadOnly Property ExeName() As String
        Get
            Return mExeName
        End Get
    End Property

    Public Shared ReadOnly Property ExeVersion() As String
        Get
            Return mExeVersion
        End Get
    End Property


End Class
