' Stand-in for the licence server that holds the add-in's licence, which is not to be had here. It always
' refuses: it grants no licence, knows no remaining period and has nothing to take back.
Namespace LicenceServer

    Public Class Server

        ''' <summary>Asks for this machine's licence: True when it is granted.</summary>
        Public Shared Function Acquire() As Boolean
            Return False
        End Function

        ''' <summary>The days that remain of this machine's licence, or -1 when it holds none.</summary>
        Public Shared Function RemainingDays() As Integer
            Return -1
        End Function

        ''' <summary>Hands this machine's licence back to the server: True when it was taken back.</summary>
        Public Shared Function Release() As Boolean
            Return False
        End Function

    End Class

End Namespace
