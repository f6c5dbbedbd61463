' A plain stand-in for Visual Studio, which does not run here: the few members of its automation
' model that Connect calls, answered by name through a transparent proxy. Nothing else is kept.
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports EnvDTE
Imports Microsoft.VisualStudio.CommandBars

Public Class Host
    Inherits RealProxy

    ' The full names of the host's commands, and the commands whose buttons are on the Standard bar.
    Public ReadOnly Commands As List(Of String)
    Public ReadOnly StandardBar As List(Of String)
    Private ReadOnly name As String

    ' The host itself, as _DTE.
    Public Sub New()
        Me.New(GetType(_DTE), "DTE", New List(Of String), New List(Of String))
    End Sub

    Private Sub New(type As Type, name As String, commands As List(Of String), standardBar As List(Of String))
        MyBase.New(type)
        Me.name = name
        Me.Commands = commands
        Me.StandardBar = standardBar
    End Sub

    ' Another object of the host, of the given interface, named for what it stands for.
    Public Function Part(type As Type, name As String) As Object
        Return New Host(type, name, Commands, StandardBar).GetTransparentProxy()
    End Function

    Public Overrides Function Invoke(msg As IMessage) As IMessage
        Dim c As IMethodCallMessage = msg
        Try
            Return New ReturnMessage(Answer(c.MethodName, c.Args), c.Args, c.ArgCount, c.LogicalCallContext, c)
        Catch ex As Exception
            Return New ReturnMessage(ex, c)
        End Try
    End Function

    Private Function Answer(member As String, args() As Object) As Object
        Select Case member
            Case "get_Commands"
                Return Part(GetType(Commands), "Commands")
            Case "get_CommandBars"
                Return Part(GetType(_CommandBars), "CommandBars")
            Case "get_ProgID"
                Return name
            Case "AddNamedCommand"
                Dim fullName As String = CType(args(0), AddIn).ProgID & "." & args(1)
                Commands.Add(fullName)
                Return Part(GetType(Command), fullName)
            Case "Item"
                If Not Commands.Contains(args(0)) Then Throw New ArgumentException("No command " & args(0))
                Return Part(GetType(Command), args(0))
            Case "get_Item"
                If args(0) <> "Standard" Then Throw New ArgumentException("No command bar " & args(0))
                Return Part(GetType(CommandBar), args(0))
            Case "get_Controls"
                Return Part(GetType(CommandBarControls), name)
            Case "get_Count"
                Return StandardBar.Count
            Case "AddControl"
                StandardBar.Insert(args(1), name)
                Return Part(GetType(CommandBarControl), name)
            Case "Delete"
                Commands.Remove(name)
                StandardBar.Remove(name)
                Return Nothing
        End Select
        Throw New NotImplementedException(member)
    End Function
End Class
