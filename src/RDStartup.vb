Imports System
Imports System.Configuration
Imports System.Reflection
Imports System.Windows.Forms

Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.common.BExMsg
Imports com.sap.bi.et.common.BExControls
Imports com.sap.bi.et.ReportDesigner

Public Class RDStartup
    ' the current beta version should be 7000
    Const mcApolloBeta As String = "7000"
    ''' <summary>
    ''' WithEvents is required for the Handles clause on InitializedHandler. Each assignment to
    ''' this field moves that handler to the new instance.
    ''' </summary>
    Shared WithEvents mReportDesigner As RDbReportDesigner ' Instance of ReportDesigner-control

    ' Member to hide splash screen
    Shared mShowSplashScreen As Boolean = True
    ' Member to do Offline logon, this means no connection to BW server and no transport possible
    Shared mOfflinemode As Boolean = False
    ' Entry point of application.
    Public Shared Sub Main()
        ' Set according to additional line in app.config file
        If Not ConfigurationSettings.AppSettings("Analyzer") Is Nothing AndAlso Convert.ToBoolean(ConfigurationSettings.AppSettings("Analyzer")) Then
            If Logon() Then
                mReportDesigner = New RDbReportDesigner
                mReportDesigner.ReportName = "KM_TWOCHARTS"
                mReportDesigner.Run()
            End If
        Else
            Dim mAssembly As System.Reflection.Assembly
            Dim mRDAssemblyVersionInfo As System.Diagnostics.FileVersionInfo = Nothing

            'Determines the assembly from the dll to get the assembly information like version number
            mAssembly = System.Reflection.Assembly.GetAssembly(GetType(RDbReportDesigner))

            'Gets the version number of the assembly, e.g. 1.0.5022.14724
            If Not (mAssembly Is Nothing) Then
                ' If the assembly is not found, this stays Nothing and is passed to the splash
                ' screen as such.
                mRDAssemblyVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(mAssembly.Location)
            End If

            If Not System.Configuration.ConfigurationSettings.AppSettings("Splashscreen") Is Nothing Then
                mShowSplashScreen = Convert.ToBoolean(ConfigurationSettings.AppSettings("Splashscreen"))
            End If

            If Not System.Configuration.ConfigurationSettings.AppSettings("Offline") Is Nothing Then
                mOfflinemode = Convert.ToBoolean(ConfigurationSettings.AppSettings("Offline"))
            End If

            'opens the trace
            Log.OpenTrace("RD")

            Log.Push(Log.Level.Info, "Info: Report Designer Start. Revision: " + RDCommon.RDAssemblyVersionNumber, Nothing)

            'initialize AssertMessagePopup with RD revision
            BExAssertMessagePopup.Init("BEx Report Designer", BExTrace.GetTraceFileName, Nothing, "RD revision " + RDCommon.RDAssemblyVersionNumber)
            BExAssertMessagePopup.DisplayToolInfo = True

            ' Only exceptions raised after this point reach the registered handlers, and
            ' analyzer mode never registers them.
            Handlers.RegisterUnhandledExceptionsHandlers()

            ' Offline mode skips logon, the CTO check and the version check, and no splash is
            ' shown before Run.
            If mOfflinemode Then
                mReportDesigner = New RDbReportDesigner
                mReportDesigner.Run(mOfflinemode)
            Else
                ' Check whether there is an open connection to an SAP BW server,
                ' or whether a connection could be established by opening a Logon dialog box
                If Logon() Then
                    ' Login was successful
                    ' Check whether CTO is active on the SAP system and a GUI is attached
                    If BExSystemProperties.CheckCTOAndGuiAttached(Nothing) Then
                        If mShowSplashScreen Then
                            BExSplashScreen.ShowSplashScreen(BExApps.ReportDesigner, mRDAssemblyVersionInfo, "")
                        End If

                        ' A server below the "7000" constant only gets the error message, and
                        ' the designer is not started.
                        If CommunicationFactory.SAPConnection.ServerVersion < mcApolloBeta Then

                            ' Hides the splash before the error dialog. mShowSplashScreen
                            ' stays True here, so the end of Main calls HideSplashScreen a
                            ' second time.
                            If mShowSplashScreen Then BExSplashScreen.HideSplashScreen()
                            Message.Error("", RDCommon.GetTextFromBW("726", "BW Server version:", "", "", "", "") & " " _
                            & CommunicationFactory.SAPConnection.ServerVersion & vbNewLine _
                            & RDCommon.GetTextFromBW("702", "You need to connect to a BW system 7.x or higher", "", "", "", ""))
                        Else

                            ' A failure while reading the connection state is only logged as
                            ' "Not Connected". The designer still starts.
                            Try
                                If CommunicationFactory.Connected Then
                                    Log.Push(Log.Level.Info, "Connected. System: " & CommunicationFactory.SAPConnection.BWSystem, Nothing)
                                End If
                            Catch ex As Exception
                                Log.Push(Log.Level.Info, "Not Connected.", Nothing)
                            End Try

                            mReportDesigner = New RDbReportDesigner
                            mReportDesigner.Run()
                        End If
                    Else
                        If Not CommunicationFactory.Connected Then
                        End If
                    End If
                End If

                ' Also runs after a failed logon or CTO check.
                If mShowSplashScreen = True Then
                    BExSplashScreen.HideSplashScreen()
                End If

            End If
        End If

    End Sub 'Main

    Private Shared Function Logon() As Boolean
        Dim mAutonomousFlag As Boolean = False
        Dim mInstNumber As Int32 = 1
        Dim mAutologon As Boolean = False
        Dim mAlreadyLoggedOn As Boolean = False

        ' First, we need a connection to a system

        'Now the new signature of the logon function is called.
        'The creation of the connection and the login is done inside
        CommunicationFactory.LogOn(mAutonomousFlag, mInstNumber, _
                mAutologon, mAlreadyLoggedOn, BExSAPConnection.BExDebugLevel.Undefined)

        ' Success is judged only by the factory's Connected state after the call.
        Return CommunicationFactory.Connected
    End Function


    ''' <summary>
    ''' Remembers that the splash screen should not be displayed anymore after the first setting was closed.
    ''' </summary>
    ''' <param name="iSender"></param>
    ''' <param name="iE"></param>
    Private Shared Sub InitializedHandler(ByVal iSender As Object, ByVal iE As EventArgs) Handles mReportDesigner.Initialized
        ' Clearing the flag makes the hide at the end of Main skip its call once the designer
        ' has initialized.
        If mShowSplashScreen Then
            BExSplashScreen.HideSplashScreen()
            mShowSplashScreen = False
        End If
    End Sub

End Class
