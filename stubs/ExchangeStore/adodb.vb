' Stand-in for ADO's ExOLEDB provider on an Exchange store (Interop.adodb), with the members that
' the setup program and the event sink call. The store is the folder that the environment variable
' EXCHANGE_STORE names: each public folder a directory, each item a file of its properties, one a
' line as name, tab, value. The URL <scheme>://<host>/public/<path> names <EXCHANGE_STORE>/<path>,
' with / or \ between the parts, whatever the scheme and host.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Interop.adodb

    Public Enum ConnectModeEnum
        adModeUnknown = 0
        adModeRead = 1
        adModeReadWrite = 3
    End Enum

    Public Enum RecordCreateOptionsEnum
        adFailIfNotExists = -1
        adCreateOverwrite = 67108864
    End Enum

    Public Enum RecordOpenOptionsEnum
        adOpenRecordUnspecified = -1
        adDelayFetchFields = 32768
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Friend Module Store
        ''' <summary>The provider's "object not found" error.</summary>
        Public Const NotFound As Integer = -2147217895

        Public Function NotFoundError(ByVal url As String) As COMException
            Return New COMException("The object " & url & " was not found.", NotFound)
        End Function

        ''' <summary>The URL with / between its parts. An empty part names no folder.</summary>
        Public Function Canonical(ByVal url As String) As String
            Dim s As String = url.Replace("\"c, "/"c)
            Dim i As Integer = s.IndexOf("://")
            Dim parts() As String = s.Substring(i + 3).Split("/"c)
            If i < 1 OrElse parts.Length < 2 OrElse String.Compare(parts(1), "public", True) <> 0 Then
                Throw New COMException("Not a public folder URL: " & url, NotFound)
            End If
            If Array.IndexOf(parts, "", 1) > 0 Then Throw NotFoundError(url)
            Return s.Substring(0, i + 3) & String.Join("/", parts)
        End Function

        ''' <summary>The file or directory of the store that the URL names.</summary>
        Public Function PathOf(ByVal url As String) As String
            Dim root As String = Environment.GetEnvironmentVariable("EXCHANGE_STORE")
            If String.IsNullOrEmpty(root) Then Throw New COMException("EXCHANGE_STORE is not set.", NotFound)
            Dim parts() As String = Canonical(url).Split("/"c)
            Return Path.Combine(root, String.Join("/", parts, 4, parts.Length - 4))
        End Function
    End Module

    Public Class Connection
        Public Provider As String
        Public ConnectionString As String
        Private mState As Integer

        Public ReadOnly Property State() As Integer
            Get
                Return mState
            End Get
        End Property

        ''' <summary>Opens the folder that the URL names; an empty URL opens ConnectionString.</summary>
        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            If Not Directory.Exists(PathOf(Me.ConnectionString)) Then Throw NotFoundError(Me.ConnectionString)
            mState = ObjectStateEnum.adStateOpen
        End Sub

        Public Sub Close()
            mState = ObjectStateEnum.adStateClosed
        End Sub

        ''' <summary>Each Fields.Update is saved at once, so a transaction has nothing to hold or undo.</summary>
        Public Function BeginTrans() As Integer
            Return 1
        End Function

        Public Sub CommitTrans()
        End Sub

        Public Sub RollbackTrans()
        End Sub
    End Class

    Public Class Field
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class Fields
        Private ReadOnly mFile As String
        Private ReadOnly mItems As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal file As String)
            mFile = file
            If Not System.IO.File.Exists(file) Then Exit Sub
            For Each line As String In System.IO.File.ReadAllLines(file)
                Dim tab As Integer = line.IndexOf(vbTab)
                If tab > 0 Then Item(line.Substring(0, tab)).Value = line.Substring(tab + 1)
            Next
        End Sub

        ''' <summary>The named property; one not yet set has the value Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal Index As String) As Field
            Get
                If Not mItems.ContainsKey(Index) Then mItems(Index) = New Field With {.Name = Index}
                Return mItems(Index)
            End Get
        End Property

        Public Sub Update()
            Dim lines As New List(Of String)
            For Each f As Field In mItems.Values
                If f.Value IsNot Nothing Then lines.Add(f.Name & vbTab & f.Value.ToString())
            Next
            System.IO.File.WriteAllLines(mFile, lines)
        End Sub
    End Class

    Public Class Record
        Private mUrl As String
        Private mFields As Fields
        Private mState As ObjectStateEnum

        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal Mode As ConnectModeEnum = ConnectModeEnum.adModeUnknown, Optional ByVal CreateOptions As RecordCreateOptionsEnum = RecordCreateOptionsEnum.adFailIfNotExists, Optional ByVal Options As RecordOpenOptionsEnum = RecordOpenOptionsEnum.adOpenRecordUnspecified, Optional ByVal UserName As String = "", Optional ByVal Password As String = "")
            mUrl = Canonical(CStr(Source))
            Dim file As String = PathOf(mUrl)
            If Not Directory.Exists(Path.GetDirectoryName(file)) Then Throw NotFoundError(mUrl)
            If CreateOptions = RecordCreateOptionsEnum.adCreateOverwrite Then
                System.IO.File.WriteAllText(file, "")
            ElseIf Not System.IO.File.Exists(file) AndAlso Not Directory.Exists(file) Then
                Throw NotFoundError(mUrl)
            End If
            mFields = New Fields(file)
            mState = ObjectStateEnum.adStateOpen
        End Sub

        Public ReadOnly Property Fields() As Fields
            Get
                Return mFields
            End Get
        End Property

        Public ReadOnly Property State() As ObjectStateEnum
            Get
                Return mState
            End Get
        End Property

        Public ReadOnly Property ParentURL() As String
            Get
                Return mUrl.Substring(0, mUrl.LastIndexOf("/"c))
            End Get
        End Property

        Public Sub Close()
            mState = ObjectStateEnum.adStateClosed
        End Sub

        ''' <summary>Deletes the item that Source names, or this record's own.</summary>
        Public Sub DeleteRecord(Optional ByVal Source As String = "", Optional ByVal Async As Boolean = False)
            Dim file As String = PathOf(If(Source = "", mUrl, Source))
            If Not System.IO.File.Exists(file) Then Throw NotFoundError(If(Source = "", mUrl, Source))
            System.IO.File.Delete(file)
            mState = ObjectStateEnum.adStateClosed
        End Sub
    End Class

    ''' <summary>
    ''' Runs a query of the form select ... from scope('shallow traversal of "url"') where
    ''' "DAV:displayname" = 'name' ...: a row when that folder holds an item of that name.
    ''' </summary>
    Public Class Recordset
        Private mEOF As Boolean = True
        Private mState As Integer

        Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Object)
            Dim scope As Match = Regex.Match(Source, "shallow traversal of ""([^""]*)""", RegexOptions.IgnoreCase)
            Dim name As Match = Regex.Match(Source, """DAV:displayname""\s*=\s*'((?:[^']|'')*)'", RegexOptions.IgnoreCase)
            If Not scope.Success Then Throw New COMException("Unsupported query: " & Source)
            Dim folder As String = PathOf(scope.Groups(1).Value)
            If Not Directory.Exists(folder) Then Throw NotFoundError(scope.Groups(1).Value)
            mEOF = Not (name.Success AndAlso System.IO.File.Exists(Path.Combine(folder, name.Groups(1).Value.Replace("''", "'"))))
            mState = ObjectStateEnum.adStateOpen
        End Sub

        Public ReadOnly Property EOF() As Boolean
            Get
                Return mEOF
            End Get
        End Property

        Public ReadOnly Property State() As Integer
            Get
                Return mState
            End Get
        End Property

        Public Sub Close()
            mState = ObjectStateEnum.adStateClosed
        End Sub
    End Class

End Namespace
