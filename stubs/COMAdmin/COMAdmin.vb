' Stand-in for the COM+ catalog (COMAdmin), with the members that basComPlus calls. The catalog
' lives in the process, shared by every COMAdminCatalogClass, and starts empty: its applications,
' each with the components that InstallComponent registered from a DLL's COM classes.
Imports System.IO
Imports System.Reflection

Public Class COMAdminCatalogObject
    Private ReadOnly mValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>An application's components.</summary>
    Friend ReadOnly Components As New List(Of COMAdminCatalogObject)

    Friend Sub New(ByVal name As String)
        Value("Name") = name
        Value("ID") = Guid.NewGuid().ToString("B")
        Value("ConstructionEnabled") = False
        Value("ConstructorString") = ""
    End Sub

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

    Private ReadOnly mItems As List(Of COMAdminCatalogObject)

    Friend Sub New(ByVal items As List(Of COMAdminCatalogObject))
        mItems = items
    End Sub

    ''' <summary>"Components" of the application whose ID is the key.</summary>
    Public Function GetCollection(ByVal collectionName As String, ByVal objectKey As Object) As Object
        Dim app As COMAdminCatalogObject = mItems.Find(Function(a) String.Compare(CStr(a.Value("ID")), CStr(objectKey), True) = 0)
        If app Is Nothing OrElse collectionName <> "Components" Then Throw New ArgumentException("No collection " & collectionName & " for " & CStr(objectKey))
        Return New COMAdminCatalogCollection(app.Components)
    End Function

    ''' <summary>The collection shows the catalog itself, so there is nothing to read again.</summary>
    Public Sub Populate()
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

    ''' <summary>Changes are in the catalog already; returns how many objects it holds here.</summary>
    Public Function SaveChanges() As Integer
        Return mItems.Count
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mItems.GetEnumerator()
    End Function
End Class

Public Class COMAdminCatalog
    Private Shared ReadOnly Applications As New List(Of COMAdminCatalogObject)

    Public Function GetCollection(ByVal collectionName As String) As Object
        If collectionName <> "Applications" Then Throw New ArgumentException("No collection " & collectionName)
        Return New COMAdminCatalogCollection(Applications)
    End Function

    Private Function FindApplication(ByVal name As String) As COMAdminCatalogObject
        Dim app As COMAdminCatalogObject = Applications.Find(Function(a) String.Compare(CStr(a.Name), name, True) = 0)
        If app Is Nothing Then Throw New ArgumentException("The application " & name & " is not in the catalog.")
        Return app
    End Function

    ''' <summary>
    ''' Registers a component for each COM class of the DLL, named by the class's full name; a bare
    ''' file name is looked for in the program's folder.
    ''' </summary>
    Public Sub InstallComponent(ByVal bstrApplIdOrName As String, ByVal bstrDLL As String, ByVal bstrTLB As String, ByVal bstrPSDLL As String)
        Dim app As COMAdminCatalogObject = FindApplication(bstrApplIdOrName)
        Dim dll As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, bstrDLL)
        If Not File.Exists(dll) Then Throw New FileNotFoundException("The file " & bstrDLL & " was not found.", dll)
        For Each t As Type In Assembly.LoadFrom(dll).GetTypes()
            If t.IsDefined(GetType(ComClassAttribute), False) Then app.Components.Add(New COMAdminCatalogObject(t.FullName))
        Next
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
