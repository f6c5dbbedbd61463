Imports System.IO
Imports System.Reflection
Imports DevEnv
Imports EnvDTE
Imports Extensibility
Imports Xunit

' The add-in's four jobs, with the Visual Studio stand-in of stubs/DevEnv as the host.
Public Class ConnectTests
    ''' <summary>
    ''' The full command name is the add-in's ProgID, a dot, then the short name, just as Host
    ''' builds it in AddNamedCommand.
    ''' </summary>
    Private Const Name As String = "CodeLib.Connect.CodeLib"
    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so every test starts with a fresh
    ''' host whose lists are empty.
    ''' </summary>
    Private ReadOnly host As New Host()
    Private ReadOnly addIn As CodeLib.Connect = CreateObject("CodeLib.Connect")

    Private Sub Load(mode As ext_ConnectMode)
        ' The AddIn proxy is named "CodeLib.Connect" because Host answers get_ProgID with that
        ' name, which then prefixes every command the add-in adds.
        addIn.OnConnection(host.GetTransparentProxy(), mode, host.Part(GetType(AddIn), "CodeLib.Connect"), Nothing)
    End Sub

    <Fact>
    Public Sub AfterStartupRegistersTheCommandAndItsButton()
        Load(ext_ConnectMode.ext_cm_AfterStartup)
        Assert.Equal({Name}, host.Commands)
        Assert.Equal({Name}, host.StandardBar)
    End Sub

    <Fact>
    Public Sub OtherConnectModesAddNothing()
        Load(ext_ConnectMode.ext_cm_Startup)
        Assert.Empty(host.Commands)
        Assert.Empty(host.StandardBar)
    End Sub

    Private Function Exec(commandName As String) As Boolean
        Dim handled As Boolean
        addIn.Exec(commandName, vsCommandExecOption.vsCommandExecOptionDoDefault, Nothing, Nothing, handled)
        Return handled
    End Function

    <Fact>
    Public Sub ExecStartsCodeLibFromTheSavedFolder()
        ' The folder comes from the assembly's metadata under the key CodeLibStandIn, and First
        ' throws if that entry is absent.
        Dim folder As String = Path.GetFullPath(GetType(ConnectTests).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().First(Function(a) a.Key = "CodeLibStandIn").Value)
        ' Saved as folder/. : the stand-in, once started, saves its folder again in its plain form.
        SaveSetting("welleVik", "Settings", "Prog", folder & "/.")
        ' A command name other than the add-in's own is reported as not handled.
        Assert.False(Exec("CodeLib.Connect.Other"))
        Assert.True(Exec(Name))
        ' Polls every 100 ms for up to 30 seconds until the setting reads the plain folder, so the
        ' assert below fails only if the deadline passes.
        Dim deadline As Date = Now.AddSeconds(30)
        Do While GetSetting("welleVik", "Settings", "Prog") <> folder AndAlso Now < deadline
            Threading.Thread.Sleep(100)
        Loop
        Assert.Equal(folder, GetSetting("welleVik", "Settings", "Prog"))

        ' With no saved folder, Exec reports the command as not handled.
        DeleteSetting("welleVik", "Settings", "Prog")
        Assert.False(Exec(Name))
    End Sub

    <Fact>
    Public Sub QueryStatusReportsSupportedAndEnabled()
        Dim status As vsCommandStatus
        addIn.QueryStatus(Name, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, Nothing)
        Assert.Equal(vsCommandStatus.vsCommandStatusSupported Or vsCommandStatus.vsCommandStatusEnabled, status)
    End Sub

    <Fact>
    Public Sub OnlyUnloadingByTheUserDeletesTheCommand()
        Load(ext_ConnectMode.ext_cm_AfterStartup)
        ' A host shutdown leaves the command registered, while ext_dm_UserClosed ends in Host's
        ' Delete, which removes the name from both lists.
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Assert.Equal({Name}, host.Commands)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, Nothing)
        Assert.Empty(host.Commands)
    End Sub
End Class
