' Stand-in for the communication library and the BW server, which can't be had here.
' The logon takes the system from LOGON_SYSTEM and its server version from LOGON_SERVER_VERSION.
Namespace com.sap.bi.et.Communication

    Public Class BExSAPConnection
        Public Enum BExDebugLevel
            Undefined
        End Enum

        Public Property ServerVersion As String
        Public Property BWSystem As String
    End Class

    Public Class CommunicationFactory
        ' The connection held after a successful logon
        Shared mConnection As BExSAPConnection

        ' Logs on to the system named in LOGON_SYSTEM; where it is empty, fails as a cancelled logon does.
        Public Shared Function LogOn(ByVal iAutonomous As Boolean, ByVal iInstNumber As Int32, ByVal iAutologon As Boolean, _
                ByVal iAlreadyLoggedOn As Boolean, ByVal iDebugLevel As BExSAPConnection.BExDebugLevel) As BExSAPConnection
            mConnection = Nothing
            If Environment.GetEnvironmentVariable("LOGON_SYSTEM") <> "" Then
                mConnection = New BExSAPConnection With {.BWSystem = Environment.GetEnvironmentVariable("LOGON_SYSTEM"), _
                    .ServerVersion = Environment.GetEnvironmentVariable("LOGON_SERVER_VERSION")}
            End If
            Return mConnection
        End Function

        Public Shared ReadOnly Property Connected As Boolean
            Get
                Return mConnection IsNot Nothing
            End Get
        End Property

        Public Shared ReadOnly Property SAPConnection As BExSAPConnection
            Get
                Return mConnection
            End Get
        End Property
    End Class

End Namespace
