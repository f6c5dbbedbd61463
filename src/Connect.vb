Imports System.Runtime.InteropServices
Imports Extensibility
Imports EnvDTE

'''<summary>The object for implementing an Add-in.</summary>
'''<seealso class='IDTExtensibility2' />
<GuidAttribute("E04AB6A9-B362-4ea9-9EFA-C60E79327D5A"), ProgId("CodeLib.Connect")> _
Public Class Connect
    Implements IDTExtensibility2
    Implements IDTCommandTarget

    Private applicationObject As _DTE
    Private addInInstance As AddIn
    Private winToolWindow As Window = Nothing

    '''<summary>Implements the constructor for the Add-in object.</summary>
    Public Sub New()
    End Sub

    '''<summary>Implements the OnConnection method of the IDTExtensibility2 interface. Receives notification that the Add-in is being loaded.</summary>
    '''<param name='application'>Root object of the host application.</param>
    '''<param name='connectMode'>Describes how the Add-in is being loaded.</param>
    '''<param name='addInInst'>Object representing this Add-in.</param>
    '''<seealso class='IDTExtensibility2' />
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnConnection
        applicationObject = CType(application, _DTE)
        addInInstance = CType(addInInst, AddIn)
        ' The command and its toolbar button are created only when the add-in loads after the
        ' host has finished starting. Any other connect mode adds nothing.
        If connectMode = Extensibility.ext_ConnectMode.ext_cm_AfterStartup Then
            Dim cmds As EnvDTE.Commands
            Dim cmdBars As Microsoft.VisualStudio.CommandBars._CommandBars
            Dim args() As Object = {}
            cmds = applicationObject.Commands
            cmdBars = applicationObject.CommandBars

            Try
                ' The full name of this command becomes "CodeLib.Connect.CodeLib", which is
                ' the ProgId plus the short name. Exec and OnDisconnection match on that exact
                ' string, so all three must change together.
                Dim command As EnvDTE.Command = cmds.AddNamedCommand(addInInstance, "CodeLib", "CodeLib", _
                "Executes the command for Code Library", True, 0, args, vsCommandStatus.vsCommandStatusSupported + vsCommandStatus.vsCommandStatusEnabled)
                'Find the Standard command bar
                Dim standardBar As Microsoft.VisualStudio.CommandBars.CommandBar = cmdBars.Item("Standard")
                ' Passing the current control count as the position places the button toward
                ' the end of the Standard bar.
                command.AddControl(standardBar, standardBar.Controls.Count)
            Catch ex As Exception
            End Try
        End If
    End Sub

    '''<summary>Implements the OnDisconnection method of the IDTExtensibility2 interface. Receives notification that the Add-in is being unloaded.</summary>
    '''<param name='disconnectMode'>Describes how the Add-in is being unloaded.</param>
    '''<param name='custom'>Array of parameters that are host application specific.</param>
    '''<seealso class='IDTExtensibility2' />
    Public Sub OnDisconnection(ByVal disconnectMode As Extensibility.ext_DisconnectMode, ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        Dim command As EnvDTE.Command
        Dim cmds As EnvDTE.Commands

        ' The command is deleted only when the user unloads the add-in. On host shutdown or
        ' other modes, it stays registered.
        If disconnectMode <> Extensibility.ext_DisconnectMode.ext_dm_UserClosed Then
            Return
        Else
            cmds = applicationObject.Commands
            Try
                command = cmds.Item("CodeLib.Connect.CodeLib", 1)
                command.Delete()
            Catch ex As Exception
            End Try
            winToolWindow = Nothing
        End If
    End Sub

    '''<summary>Implements the OnStartupComplete method of the IDTExtensibility2 interface. Receives notification that the host application has completed loading.</summary>
    '''<param name='custom'>Array of parameters that are host application specific.</param>
    '''<seealso class='IDTExtensibility2' />
    Public Sub OnStartupComplete(ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
    End Sub

    '''<summary>Implements the OnBeginShutdown method of the IDTExtensibility2 interface. Receives notification that the host application is being unloaded.</summary>
    '''<param name='custom'>Array of parameters that are host application specific.</param>
    '''<seealso class='IDTExtensibility2' />
    Public Sub OnBeginShutdown(ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
    End Sub

    Public Sub Exec(ByVal commandName As String, ByVal executeOption As EnvDTE.vsCommandExecOption, ByRef varIn As Object, ByRef varOut As Object, ByRef handled As Boolean) Implements EnvDTE.IDTCommandTarget.Exec
        ' This stays False unless the library is actually launched, so the host can treat
        ' every other path as unhandled.
        handled = False

        If executeOption = vsCommandExecOption.vsCommandExecOptionDoDefault Then
            If commandName = "CodeLib.Connect.CodeLib" Then

                Using p As New System.Diagnostics.Process

                    ' GetSetting reads the per-user Visual Basic program settings in the registry
                    ' and returns "" when the key is missing.
                    Dim value As String = GetSetting("welleVik", "Settings", "Prog", "")

                    ' With no install folder saved, nothing is launched.
                    If value <> "" Then
                        ' The stored value must be a folder without a trailing backslash. For
                        ' example, folder D gives D\CodeLib.exe.
                        p.StartInfo.FileName = value & "\CodeLib.exe"
                        p.Start()
                        handled = True
                        Exit Sub
                    End If

                End Using
            End If
        End If

    End Sub

    Public Sub QueryStatus(ByVal cmdName As String, ByVal neededText As EnvDTE.vsCommandStatusTextWanted, ByRef status As EnvDTE.vsCommandStatus, ByRef commandText As Object) Implements EnvDTE.IDTCommandTarget.QueryStatus
        ' Every command name is reported as supported and enabled.
        status = vsCommandStatus.vsCommandStatusSupported Or vsCommandStatus.vsCommandStatusEnabled
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub
End Class
