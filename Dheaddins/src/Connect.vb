Imports System
Imports Extensibility
Imports System.Runtime.InteropServices
Imports Microsoft.Office
Imports Microsoft.Office.Core
Imports System.Windows.Forms
Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' The ProgId must match the "Dheaddins.Connect" key name that OnStartupComplete reads under
''' each host's Addins registry path.
''' </summary>
<GuidAttribute("6F6DB7AF-221E-4CB3-A4D4-8FBA02F7C185"), ProgIdAttribute("Dheaddins.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2

    '''<summary>Implements the constructor for the Add-in object.</summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' WithEvents is what wires MyButton_Click to this button, and the field holds the
    ''' reference for as long as the add-in stays loaded.
    ''' </summary>
    Private WithEvents MyButton As Microsoft.Office.Core.CommandBarButton
    Private applicationObject As Object
    Private addInInstance As Object
    ''' <summary>
    ''' Both are class fields, so SaveAsPosition keeps its value from an earlier
    ''' OnStartupComplete call and is 0 before the first one.
    ''' </summary>
    Private i As Integer, SaveAsPosition As Integer

    'The oCommandbars object that represents the collection of all commandbars in the host app.
    'It is used for returning a reference to a particular CommandBar object.
    Dim oCommandBars As Microsoft.Office.Core.CommandBars

    'The oStandardBar object is a specific commandbar used to hold the button we are adding.
    Dim oStandardBar As Microsoft.Office.Core.CommandBar

    '---------------------------------------------------------------------------
    'This method gets called when host application gets unloaded.
    '---------------------------------------------------------------------------
    Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        '---------------------------------------------------------------------------
        'Get a reference to the File menu.
        '---------------------------------------------------------------------------
        oStandardBar = oHostApp.CommandBars.Item("File")

        ' Deleting by caption throws if the button is not on the menu; the empty Catch then
        ' also skips the menu bar Reset.
        Try
            '---------------------------------------------------------------------------
            'Delete the "Save to Docsvault Home" button from the File menu.
            '---------------------------------------------------------------------------
            oStandardBar.Application.Commandbars("Menu Bar").Controls("File").Controls("Save to Docsvault Home").Delete()
            '---------------------------------------------------------------------------
            'Reset the host's menu bar, as we have made a change to this application.
            '---------------------------------------------------------------------------
            oStandardBar.Application.commandbars("Menu Bar").Reset()
        Catch Ex As Exception
        End Try
    End Sub

    '---------------------------------------------------------------------------
    'This method gets called when add-ins are added to, or removed from the
    'host application.
    '---------------------------------------------------------------------------
    Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub

    '---------------------------------------------------------------------------
    'This method gets called when the host application is fully loaded and ready
    'to run.
    '---------------------------------------------------------------------------
    Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        ' OpenSubKey returns Nothing when a key is missing; that host's description then reads
        ' as "".
        Try
            'Get a Reference to the File menu.
            oStandardBar = oHostApp.CommandBars.Item("File")

            'add the Save to Docsvault Repository button to toolbar where File Save As button is.
            For i = 1 To oStandardBar.Controls.Count
                ' The caption includes the "&" accelerator marker. If nothing matches,
                ' SaveAsPosition keeps its previous value, and the new button lands at
                ' SaveAsPosition + 1, which is position 1 on a first run.
                If oStandardBar.Controls.Item(i).Caption = "Save &As..." Then
                    SaveAsPosition = i
                    Exit For
                End If
            Next

            ' This removes a button left over from an earlier session so that only one is
            ' shown; only the first match is deleted.
            For i = 1 To oStandardBar.Controls.Count
                If oStandardBar.Controls.Item(i).Caption = "Save to Docsvault Home" Then
                    oStandardBar.Controls.Item(i).Delete()
                    Exit For
                End If
            Next

            ' A missing "Description" value reads as "Nothing", which never equals "dhe
            ' addins".
            Dim wordDescription As String = CStr(Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\word\Addins\Dheaddins.Connect")?.GetValue("Description", "Nothing"))

            Dim excelDescription As String = CStr(Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\excel\Addins\Dheaddins.Connect")?.GetValue("Description", "Nothing"))

            Dim powerPointDescription As String = CStr(Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\PowerPoint\Addins\Dheaddins.Connect")?.GetValue("Description", "Nothing"))

            ' The button is added when any one of the three hosts carries the expected
            ' description, not only the current host.
            If wordDescription = "dhe addins" Or excelDescription = "dhe addins" Or powerPointDescription = "dhe addins" Then
                '---------------------------------------------------------------------------
                'Add a new button to the File menu.
                '---------------------------------------------------------------------------
                MyButton = oStandardBar.Controls.Add(1)

                ' Moving to SaveAsPosition + 1 places the button directly after "Save As...",
                ' for example position 6 when Save As is at 5.
                With MyButton
                    '---------------------------------------------------------------------------
                    'Set the text which appears on the button
                    '---------------------------------------------------------------------------
                    .Caption = "Save to Docsvault Home"

                    '---------------------------------------------------------------------------
                    'Show the caption only.
                    '---------------------------------------------------------------------------
                    .Style = MsoButtonStyle.msoButtonCaption

                    '---------------------------------------------------------------------------
                    'Add "My Custom Button" to the Tag property, it can be used at a later 
                    'date to reference the button.
                    '---------------------------------------------------------------------------
                    .Tag = "My Custom Button"

                    '---------------------------------------------------------------------------
                    'The OnAction property names the COM Add-in that runs when the button 
                    'is clicked.
                    '---------------------------------------------------------------------------
                    .OnAction = "!<" & "Dheaddins.Connect" & ">"


                    '---------------------------------------------------------------------------
                    'Make the button visible
                    '---------------------------------------------------------------------------
                    .Visible = True


                    '---------------------------------------------------------------------------
                    'Move the control to a different position (done this way to remain 
                    'Office 97 compliant).
                    '---------------------------------------------------------------------------
                    .Move(, SaveAsPosition + 1)
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

    '---------------------------------------------------------------------------
    'This method gets called when host application is being unloaded or add-ins
    'are being manually disconnected.
    '---------------------------------------------------------------------------
    Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        Try
            ' On host shutdown the host has already called OnBeginShutdown, so the button is
            ' removed here only for other disconnect modes.
            If RemoveMode <> ext_DisconnectMode.ext_dm_HostShutdown Then
                OnBeginShutdown(custom)
            End If
            applicationObject = Nothing
        Catch ex As Exception
        End Try
    End Sub

    '---------------------------------------------------------------------------
    ' This method gets called when host application is loaded or add-ins
    ' are being manually connected.
    '---------------------------------------------------------------------------
    Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        ' Every later handler reaches the host through oHostApp, so it is set before
        ' OnStartupComplete runs.
        oHostApp = application
        ' At startup the host calls OnStartupComplete itself; when connected later it does
        ' not, so it is called here to add the button.
        If connectMode <> ext_ConnectMode.ext_cm_Startup Then
            OnStartupComplete(custom)
        End If
    End Sub

    Private Sub MyButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles MyButton.Click
        Dim addInsFrm As New frmAddins()
        Try
            Dim process_List() As System.Diagnostics.Process
            ' The name is given without ".exe", and an empty array means the desktop program
            ' is not running.
            process_List = System.Diagnostics.Process.GetProcessesByName("DHE")
            If (process_List.GetLength(0) > 0) Then
                ' Dispatch is on the host's Name; any other name does nothing.
                If oHostApp.Name = "Microsoft Word" Then
                    ' Documents, Workbooks and Presentations are late-bound, so each branch
                    ' must use the collection its own host exposes.
                    If oHostApp.Documents.Count = 0 Then
                        MsgBox("Docsvault did not find any open file to save", MsgBoxStyle.Information)
                    Else
                        ' ShowDialog is modal and blocks the host until the form closes.
                        addInsFrm.ShowDialog()
                    End If
                ElseIf oHostApp.Name = "Microsoft Excel" Then
                    If oHostApp.Workbooks.Count = 0 Then
                        MsgBox("Docsvault did not find any open file to save", MsgBoxStyle.Information)
                    Else
                        addInsFrm.ShowDialog()
                    End If
                ElseIf oHostApp.Name = "Microsoft PowerPoint" Then
                    If oHostApp.Presentations.Count = 0 Then
                        MsgBox("Docsvault did not find any open file to save", MsgBoxStyle.Information)
                    Else
                        addInsFrm.ShowDialog()
                    End If
                End If
            Else
                MsgBox("You cannot save file to Docsvault Repository while Docsvault Home Edition is not running", MsgBoxStyle.Information, DHETitle)
            End If
        Catch ex As Exception
        Finally
            addInsFrm.Dispose()
        End Try
    End Sub

End Class
