' Stand-in for Windows PowerShell 1's hosting API (System.Management.Automation and its Runspaces
' namespace), with the members that the setup program calls. The only snap-in is the Exchange
' management one, whose cmdlets are served by ExchangeShell.vb from the Exchange store stand-in.
Imports System.Collections.ObjectModel

Namespace System.Management.Automation

    Public Class PSSnapInInfo
        Public Name As String
    End Class

    Public Class PSPropertyInfo
        Public Name As String
        Public Value As Object
    End Class

    Public Class PSPropertyCollection
        Private ReadOnly mItems As New Global.System.Collections.Generic.List(Of PSPropertyInfo)

        Friend Sub Add(ByVal name As String, ByVal value As Object)
            mItems.Add(New PSPropertyInfo With {.Name = name, .Value = value})
        End Sub

        ''' <summary>The named property, or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As PSPropertyInfo
            Get
                Return mItems.Find(Function(p) String.Compare(p.Name, name, True) = 0)
            End Get
        End Property
    End Class

    Public Class PSObject
        Public ReadOnly Properties As New PSPropertyCollection

        Public Overrides Function ToString() As String
            Dim name As PSPropertyInfo = Properties("Name")
            Return If(name Is Nothing, MyBase.ToString(), CStr(name.Value))
        End Function
    End Class

    ''' <summary>
    ''' Runs command lines such as "Get-PublicFolder -Recurse" or "Add-X -Name 'O''Neil' -Flag". As in
    ''' PowerShell, the typographic single quotes delimit a literal too.
    ''' </summary>
    Public Class RunspaceInvoke
        Implements IDisposable

        Private Const Quotes As String = "'" & ChrW(&H2018) & ChrW(&H2019) & ChrW(&H201A) & ChrW(&H201B)

        ''' <summary>
        ''' The runspace is ignored here, unlike PowerShell, where the commands run in the runspace
        ''' given; every command goes to ExchangeShell.Run instead.
        ''' </summary>
        Public Sub New(ByVal runspace As Runspaces.Runspace)
        End Sub

        ''' <summary>
        ''' Only one command with named parameters and switches is understood, split at spaces and
        ''' quotes; pipes, variables and expressions that PowerShell parses are not.
        ''' </summary>
        Public Function Invoke(ByVal script As String) As Collection(Of PSObject)
            Dim words As New Global.System.Collections.Generic.List(Of String)
            Dim quoted As New Global.System.Collections.Generic.List(Of Boolean)
            Dim i As Integer = 0
            Do While i < script.Length
                If script(i) = " "c Then
                    i += 1
                ElseIf Quotes.IndexOf(script(i)) >= 0 Then
                    Dim value As New Global.System.Text.StringBuilder
                    i += 1
                    Do While i < script.Length
                        If Quotes.IndexOf(script(i)) >= 0 Then
                            If i + 1 >= script.Length OrElse Quotes.IndexOf(script(i + 1)) < 0 Then Exit Do
                            i += 1
                        End If
                        value.Append(script(i))
                        i += 1
                    Loop
                    words.Add(value.ToString())
                    quoted.Add(True)
                    i += 1
                Else
                    Dim j As Integer = script.IndexOf(" "c, i)
                    If j < 0 Then j = script.Length
                    words.Add(script.Substring(i, j - i))
                    quoted.Add(False)
                    i = j
                End If
            Loop
            Dim command As New Runspaces.Command(words(0))
            Dim k As Integer = 1
            Do While k < words.Count
                If quoted(k) OrElse Not words(k).StartsWith("-") Then Throw New ArgumentException("A positional parameter cannot be found that accepts argument '" & words(k) & "'.")
                If k + 1 < words.Count AndAlso (quoted(k + 1) OrElse Not words(k + 1).StartsWith("-")) Then
                    command.Parameters.Add(New Runspaces.CommandParameter(words(k).Substring(1), words(k + 1)))
                    k += 2
                Else
                    ' A switch such as -Recurse.
                    command.Parameters.Add(New Runspaces.CommandParameter(words(k).Substring(1), True))
                    k += 1
                End If
            Loop
            Return ExchangeShell.Run(command)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Namespace System.Management.Automation.Runspaces

    Public Class PSSnapInException
        Inherits Exception
    End Class

    Public Class RunspaceConfiguration
        Public Shared Function Create() As RunspaceConfiguration
            Return New RunspaceConfiguration
        End Function

        ''' <summary>Only the Exchange management snap-in can be had.</summary>
        Public Function AddPSSnapIn(ByVal name As String, ByRef warning As PSSnapInException) As PSSnapInInfo
            If String.Compare(name, "Microsoft.Exchange.Management.PowerShell.Admin", True) <> 0 Then
                Throw New ArgumentException("The Windows PowerShell snap-in '" & name & "' is not installed on this machine.")
            End If
            warning = Nothing
            Return New PSSnapInInfo With {.Name = name}
        End Function
    End Class

    Public Class RunspaceFactory
        ''' <summary>
        ''' The configuration is ignored, unlike PowerShell, whose runspace loads the
        ''' configuration's snap-ins; the Exchange cmdlets are always at hand here.
        ''' </summary>
        Public Shared Function CreateRunspace(ByVal configuration As RunspaceConfiguration) As Runspace
            Return New Runspace
        End Function
    End Class

    Public Class Runspace
        Public Sub Open()
        End Sub

        Public Sub Close()
        End Sub

        Public Function CreatePipeline() As Pipeline
            Return New Pipeline
        End Function
    End Class

    Public Class Pipeline
        Public ReadOnly Commands As New Collection(Of Command)

        ''' <summary>Runs each command; the output is the last one's.</summary>
        Public Function Invoke() As Collection(Of PSObject)
            Dim results As New Collection(Of PSObject)
            ' Each command runs on its own and only the last one's output is kept, unlike a
            ' PowerShell pipeline, which feeds each command's output into the next.
            For Each c As Command In Commands
                results = ExchangeShell.Run(c)
            Next
            Return results
        End Function
    End Class

    Public Class Command
        Public ReadOnly CommandText As String
        Public ReadOnly Parameters As New Collection(Of CommandParameter)

        Public Sub New(ByVal command As String)
            CommandText = command
        End Sub
    End Class

    Public Class CommandParameter
        Public ReadOnly Name As String
        Public ReadOnly Value As Object

        Public Sub New(ByVal name As String, ByVal value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

End Namespace
