''' <summary>
''' Licence check of the add-in.
''' </summary>
Public Module MTimeCheck

    ''' <summary>
    ''' Asks the licence server for this machine's licence. Returns True when it is granted. With
    ''' showMessage, a refusal is explained to the user; without it, the caller says what it needs.
    ''' </summary>
    Public Function LicCheck(ByVal showMessage As Boolean) As Boolean
        If LicenceServer.Server.Acquire() Then
            Return True
        End If
        If showMessage Then
            MsgBox("ライセンスが確認できないため、ツールを組み込みません。", MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
        End If
        Return False
    End Function

End Module
