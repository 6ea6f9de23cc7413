' Starts the designer application. Main sets up tracing and the error popup, labelled with the
' revision from the entry assembly's file version, and loads settings. It then either logs on or
' fakes a connection, builds the main window, checks metadata and runs the window's message loop.
' State.Initialize receives the window before the metadata check and the loop. A failure before
' the window is shown is traced, shown in a popup and ends Main, while a failure in the message
' loop is only logged.
Imports System.Threading
Imports System.Reflection
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.common.BExControls
Imports com.sap.bi.et.wad.man
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.Communication


Public Class Launch
    Shared mt As Thread
    Private Shared VersionTag As String = "AppVersion"

    Private Shared Sub AssureMDRecent()
        Dim tsf As String = BExFileServices.ResolveFilename(wadconst.Resources.TimeStampFile)
        IO.File.Delete(tsf)
    End Sub

    ''' <summary>
    ''' Windows Forms UI code needs a single-threaded apartment on the main thread.
    ''' </summary>
    <STAThread()> _
    Shared Sub Main()

        Dim revision As String
        Dim appVersionInfo As FileVersionInfo = Nothing

        Thread.CurrentThread.Name = "Main"

        Log.OpenTrace("WAD")

        ' Determine the revision from the location of the executing assembly
        Dim asm As Assembly = Assembly.GetEntryAssembly

        If asm IsNot Nothing Then appVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(asm.Location)

        revision = ""
        Dim wadMainWindow As WADfrmMainWindow = Nothing

        Try
            ' With no entry assembly, appVersionInfo stays Nothing, so this access throws, the
            ' empty Catch swallows it and revision stays "".
            revision = appVersionInfo.FileVersion
        Catch ex As Exception

        End Try

        BExMsg.BExAssertMessagePopup.Init("BEx Web Application Designer", BExTrace.GetTraceFileName, BExFileServices.GetTraceDir(), "WAD revision " & revision)
        BExMsg.BExAssertMessagePopup.DisplayToolInfo = True

        Handlers.RegisterUnhandledExceptionsHandlers()

        WADExtendedSettings.InitSettings()

        BExTrace.TrcApp.Level = PubSettings.AppSettings.TraceLevel

        ' A verbose trace level turns on the popup's second link, and any other level turns it
        ' off.
        If BExTrace.TrcApp.Level = TraceLevel.Verbose Then
            BExMsg.BExAssertMessagePopup.DisplaySecondLink = True
        Else
            BExMsg.BExAssertMessagePopup.DisplaySecondLink = False
        End If

        Log.Push(Log.Level.Info, "Info: Web Application Designer Start. Revision: " & revision, Nothing)

        Try
            CommunicationFactory.PrepareWAD()

            Log.Push("$ Prepare launched")

            ' An unset variable comes back as Nothing, which VB's <> treats as equal to
            ' String.Empty, so only a non-empty value or the registry value "YES" skips logon.
            If Environment.GetEnvironmentVariable("BEXWAD_NOLOGON") <> String.Empty OrElse _
                BExRegistryServices.RegistryGet("WAD", "WorkDisconected", "NO") = "YES" _
            Then
                ' If logon should not be performed, simulate logged in situation
                SimulateConnection()
            Else
                ' End stops the whole process at once, so a refused logon skips the window,
                ' logging and cleanup below.
                If Not WADConnectionManager.AssureLoggedOn() Then End
            End If

            Try
                ' Reading the connection can throw, which is logged as "Not Connected" instead of
                ' aborting startup.
                If CommunicationFactory.Connected Then
                    Log.Push(Log.Level.Info, "Connected. System: " & CommunicationFactory.SAPConnection.BWSystem, Nothing)
                End If
            Catch ex As Exception
                Log.Push(Log.Level.Info, "Not Connected.", Nothing)
            End Try


            wadMainWindow = New WADfrmMainWindow()

            State.Initialize(wadMainWindow)

            Log.Push("$ Prepare launched Logon")

            ' OK continues and Aborted leaves Main, while any other result falls through and
            ' startup goes on.
            Select Case WADMetadataGeneration.WADMetadataGeneration.AssureMetadataExistingAndCurrent()
                Case WADMetadataGeneration.WADMetadataGeneration.EnumMetaDataSyncResult.OK

                Case WADMetadataGeneration.WADMetadataGeneration.EnumMetaDataSyncResult.Aborted
                    ' User has chosen to not continue after problems with meta data generation
                    ' -> Exit WAD
                    Exit Sub
            End Select

            ' The registry value defaults to "NO" when absent, so the splash shows unless it is
            ' set otherwise; the same check below decides whether to hide it.
            If BExRegistryServices.RegistryGet("WAD", "NoSplashScreen", "NO") = "NO" Then
                BExSplashScreen.ShowSplashScreen(BExApps.WAD, appVersionInfo, "")
            End If

            If PubSettings.AppSettings.CleanUpTrace Then BExFileServices.CleanUpTraceDirectory()
            If PubSettings.AppSettings.CleanUpScratch Then BExFileServices.CleanUpScratchDirectory()

            Log.Push("Post Init Settings")

        Catch ex As Exception
            ' A failed startup step is traced and shown, and the program ends.
            Log.Trace.Exception(ex, "startup")
            BExMsg.BExAssertMessagePopup.Show(ex)
            Exit Sub
        End Try

        Try
            wadMainWindow.Enabled = False
            wadMainWindow.Show()
            wadMainWindow.Enabled = True
            wadMainWindow.WindowState = FormWindowState.Normal
            If BExRegistryServices.RegistryGet("WAD", "NoSplashScreen", "NO") = "NO" Then
                BExSplashScreen.HideSplashScreen()
            End If

            Application.DoEvents()

            ' Application.Run is entered again if it returns while the window is still visible and
            ' the application has not flagged termination.
            Do While wadMainWindow.Visible AndAlso Not wadMainWindow.AppTerminated
                Application.Run(wadMainWindow)
            Loop

            Log.Push("Program finished normally")
        Catch ex As Exception
            Log.Push("Program aborted with exception: " & ex.ToString)
            Log.Push("Main Program Execution Loop failed")
        End Try

    End Sub

    ''' <summary>
    ''' Builds fixed destination and system properties and registers them through SimulateSystem, so
    ''' later code sees a connected system without a real logon.
    ''' </summary>
    Private Shared Function SimulateConnection() As BExSAPConnection
        Dim dest As New Global.SAP.Connector.Destination
        dest.SAPSystemName = "NFS"
        dest.MsgServerHost = "msghost01.example"
        dest.LogonGroup = "PUBLIC"
        dest.Client = 999
        dest.Username = "DEVUSER"
        dest.Password = "<password>"
        dest.Language = "EN"

        Dim sysProps As BExSAPConnection.MEMBERS
        sysProps.WAD_START_AUTH = "X"
        sysProps.SERVER_VERSION = "40A00"

        Return CommunicationFactory.SimulateSystem(dest, sysProps)
    End Function


End Class
