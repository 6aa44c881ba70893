' Host example for the add-in, standing in for Word, Excel or PowerPoint (not to be had here): opens
' the document given in the chosen host, creates the add-in, connects it, prints the File bar,
' clicks the add-in's button, then shuts the add-in down and prints the File bar again.
' Usage: OfficeHost.exe <word|excel|powerpoint> <document>
Imports Extensibility
Imports Microsoft.Office.Core
Imports OfficeStandIn

Public Module OfficeHost

    <STAThread>
    Public Sub Main(args() As String)
        Dim app = OfficeApplication.Create(args(0))
        If args.Length > 1 Then app.OpenFile(args(1))
        Dim addin As New Dheaddins.Connect()
        Dim custom As Array = New Object() {}
        addin.OnConnection(app, ext_ConnectMode.ext_cm_Startup, addin, custom)
        addin.OnStartupComplete(custom)
        Console.WriteLine("File: " & String.Join(" | ", app.CommandBars("File").Controls.Captions()))
        Dim button = Enumerable.Range(1, app.CommandBars("File").Controls.Count).Select(Function(i) app.CommandBars("File").Controls(i)).
            OfType(Of CommandBarButton)().FirstOrDefault(Function(b) Not b.BuiltIn)
        If button IsNot Nothing Then button.Execute()
        addin.OnBeginShutdown(custom)
        addin.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        Console.WriteLine("File: " & String.Join(" | ", app.CommandBars("File").Controls.Captions()))
    End Sub
End Module
