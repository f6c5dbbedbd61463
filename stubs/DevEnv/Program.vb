' The start: loads the CodeLib add-in as Visual Studio does, with the stand-in host of Host.vb.
' Arguments: the connect mode (default ext_cm_AfterStartup), the disconnect mode (default ext_dm_UserClosed).
Imports EnvDTE
Imports Extensibility

''' <summary>
''' Drives the add-in as Visual Studio would: connect, a status query and a run of its command, then
''' disconnect, printing the host's commands and buttons.
''' </summary>
Module Program
    Sub Main(args() As String)
        Dim host As New Host()
        Dim addIn As Object = CreateObject("CodeLib.Connect")
        Dim connectMode As ext_ConnectMode = [Enum].Parse(GetType(ext_ConnectMode), If(args.Length > 0, args(0), "ext_cm_AfterStartup"))
        Dim disconnectMode As ext_DisconnectMode = [Enum].Parse(GetType(ext_DisconnectMode), If(args.Length > 1, args(1), "ext_dm_UserClosed"))

        CType(addIn, IDTExtensibility2).OnConnection(host.GetTransparentProxy(), connectMode, host.Part(GetType(AddIn), "CodeLib.Connect"), Nothing)
        Console.WriteLine("Commands: " & String.Join(", ", host.Commands))
        Console.WriteLine("Buttons on the Standard bar: " & host.StandardBar.Count)

        Dim status As vsCommandStatus, handled As Boolean
        CType(addIn, IDTCommandTarget).QueryStatus("CodeLib.Connect.CodeLib", vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, Nothing)
        Console.WriteLine("Supported: " & status.HasFlag(vsCommandStatus.vsCommandStatusSupported) & ", enabled: " & status.HasFlag(vsCommandStatus.vsCommandStatusEnabled))
        CType(addIn, IDTCommandTarget).Exec("CodeLib.Connect.CodeLib", vsCommandExecOption.vsCommandExecOptionDoDefault, Nothing, Nothing, handled)
        Console.WriteLine("Handled: " & handled)

        CType(addIn, IDTExtensibility2).OnDisconnection(disconnectMode, Nothing)
        Console.WriteLine("Commands left: " & String.Join(", ", host.Commands))
    End Sub
End Module
