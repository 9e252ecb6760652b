' Stand-in for the common library (trace, messages, splash screen), which can't be had here.
Imports com.sap.bi.et.Communication

Namespace com.sap.bi.et.common

    Public Class Log
        Public Enum Level
            Info
            [Error]
        End Enum

        ' Path of the open trace file, Nothing before OpenTrace
        Friend Shared mTraceFile As String

        ' Starts the trace file iName.trc afresh in the temp folder.
        Public Shared Sub OpenTrace(ByVal iName As String)
            mTraceFile = Path.Combine(Path.GetTempPath, iName & ".trc")
            File.WriteAllText(mTraceFile, "")
        End Sub

        ' Writes one line to standard output and to the open trace.
        Public Shared Sub Push(ByVal iLevel As Level, ByVal iText As String, ByVal iDetail As String)
            Dim mLine As String = iLevel.ToString & ": " & iText & If(iDetail Is Nothing, "", " " & iDetail)
            Console.WriteLine(mLine)
            If mTraceFile IsNot Nothing Then File.AppendAllText(mTraceFile, mLine & vbNewLine)
        End Sub
    End Class

    Public Class BExTrace
        Public Shared Function GetTraceFileName() As String
            Return Log.mTraceFile
        End Function
    End Class

    Public Class BExSystemProperties
        ' The server-side CTO and GUI check has no stand-in: only the connection counts.
        Public Shared Function CheckCTOAndGuiAttached(ByVal iOwner As IWin32Window) As Boolean
            Return CommunicationFactory.Connected
        End Function
    End Class

End Namespace

Namespace com.sap.bi.et.common.appl

    Public Enum BExApps
        ReportDesigner
    End Enum

    Public Class Handlers
        ' Hands every unhandled exception to the assert popup.
        Public Shared Sub RegisterUnhandledExceptionsHandlers()
            AddHandler Application.ThreadException, Sub(iSender, iE) BExMsg.BExAssertMessagePopup.ShowException(iE.Exception)
            AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(iSender, iE) BExMsg.BExAssertMessagePopup.ShowException(CType(iE.ExceptionObject, Exception))
        End Sub
    End Class

End Namespace

Namespace com.sap.bi.et.common.BExMsg

    Public Class BExAssertMessagePopup
        Shared mTitle, mTraceFile, mToolInfo As String
        Shared mOwner As IWin32Window
        Public Shared DisplayToolInfo As Boolean

        Public Shared Sub Init(ByVal iTitle As String, ByVal iTraceFile As String, ByVal iOwner As IWin32Window, ByVal iToolInfo As String)
            mTitle = iTitle
            mTraceFile = iTraceFile
            mOwner = iOwner
            mToolInfo = iToolInfo
        End Sub

        ' Logs the exception and shows it with the trace file and, where set, the tool info.
        Public Shared Sub ShowException(ByVal iException As Exception)
            Log.Push(Log.Level.Error, iException.Message, iException.ToString)
            MessageBox.Show(mOwner, iException.Message & vbNewLine & "Trace: " & mTraceFile _
                & If(DisplayToolInfo, vbNewLine & mToolInfo, ""), mTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub
    End Class

End Namespace

Namespace com.sap.bi.et.common.BExControls

    Public Class BExSplashScreen
        ' The splash shown, Nothing where none is
        Shared mSplash As Form

        Public Shared Sub ShowSplashScreen(ByVal iApp As appl.BExApps, ByVal iVersionInfo As FileVersionInfo, ByVal iText As String)
            mSplash = New Form With {.FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.CenterScreen, .Height = 80}
            mSplash.Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter, _
                .Text = iApp.ToString & " " & If(iVersionInfo Is Nothing, "", iVersionInfo.FileVersion) & vbNewLine & iText})
            mSplash.Show()
            Application.DoEvents()
            Log.Push(Log.Level.Info, "Splash screen shown", Nothing)
        End Sub

        Public Shared Sub HideSplashScreen()
            If mSplash Is Nothing Then Return
            mSplash.Close()
            mSplash = Nothing
            Log.Push(Log.Level.Info, "Splash screen hidden", Nothing)
        End Sub
    End Class

End Namespace
