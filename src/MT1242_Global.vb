''' <summary>The program's globals: the settings copies, the shared objects and the start.</summary>
Module MT1242_Global

    Public Sub Main()
        Dim frm As New mFrmMT1242
        Dim ctx As New ApplicationContext(frm)
        ' The host closes in Load (a bad definition file) or, on F1, while its dialog is still
        ' modal. Mono then loses the end of the message loop, so it is ended once the loop is idle.
        Dim idle As EventHandler =
            Sub()
                If frm.IsDisposed Then
                    ctx.MainForm = Nothing
                    ctx.ExitThread()
                End If
            End Sub
        AddHandler Application.Idle, idle
        Application.Run(ctx)
        RemoveHandler Application.Idle, idle
    End Sub

    Public Const gstrPGMID As String = "MT1242"
    Public gstrName As String = "部門マスター"
    Public gstrVER As String = "Ver 1.0"
    Public gstrAPL_PATH As String

    '初期設定
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer

    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint処理タイプ As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gstrSysADDR As String
    Public gstrSysNM As String
    Public gstrSysTel As String

    'キーの色
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Plum
    Public gcolFＣＳＶ As Color = Color.Black

    '帳票
    Public gHeaderTitle As String
    Public gstrPrinterNm As String
    ''' <summary>mFrmRptPrint: 1 show, 2 print, 3 PDF.</summary>
    Public gintPrintType As Integer
    Public gdtbMain As New DataTable

    '値引設定
    Public gintBumon() As Integer = {}
    Public gdecNRitu As Decimal
    Public gintS_Date As Integer
    Public gintE_Date As Integer

    '画面定義
    Public gudt項目Data(23) As Frmプリント範囲.udt項目Data
    Public gudtチェックボックス項目Data(2) As Frmプリント範囲.udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As Frmプリント範囲.udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As Frmプリント範囲.udt帳票ヘッダー項目Data
    Public gudtCommandData(5) As Frmプリント範囲.udtCommandData

    Public gobjCommDB As New clsCommDB.clsCommDB
    Public gobjBumon As New clsBUMON.clsBUMON
    Public gobjSystm As New clsSYSTM.clsSYSTM
    Public gobjTenpo As New clsTENPO
    Public gobjTanto As New clsTANTO
    Public gobjSyohn As New clsSYOHN
    Public gobjKyaku As New clsKYAKU
    Public gobjSNAME As New clsSNAME
    Public gobj日付管理 As New cls日付管理
    Public gFrmMs_Get As New FrmMs_Get
    Public gFrmモニター明細 As New Frmモニター明細
    Public gFrmプリント範囲 As New Frmプリント範囲.Frmプリント範囲

    Public Sub DisposeObj(ByVal obj As IDisposable)
        If obj IsNot Nothing Then
            obj.Dispose()
        End If
    End Sub
End Module

' The parts of the larger system that every program is handed at start. This program only gives
' them the shared connection, the common object or the calendar settings; none of its jobs uses them.
Public Class clsTENPO
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.clsCommDB
End Class

Public Class clsTANTO
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.clsCommDB
End Class

Public Class clsSYOHN
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.clsCommDB
End Class

Public Class clsKYAKU
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.clsCommDB
End Class

Public Class clsSNAME
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.clsCommDB
End Class

Public Class cls日付管理
    Public mint週開始 As Integer
    Public mint期首 As Integer
    Public mint締日 As Integer
End Class

Public Class FrmMs_Get
    Public mcnnMate As OracleConnection
End Class

Public Class Frmモニター明細
    Public gcnnMate As OracleConnection
End Class
