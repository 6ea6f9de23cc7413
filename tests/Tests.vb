''' <summary>
''' These tests run the startup services on real per-user state: the HKCU Software\BEx\WAD key, the
''' BEx folders under AppData and the shared fields of CommunicationFactory, Log and the popup, so
''' the tests can affect one another. A registry TraceLevel of "1" parses to Error, so the Info push
''' is filtered out, and after cleanup removes the planted "old" file the lone trace file holds only
''' the "kept 42" line. Logon goes through the stub, which rejects the missing password.
''' SimulateSystem with a stamp of "1" and server version "2" gives Generated and then OK.
''' Reflection calls Launch's non-public SimulateConnection and expects system NFS, and a Timer's
''' ticks read the first open form's title and close it while OnThreadException runs.
''' </summary>
Public Class Tests
    <Fact> Sub StartWithoutLogon()
        GetType(Launch).GetMethod("SimulateConnection", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
        Assert.Equal("NFS", CommunicationFactory.SAPConnection.BWSystem)
        Dim w As New WADfrmMainWindow
        w.Show()
        w.Close()
        Assert.True(w.AppTerminated)
    End Sub

    <Fact> Sub TraceAndSettings()
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\BEx\WAD")
            k.SetValue("TraceLevel", "1")
            com.sap.bi.et.wad.man.WADExtendedSettings.InitSettings()
            k.DeleteValue("TraceLevel")
        End Using
        IO.File.WriteAllText(BExFileServices.GetTraceDir() & "/old", "")
        Log.OpenTrace("T")
        BExTrace.TrcApp.Level = appl.PubSettings.AppSettings.TraceLevel
        Log.Push("skipped")
        Log.Push(Log.Level.Error, "kept", 42)
        BExFileServices.CleanUpTraceDirectory()
        Assert.Matches("^\S+ kept 42\n$", IO.File.ReadAllText(IO.Directory.GetFiles(BExFileServices.GetTraceDir()).Single))
    End Sub

    <Fact> Sub Logon()
        Dim dest As New SAP.Connector.Destination With {.SAPSystemName = "Q1", .Username = "U"}
        Assert.ThrowsAny(Of Exception)(Sub() CommunicationFactory.Logon(dest))
        dest.Password = "p"
        CommunicationFactory.Logon(dest)
        Assert.Equal("Q1", CommunicationFactory.SAPConnection.BWSystem)
    End Sub

    <Fact> Sub Metadata()
        IO.File.WriteAllText(BExFileServices.ResolveFilename(com.sap.bi.et.wad.wadconst.Resources.TimeStampFile), "1")
        CommunicationFactory.SimulateSystem(Nothing, New BExSAPConnection.MEMBERS With {.SERVER_VERSION = "2"})
        Dim assure = Function() WADMetadataGeneration.WADMetadataGeneration.AssureMetadataExistingAndCurrent().ToString
        Assert.Equal("Generated", assure())
        Assert.Equal("OK", assure())
    End Sub

    <Fact> Sub Splash()
        BExControls.BExSplashScreen.ShowSplashScreen(appl.BExApps.WAD, FileVersionInfo.GetVersionInfo(GetType(Launch).Assembly.Location), "")
        Assert.Equal("WAD 1.0.0.0", Application.OpenForms(0).Text)
        BExControls.BExSplashScreen.HideSplashScreen()
        Assert.Empty(Application.OpenForms)
    End Sub

    <Fact> Sub UnhandledError()
        BExMsg.BExAssertMessagePopup.Init("BEx", "", "", "")
        Handlers.RegisterUnhandledExceptionsHandlers()
        Log.OpenTrace("T")
        Dim title = ""
        Dim t As New Timer With {.Enabled = True}
        AddHandler t.Tick, Sub() title = Application.OpenForms(0).Text
        AddHandler t.Tick, Sub() Application.OpenForms(0).Close()
        Application.OnThreadException(New Exception("boom"))
        t.Dispose()
        Assert.Equal("BEx", title)
        Assert.Contains("boom", IO.File.ReadAllText(BExTrace.GetTraceFileName))
    End Sub
End Class
