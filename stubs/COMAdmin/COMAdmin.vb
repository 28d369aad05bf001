' Stand-in for the COM+ catalog (COMAdmin), with the members that basComPlus calls. The catalog is
' kept in a file, so that it outlives the program as COM+ does: the file that COMADMIN_CATALOG
' names, else COMAdmin.catalog in the running program's folder. A line for each object: its
' collection ("Applications", or "Components", tab, the application's ID), then each property's
' name and value, all separated by tabs. A collection reads its objects when it is made and by
' Populate, and writes them back by SaveChanges.
Imports System.IO
Imports System.Reflection

Public Class COMAdminCatalogObject
    Private ReadOnly mValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(ByVal name As String)
        Value("Name") = name
        Value("ID") = Guid.NewGuid().ToString("B")
        Value("ConstructionEnabled") = False
        Value("ConstructorString") = ""
    End Sub

    ''' <summary>An object from the names and values of its line.</summary>
    Friend Sub New(ByVal fields() As String)
        For i As Integer = 0 To fields.Length - 2 Step 2
            mValues(fields(i)) = fields(i + 1)
        Next
    End Sub

    ''' <summary>The name of an application's collection of components, as its lines begin.</summary>
    Friend Function ComponentsName() As String
        Return "Components" & vbTab & CStr(Value("ID"))
    End Function

    Friend Function Fields() As String
        Return String.Join(vbTab, mValues.Select(Function(v) v.Key & vbTab & CStr(v.Value)))
    End Function

    Public Property Value(ByVal propertyName As String) As Object
        Get
            Return If(mValues.ContainsKey(propertyName), mValues(propertyName), Nothing)
        End Get
        Set(ByVal v As Object)
            mValues(propertyName) = v
        End Set
    End Property

    Public ReadOnly Property Name() As Object
        Get
            Return Value("Name")
        End Get
    End Property
End Class

Public Class COMAdminCatalogCollection
    Implements IEnumerable

    ''' <summary>What each line of this collection begins with.</summary>
    Private ReadOnly mPrefix As String
    Private mItems As List(Of COMAdminCatalogObject)

    Friend Sub New(ByVal collectionName As String)
        mPrefix = collectionName & vbTab
        Populate()
    End Sub

    Private Shared Function CatalogFile() As String
        Dim file As String = Environment.GetEnvironmentVariable("COMADMIN_CATALOG")
        Return If(String.IsNullOrEmpty(file), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "COMAdmin.catalog"), file)
    End Function

    Private Shared Function ReadCatalog() As String()
        Return If(File.Exists(CatalogFile()), File.ReadAllLines(CatalogFile()), New String() {})
    End Function

    ''' <summary>"Components" of the application whose ID is the key.</summary>
    Public Function GetCollection(ByVal collectionName As String, ByVal objectKey As Object) As Object
        Dim app As COMAdminCatalogObject = mItems.Find(Function(a) String.Compare(CStr(a.Value("ID")), CStr(objectKey), True) = 0)
        If app Is Nothing OrElse collectionName <> "Components" Then Throw New ArgumentException("No collection " & collectionName & " for " & CStr(objectKey))
        Return New COMAdminCatalogCollection(app.ComponentsName())
    End Function

    Public Sub Populate()
        mItems = ReadCatalog().Where(Function(l) l.StartsWith(mPrefix)).Select(Function(l) New COMAdminCatalogObject(l.Substring(mPrefix.Length).Split(CChar(vbTab)))).ToList()
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public ReadOnly Property Item(ByVal lIndex As Integer) As Object
        Get
            Return mItems(lIndex)
        End Get
    End Property

    Public Function Add() As Object
        Dim item As New COMAdminCatalogObject("")
        mItems.Add(item)
        Return item
    End Function

    Public Sub Remove(ByVal lIndex As Integer)
        mItems.RemoveAt(lIndex)
    End Sub

    ''' <summary>
    ''' Writes this collection's objects in place of those in the file; the components of an
    ''' application that is gone go with it. Returns how many objects the collection holds.
    ''' </summary>
    Public Function SaveChanges() As Integer
        Dim others As IEnumerable(Of String) = ReadCatalog().Where(Function(l) Not l.StartsWith(mPrefix))
        If mPrefix = "Applications" & vbTab Then others = others.Where(Function(l) mItems.Exists(Function(a) l.StartsWith(a.ComponentsName() & vbTab)))
        File.WriteAllLines(CatalogFile(), others.Concat(mItems.Select(Function(o) mPrefix & o.Fields())))
        Return mItems.Count
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mItems.GetEnumerator()
    End Function
End Class

Public Class COMAdminCatalog
    Public Function GetCollection(ByVal collectionName As String) As Object
        If collectionName <> "Applications" Then Throw New ArgumentException("No collection " & collectionName)
        Return New COMAdminCatalogCollection(collectionName)
    End Function

    Private Function FindApplication(ByVal name As String) As COMAdminCatalogObject
        Dim app As COMAdminCatalogObject = New COMAdminCatalogCollection("Applications").Cast(Of COMAdminCatalogObject).FirstOrDefault(Function(a) String.Compare(CStr(a.Name), name, True) = 0)
        If app Is Nothing Then Throw New ArgumentException("The application " & name & " is not in the catalog.")
        Return app
    End Function

    ''' <summary>
    ''' Registers a component for each COM class of the DLL, named by the class's full name, and
    ''' saves them at once; a bare file name is looked for in the program's folder.
    ''' </summary>
    Public Sub InstallComponent(ByVal bstrApplIdOrName As String, ByVal bstrDLL As String, ByVal bstrTLB As String, ByVal bstrPSDLL As String)
        Dim app As COMAdminCatalogObject = FindApplication(bstrApplIdOrName)
        Dim dll As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, bstrDLL)
        If Not File.Exists(dll) Then Throw New FileNotFoundException("The file " & bstrDLL & " was not found.", dll)
        Dim components As New COMAdminCatalogCollection(app.ComponentsName())
        For Each t As Type In Assembly.LoadFrom(dll).GetTypes()
            If t.IsDefined(GetType(ComClassAttribute), False) Then CType(components.Add(), COMAdminCatalogObject).Value("Name") = t.FullName
        Next
        components.SaveChanges()
    End Sub

    Public Sub RefreshComponents()
    End Sub

    Public Sub CreateServiceForApplication(ByVal bstrApplicationIDOrName As String, ByVal bstrServiceName As String, ByVal bstrStartType As String, ByVal bstrErrorControl As String, ByVal bstrDependencies As String, ByVal bstrRunAs As String, ByVal bstrPassword As String, ByVal bDesktopOk As Boolean)
        FindApplication(bstrApplicationIDOrName)
    End Sub

    Public Sub ShutdownApplication(ByVal bstrApplIdOrName As String)
        FindApplication(bstrApplIdOrName)
    End Sub

    Public Sub StartApplication(ByVal bstrApplIdOrName As String)
        FindApplication(bstrApplIdOrName)
    End Sub
End Class

Public Class COMAdminCatalogClass
    Inherits COMAdminCatalog
End Class
