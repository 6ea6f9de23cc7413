Namespace Global.com.sap.bi.et.common
    ''' <summary>
    ''' Trace output goes to the file named by BExTrace.GetTraceFileName, so OpenTrace must run
    ''' before any Push; until then that name is Nothing and AppendAllText throws.
    ''' </summary>
    Public Class Log
        ''' <summary>
        ''' The values copy TraceLevel (Error 1, Info 3), so Push can compare a Level directly with
        ''' the switch level.
        ''' </summary>
        Enum Level
            [Error] = TraceLevel.Error
            Info = TraceLevel.Info
        End Enum

        Class Trace
            Shared Sub Exception(ex As System.Exception, where As String)
                Push(Level.Error, where & ": " & ex.ToString, Nothing)
            End Sub
        End Class

        Shared Sub OpenTrace(app As String)
            ' The name is the app name plus a local timestamp to the millisecond; two opens with
            ' the same app in the same millisecond get the same file, which File.Create then
            ' truncates.
            BExTrace.GetTraceFileName = IO.Path.Combine(BExFileServices.GetTraceDir(), app & Now.ToString("_yyyyMMdd_HHmmss_fff") & ".trc")
            ' Close releases the handle from File.Create so that later AppendAllText calls can
            ' open the file.
            IO.File.Create(BExTrace.GetTraceFileName).Close()
        End Sub

        Shared Sub Push(text As String)
            Push(Level.Info, text, Nothing)
        End Sub

        Shared Sub Push(lvl As Level, text As String, data As Object)
            ' A line passes when its level is at or below the switch; with the switch at Error (1)
            ' an Info (3) push is dropped. Each kept line reads "HH:mm:ss text data" plus LF, and
            ' data Nothing leaves an empty tail, so the Error push "kept" with 42 gives "10:15:00
            ' kept 42".
            If lvl <= BExTrace.TrcApp.Level Then IO.File.AppendAllText(BExTrace.GetTraceFileName, Now.ToString("HH:mm:ss ") & text & " " & data & vbLf)
        End Sub
    End Class

    Public Class BExTrace
        ''' <summary>
        ''' Starting at Info lets both levels through until the level is changed.
        ''' </summary>
        Public Shared TrcApp As New TraceSwitch("WAD", "", "Info")
        Shared Property GetTraceFileName As String
    End Class

    Public Class BExFileServices
        Private Shared Function Folder(name As String) As String
            ' CreateDirectory also returns an existing folder, so each call makes sure
            ' AppData\BEx\name exists before its path is used.
            Return IO.Directory.CreateDirectory(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BEx", name)).FullName
        End Function

        Private Shared Sub Clean(dir As String, keep As String)
            For Each f In IO.Directory.GetFiles(dir)
                ' The match is on the full path string, so a kept file survives only if its name
                ' was built from the same folder path; keep Nothing deletes every file.
                If f <> keep Then IO.File.Delete(f)
            Next
        End Sub

        Shared Function ResolveFilename(name As String) As String
            Return IO.Path.Combine(Folder("WAD"), name)
        End Function

        Shared Function GetTraceDir() As String
            Return Folder("Trace")
        End Function

        Shared Sub CleanUpTraceDirectory()
            ' Keeps only the current trace file; before OpenTrace the name is Nothing and every
            ' trace file is deleted.
            Clean(GetTraceDir(), BExTrace.GetTraceFileName)
        End Sub

        Shared Sub CleanUpScratchDirectory()
            Clean(Folder("Scratch"), Nothing)
        End Sub
    End Class

    Public Class BExRegistryServices
        Shared Function RegistryGet(app As String, name As String, def As String) As String
            ' GetValue gives Nothing when the key is missing and def when only the value is
            ' missing; If covers the missing key.
            Return If(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\BEx\" & app, name, def), def)
        End Function
    End Class

    Public Class Handlers
        Shared Sub RegisterUnhandledExceptionsHandlers()
            ' ThreadException covers Windows Forms UI-thread exceptions and UnhandledException
            ' covers the others; ExceptionObject is an Object passed on to the Exception
            ' parameter.
            AddHandler Application.ThreadException, Sub(s, e) Report(e.Exception)
            AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(s, e) Report(e.ExceptionObject)
        End Sub

        Private Shared Sub Report(ex As Exception)
            Log.Trace.Exception(ex, "unhandled")
            BExMsg.BExAssertMessagePopup.Show(ex)
        End Sub
    End Class
End Namespace

Namespace Global.com.sap.bi.et.common.BExMsg
    Public Class BExAssertMessagePopup
        Shared Info As String()
        Public Shared DisplayToolInfo, DisplaySecondLink As Boolean

        Shared Sub Init(title As String, traceFile As String, traceDir As String, toolInfo As String)
            ' Show reads the slots by position: 0 is the title, 1 the trace file, 2 the trace
            ' folder, 3 the tool info, so Init must run before any Show.
            Info = {title, traceFile, traceDir, toolInfo}
        End Sub

        Shared Sub Show(ex As Exception)
            ' With both flags False the text is the message, a line feed and "Trace: " plus the
            ' trace file.
            MessageBox.Show(ex.Message & vbLf & "Trace: " & Info(1) & If(DisplaySecondLink, vbLf & Info(2), "") & If(DisplayToolInfo, vbLf & Info(3), ""), Info(0))
        End Sub
    End Class
End Namespace

Namespace Global.com.sap.bi.et.common.appl
    Public Enum BExApps
        WAD
    End Enum

    Public Class PubSettings
        Class AppSettings
            Public Shared TraceLevel As TraceLevel
            Public Shared CleanUpTrace, CleanUpScratch As Boolean
        End Class
    End Class
End Namespace

Namespace Global.com.sap.bi.et.common.BExControls
    Public Class BExSplashScreen
        Shared Splash As Form

        Shared Sub ShowSplashScreen(app As appl.BExApps, info As FileVersionInfo, text As String)
            Splash = New Form With {.Text = Trim(app.ToString & " " & info?.FileVersion & " " & text), .StartPosition = FormStartPosition.CenterScreen}
            Splash.Show()
            Splash.Refresh()
        End Sub

        Shared Sub HideSplashScreen()
            ' Closes the form from the latest ShowSplashScreen, which must have run first.
            Splash.Close()
        End Sub
    End Class
End Namespace
