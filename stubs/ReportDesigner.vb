' Stand-in for the report designer itself and its server texts, which can't be had here.
Imports com.sap.bi.et.common

Namespace com.sap.bi.et.ReportDesigner

    Public Class RDbReportDesigner
        Public Event Initialized As EventHandler
        Public Property ReportName As String

        ' Opens the designer's main window and runs until it is closed.
        Public Sub Run(Optional ByVal iOffline As Boolean = False)
            Dim mWindow As New Form With {.Text = "Report Designer" & If(ReportName Is Nothing, "", " - " & ReportName) & If(iOffline, " (offline)", "")}
            AddHandler mWindow.Shown, Sub()
                                          Log.Push(Log.Level.Info, "Report Designer opened: " & mWindow.Text, Nothing)
                                          RaiseEvent Initialized(Me, EventArgs.Empty)
                                      End Sub
            Application.Run(mWindow)
        End Sub
    End Class

    Public Class RDCommon
        Public Shared ReadOnly Property RDAssemblyVersionNumber As String = GetType(RDbReportDesigner).Assembly.GetName.Version.ToString

        ' The stand-in server has no text table: the default text.
        Public Shared Function GetTextFromBW(ByVal iNumber As String, ByVal iDefault As String, ByVal iText1 As String, _
                ByVal iText2 As String, ByVal iText3 As String, ByVal iText4 As String) As String
            Return iDefault
        End Function
    End Class

    ' Here and not in an imported namespace, where it would clash with System.Windows.Forms.Message.
    Public Class Message
        Public Shared Sub [Error](ByVal iTitle As String, ByVal iText As String)
            Log.Push(Log.Level.Error, iText, Nothing)
            MessageBox.Show(iText, iTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub
    End Class

End Namespace
