<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class KopierschutzdienstBIM
    Inherits System.ServiceProcess.ServiceBase

    Private components As System.ComponentModel.IContainer
    Dim mainthread As Object
    Dim bDebugEvent As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally, so the base class is disposed even when components.Dispose throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Der Haupteinstiegspunkt für den Vorgang.
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' Innerhalb eines Dienstes können Sie nicht nur einen, 
        ' sondern mehrere Windows-Dienst ausführen. Um z.B. einen zweiten Dienst hinzuzufügen,
        ' ändern Sie die folgende Zeile in "ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}"
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New KopierschutzdienstBIM}

        ' Blocks until every service in the array has stopped.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Wird für die Designerunterstützung benötigt
    '- Die folgende Prozedur nicht mit dem Code-Editor ändern.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'KopierschutzdienstBIM
        '
        Me.ServiceName = "QUALEVIA BIM Kopierschutzdienst"

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        If UBound(args) > 0 Then
            bDebugEvent = (args(0) = LCase("-debug"))
        End If
        WriteToEventLog("Init des Thread Systems", "QUALEVIA BIM Kopierschutzdienst")
        ' The listener runs on its own thread so that OnStart can return promptly to the service
        ' control manager.
        mainthread = New System.Threading.Thread(AddressOf ListenToNewConnection)
        WriteToEventLog("Start des Thread mainthread", "QUALEVIA BIM Kopierschutzdienst")
        mainthread.Start()
        WriteToEventLog("Der QUALEVIA BIM Kopierschutzdienst wurde gestartet um: " & Date.Now, "QUALEVIA BIM Kopierschutzdienst")
        WriteToEventLog("QUALEVIA BIM Kopierschutzdienst läuft auf Port:" & Bechwin_Eintrag("Softwareschutz", "ServerPort-BIM", "1009"), "QUALEVIA BIM Kopierschutzdienst")
    End Sub

    Protected Overrides Sub OnStop()
        WriteToEventLog("Die Funktion >StopStreamServer< wird beendet", "QUALEVIA BIM Kopierschutzdienst")
        StopStreamServer()

        ' mainthread is Nothing if OnStart never got as far as creating the thread.
        If Not IsNothing(mainthread) Then
            WriteToEventLog("Der >mainthread< wird gestoppt", "QUALEVIA BIM Kopierschutzdienst")
            ' Abort raises a ThreadAbortException inside ListenToNewConnection. There is no Join,
            ' so OnStop can return before that thread has ended.
            mainthread.Abort()
        End If

        WriteToEventLog("Der QUALEVIA Kopierschutzdienst wurde beendet um: " & Date.Now, "QUALEVIA Kopierschutzdienst")
    End Sub

    Private Sub Kopierschutzdienst_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed


    End Sub
End Class
