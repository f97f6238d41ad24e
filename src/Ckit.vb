Imports SolidWorks.Interop.sldworks

''' <summary>
''' State shared with the licence routines, and the licence menus.
''' </summary>
Public Module Ckit

    ''' <summary>The host application, set first in ConnectToSW.</summary>
    Public swApplication As SldWorks

    ''' <summary>1 when this add-in added the licence menus, 0 otherwise.</summary>
    Public g_AddinMenuSW As Integer

    ''' <summary>
    ''' Menu "残期間表示": shows the remaining period of this machine's licence.
    ''' </summary>
    Public Sub Lkcheck()
        Dim days As Integer = LicenceServer.Server.RemainingDays()
        If days < 0 Then
            MsgBox("ライセンスがないため、残期間はありません。", MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
        Else
            MsgBox("ライセンスの残期間は " & days & " 日です。", MsgBoxStyle.Information, "ＣＡＤ便利ツール")
        End If
    End Sub

    ''' <summary>
    ''' Menu "ライセンス返却": hands this machine's licence back to the licence server.
    ''' </summary>
    Public Sub Henkyaku()
        If LicenceServer.Server.Release() Then
            MsgBox("ライセンスを返却しました。", MsgBoxStyle.Information, "ＣＡＤ便利ツール")
        Else
            MsgBox("返却するライセンスがありません。", MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
        End If
    End Sub

End Module
