' Runs a department discount-rate change screen whose work all happens inside the modal gFrmプリント範囲
' dialog. Load starts the common layer gobjCommDB, opens the Oracle connection and hands it and
' gobjCommDB to the shared helper objects. It then copies the startup settings into globals and
' builds the screen tables from a Shift_JIS XML definition, writing a default file when none
' exists. Shown wires the dialog's events to this form's handlers, sets up its header and function
' keys, and blocks in ShowDialog. F12 collects the target departments and writes one rate and date
' range to each inside a single transaction, then logs; F5 to F8 fetch department rows for a class
' range, sort them, and preview, print, save as PDF or write CSV. FormClosed copies the staff
' number and last CSV folder into the settings object, closes the connection if Load opened it,
' and clears the globals.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms.Form
Imports System.Data
Imports System.Data.OracleClient
Imports clsBUMON
Imports clsCommDB
Imports clsSYSTM
Imports Frmプリント範囲

''' <summary>
''' Load prepares the shared state and Shown hands control to gFrmプリント範囲, whose callbacks arrive in
''' the gFrmプリント範囲_ handlers below; closing this form after the dialog returns runs the FormClosed
''' cleanup.
''' </summary>
Public Class mFrmMT1242

    ''' <summary>
    ''' The field starts as a new, unopened connection, so the first Load opens the
    ''' shared connection and this field is replaced by it.
    ''' </summary>
    Private mcnnmate As New OracleConnection
    ''' <summary>
    ''' Begun afresh on each F12 run in Fnc部門値引実行, passed to gobjBumon for the department updates,
    ''' and committed or rolled back before that method returns.
    ''' </summary>
    Private mtrnOracle As OracleTransaction
    ''' <summary>
    ''' Set True only when Load opened the connection through pfcDBOpen; FormClosed closes
    ''' gobjCommDB.mcnnMate only in that case.
    ''' </summary>
    Private mblnDBOpen As Boolean

    ''' <summary>
    ''' Relative to the startup folder: subXml_画面定義_Read prefixes gstrAPL_PATH, while Shown passes
    ''' this relative form on to the dialog.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\MT1242_部門値引率即変更.xml"
    ''' <summary>
    ''' Full path built in subXml_画面定義_Read; the same path is read when the file exists and written
    ''' by subXML_NoFile when it does not.
    ''' </summary>
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' The same Shift_JIS encoding is used to read and write the definition file so the
    ''' Japanese labels round-trip unchanged.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Each member holds one whole comma-separated definition line, split later by
    ''' subXml_to_項目Data. Element 0 of every line is a placeholder, so the data fields start at
    ''' index 1. Members declared with Dim in a Structure are public, which lets XmlSerializer write
    ''' and read them as child elements.
    ''' </summary>
    Public Structure XmlData
        Dim Xml名称 As String
        Dim Xmlタイトル As String
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String
        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String
        Dim Xml得意先 As String
        Dim Xml担当者 As String
        Dim Xmlクラス As String
        Dim Xml委託 As String
        Dim Xmlレポート As String
        Dim Xmlレジ As String
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        Dim Xml年月日 As String
        Dim Xml年月日２ As String
        Dim Xml年月日３ As String
        Dim Xml年月日４ As String
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xmlラジオ3 As String
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String
        Dim Xmlプリンター As String
    End Structure

    ''' <summary>
    ''' Filled either from the XML file or by subXML_NoFile; subXml_to_項目Data parses it, and Shown
    ''' reads Xmlプリンター from it again for the header.
    ''' </summary>
    Public mXml画面定義 As New XmlData
    ''' <summary>
    ''' One serializer instance serves both the read in subXml_画面定義_Read and the default write in
    ''' subXML_NoFile, so file and default share the XmlData layout.
    ''' </summary>
    Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))

    ''' <summary>
    ''' Row count of the last fetch in Fncデータ取得実行; a zero there stops the preview, print, PDF and
    ''' CSV paths.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0

    'テキストボックス
    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer
    ''' <summary>
    ''' Raw command-line arguments captured in Load; subXml_to_項目Data splits them on commas into
    ''' gudtCommandData slots 1 to 5.
    ''' </summary>
    Private mstrCommand As String
    ''' <summary>
    ''' Item number of the last focus event seen by gFrmプリント範囲_Got. It starts at 0, and Got acts
    ''' only when the number changes, so focusing the department item twice in a row opens the
    ''' department selection once.
    ''' </summary>
    Private mintBakGot_e As Integer

    Private mblnBumonFree_Get As Boolean = False
    Private mblnMakerFree_Get As Boolean = False
    Private mblnkisetFree_Get As Boolean = False

    ''' <summary>
    ''' Runs when this form closes, after the dialog returns or after F1. The staff number is
    ''' formatted to five digits, so 42 becomes "00042", and the level to one digit, and all three
    ''' values are set before psb共通終了 is called while the connection is still open.
    ''' </summary>
    Private Sub mFrmMT1242_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        gobjCommDB.psb共通終了()

        ' Only a connection opened by Load through pfcDBOpen is closed here, as recorded in
        ' mblnDBOpen.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If

        ' After these assignments any handler that reaches these globals finds Nothing;
        ' gFrmプリント範囲_Lost checks for that case before it touches the dialog.
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjSyohn = Nothing
        gobjKyaku = Nothing
        gobjSNAME = Nothing
        gFrmMs_Get = Nothing
        gFrmモニター明細 = Nothing
        gFrmプリント範囲 = Nothing
    End Sub

    ''' <summary>
    ''' Order matters: the common layer must start before pfcDBOpen, the connection must exist
    ''' before it is handed to the helpers and before gobjSystm reads the system master, and the XML
    ''' definition must be parsed before Shown builds the dialog from gudt項目Data.
    ''' </summary>
    Private Sub mFrmMT1242_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        gstrAPL_PATH = System.Windows.Forms.Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH
        ' End stops the whole process at once, so no Closing or FormClosed code runs on this path.
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        ' On success the field is replaced by gobjCommDB.mcnnMate, so the transaction begun in
        ' Fnc部門値引実行 runs on the very connection object the helpers receive below.
        If mcnnmate.State = ConnectionState.Closed Then
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            Else
                'Oracle インスタンス退避
                mcnnmate = gobjCommDB.mcnnMate
                mblnDBOpen = True
            End If
        Else
            gobjCommDB.mcnnMate = mcnnmate
            mblnDBOpen = False
        End If

        ' Every helper and the dialog hold the same connection object, so their commands share one
        ' session and gobjBumon can run inside mtrnOracle.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKyaku.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrmモニター明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        ' gobjSystm and gFrmMs_Get receive only the connection, not gobjCommDB; the dialog gets
        ' gobjCommDB separately just below.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKyaku.mobjcommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB

        ' gintSTART_Date and gintSTART_Time are overwritten from the local clock as Load ends, so
        ' the date defaults of a new screen follow the PC clock rather than the database date.
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        ' Settings are copied once at start; of these, glngIni担当者, gintIni担当Level and
        ' gstrIniCSV_WRITE_PATHLast are the ones FormClosed writes back into Xml初期設定.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示
        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        ' subXml_to_項目Data splits the whole command line on commas. The first value is the processing
        ' type in subCommand_処理.
        mstrCommand = Command()

        ' subXml_画面定義_Read closes the form when the definition cannot be read; this check stops
        ' Load before the system master read in that case.
        Call subXml_画面定義_Read()
        If IsDisposed Then
            Exit Sub
        End If

        '店舗範囲設定
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME
        gstrSysADDR = gobjSystm.mudtSYSTM(0).mstrADDR1.Trim & gobjSystm.mudtSYSTM(0).mstrADDR2.Trim
        gstrSysNM = gobjSystm.mudtSYSTM(0).mstrNM
        gstrSysTel = gobjSystm.mudtSYSTM(0).mstrTEL
        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日
        ' Produces an eight-digit integer in yyyyMMdd order, shown on a new screen as 0000/00/00.
        gintSTART_Date = CInt(Format(Now, "yyyyMMdd"))
        gintSTART_Time = CInt(Format(Now, "HHmmss"))

    End Sub

    ''' <summary>
    ''' The screen's whole life runs inside this handler. ShowDialog at its end blocks, all work is
    ''' in the dialog event handlers wired below, and the host closes when the dialog returns.
    ''' </summary>
    Private Sub FrmMT1242_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
        ' Mono raises Shown even when Load closed the form.
        If IsDisposed Then
            Exit Sub
        End If
        With gFrmプリント範囲
            ' Each dialog event is routed to the handler of matching name on this form; they run
            ' while ShowDialog below is blocked, so all screen work happens inside that call.
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            AddHandler .Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got
            AddHandler .Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg

            .mstr画面定義_File = mstr画面定義_File
            ReDim .gudtCommandData(gudtCommandData.Length)
            ' Arrays are reference types, so after this assignment the dialog and this form work
            ' on the same array. Changes made by either side, such as the check set below, are seen by both.
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            ' Memo1 of slot 0 is the title line's text field; in the default definition it is the
            ' title padded with spaces, which TrimEnd removes. The window text drops both
            ' full-width and half-width spaces, and the CSV and PDF file names use the same
            ' stripped form.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            .CntHP.mcntHP_Init()

            ' Slots 0 to 8 carry the title, gstrName, gstrVER and the shop, terminal and staff
            ' numbers; slot 11 is set only when the XML names a printer, so an empty Xmlプリンター
            ' leaves it as mcntHP_Init left it.
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrName
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If

            .CntHP.mcntHP_Disp()

            ' Key indexes here are the same numbers gFrmプリント範囲_Out receives: 1 ends, 5 shows, 6
            ' prints, 7 writes PDF, 8 writes CSV, 12 runs the change and 17 opens the settings
            ' dialog. Index 17 is labelled "F5 " and index 13 "F1 ".
            .CntFP.mcntFP_Init()

            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(1) = True
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black

            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red

            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示

            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字

            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ

            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(9) = False
            .CntFP.mcntFPstrL_NAME(9) = "F9"
            .CntFP.mcntFPstrB_NAME(9) = "再分析"
            .CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(12) = False
            .CntFP.mcntFPstrL_NAME(12) = "F12"
            .CntFP.mcntFPstrB_NAME(12) = "実行"
            .CntFP.mcntFPcolBColor(12) = Color.White
            .CntFP.mcntFPcolFColor(12) = Color.Black

            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray
            .CntFP.mcntFPcolFColor(13) = Color.Black

            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black

            ' Fkey is first copied from the table, drawn once, then overridden below. F9 is the
            ' only key here left at its table value of False.
            For intI As Integer = 1 To 24
                .Fkey(intI) = .CntFP.mcntFPintF_FUNC(intI)
            Next intI

            Call .CntFP.cntsubFP_Disp(1)

            .mblnChk_Cancel = False

            ' Redrawing with "00000" replaces the earlier "####0" text, so staff 42 shows as
            ' "00042" instead of "42".
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' These flags are set after the first draw from the table, so F3, F12, F13 and F17,
            ' drawn with table flag False, are still switched on in Fkey before subFkey_Function
            ' is called.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(12) = True
            .Fkey(13) = True
            .Fkey(17) = True

            Call .subFkey_Function()

            ' Must follow subXml_to_項目Data, which has already filled gudtCommandData from the
            ' command line.
            Call subCommand_処理()

            .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True

            .gblnSNAME_Home_get = True

            .ShowDialog()

            ' Reached only after ShowDialog returns; closing the host then runs FormClosed, which
            ' ends the common layer and clears the globals.
            Me.Close()
        End With
    End Sub

    ''' <summary>
    ''' An empty first argument gives type 0. Otherwise Val reads the leading number, so "2" and
    ''' "2x" both give 2 and "x" gives 0.
    ''' </summary>
    Private Sub subCommand_処理()
        '処理タイプ
        If gudtCommandData(1).mstrCommand = "" Then
            gint処理タイプ = 0
        Else
            gint処理タイプ = CInt(Val(gudtCommandData(1).mstrCommand))
        End If
    End Sub

    'Xml画面定義
    Private Sub subXml_画面定義_Read()

        ' The relative path mstr画面定義_File is appended to the startup path. The same path is
        ' passed to the dialog in Shown.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        ' The reader is closed on both the success and the failure path. Because subXml_to_項目Data
        ' runs inside the Try, a line with too few commas or a non-numeric field also lands in the
        ' Catch, which shows message 90 and closes the form.
        If System.IO.File.Exists(mstrXml画面定義_File) = True Then
            Dim srShift_JIS As New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                mXml画面定義 = CType(serializer.Deserialize(srShift_JIS), XmlData)
                srShift_JIS.Close()
                Call subXml_to_項目Data()
            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                srShift_JIS.Close()
                Me.Close()
                Exit Sub
            End Try
        Else

            ' The default definition is written to disk before parsing, so the next start reads it
            ' from the file.
            Call subXML_NoFile()

            Call subXml_to_項目Data()

        End If


    End Sub

    ''' <summary>
    ''' Each item line follows the column names in Xml名称: placeholder, label, flag, key, position X
    ''' and Y, index, tab stop, home, order, note flag, note text, text flag, initial From and To,
    ''' maximum bytes, copy flag and two memo fields. Xml名称 itself is never parsed.
    ''' </summary>
    Private Sub subXML_NoFile()

        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"

        ' Field 17 of this line becomes gudt項目Data(0).mstrMemo1, the screen title used in Shown
        ' and in the CSV and PDF names.
        mXml画面定義.Xmlタイトル = "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,部門値引率一括変更                                             ,                  ,"
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0000,003,0220,0110,0000,0000,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,日付範囲*:     ,0001,001,0220,0200,0002,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000088888888,0000000010,00000000,範囲日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0001,005,0220,0460,0004,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        ' Flag 0010 converts to 10, which makes Fnc設定内容_Get take the dialog's department selection
        ' list and makes fnc実行条件チェック require a department name label.
        mXml画面定義.Xml部門 = "Dummy,部門*:      　 ,0010,006,0220,0150,0001,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0300,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0220,0350,0000,0000,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,顧客*:       ,0000,012,0220,0210,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000001,9999999999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,ランク設定 :   ,0000,019,0220,0480,0000,0000,0999,00001,0001,　　                  ,000000001,0000000000070,0000000000090,0000000002,00000000,ＡＢランクの累積構成比を設定してください。　             　　　,                  ,"
        ' This line fills slot 14, the rate item. Its flag is 0001, so the text flag "000000000"
        ' is kept as 0; the 0 to 99.99 range of the rate box is set in gFrmプリント範囲_Disp_New_Go, not
        ' from the InitTo field here.
        mXml画面定義.Xmlレポート = "Dummy,値引率 :   ,0001,015,0220,0250,0003,0001,0999,00001,0000,対象在庫　　          ,000000000,0000000000000,0000000099999,0000000005,00000000,値引率を設定してください。　０－９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' Slot 16 keeps its initial values as text, so the blank InitFrom and the letter InitTo
        ' are never converted to numbers.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,会社*:   　　,0000,021,0220,0220,0000,0000,1391,00001,0000,会社　　　            ,000000001,0000000000000,0000000009999,0000000003,00000001,会社番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,船名*:   　　,0000,021,0220,0270,0000,0000,1392,00001,0000,船名　                ,000000001,0000000000000,0000000009999,0000000003,00000001,船名番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,部署*:     　　,0000,021,0220,0320,0000,0000,1393,00001,0000,部署　　              ,000000001,0000000000000,0000000009999,0000000001,00000001,部署番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        mXml画面定義.Xml年月日 = "Dummy,  仕入期間*: ,0000,001,0220,0215,0000,0000,0900,00001,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,仕入対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        ' Checkbox lines: field 1 flag, 2 group label, 3 to 6 location and size, then eight groups
        ' of flag, x, y and label at fields 7 to 38, with a trailing empty field 39.
        mXml画面定義.Xmlチェック1 = "Dummy,1,出力範囲  　,200,425,650,100,0,100,024,取置中　,0,250,024,引渡済み,0,400,024,取消済み,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        ' The full-width space before Dummy only affects field 0, which is never read.
        mXml画面定義.Xmlラジオ1 = "　Dummy,0,縦軸項目　　,820,100,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"
        mXml画面定義.Xmlラジオ2 = "　Dummy,0,期間指定    ,010,100,200,300,1,040,040,日 次   ,1,040,080,週      ,1,040,120,月　次  ,1,040,160,４半期  ,1,040,200,年　次  ,1,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"

        ' The first seven names of header A are the CSV title row, in the same order as the seven
        ' data columns written by fncCSV_Write_Item. Keep the two lists in step.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,分類,分類名称,部門,部門名称,値引率,開始日付,終了日付,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        ' Headers B to D are parsed into slots 2 to 4 of gudt帳票ヘッダー項目Data; the CSV title row in
        ' this form reads slot 1 only.
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,行,商品,部門,名称,売上個数,単価,金額,税区分,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,合計数量,合計金額,入金１,金額１,入金２,金額２,入金３,金額３,入金４,金額４,入金５,金額５,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' An empty printer leaves header slot 11 unset in Shown.
        mXml画面定義.Xmlプリンター = ""

        ' False opens the file for overwrite rather than append, using the Shift_JIS encoding
        ' shared with the reader.
        Dim swShift_JIS As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(swShift_JIS, mXml画面定義)
        swShift_JIS.Close()

    End Sub

    ''' <summary>
    ''' The slot each line fills is fixed here, and other code addresses items by these numbers:
    ''' slot 0 is the title, slot 6 departments, slot 14 the rate and slot 16 the text-valued item.
    ''' Reordering these calls would move definitions to different items.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        Dim strData() As String

        gudt項目Data(0).mintHome = 14
        'Xmlタイトル
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)
        '店舗コード
        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, 1)
        '基準年月
        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, 2)
        ' 日付範囲
        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, 3)
        ' 大分類
        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, 4)
        ' 分類
        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, 5)
        '部門
        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, 6)
        '仕入先
        strData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strData, 7)
        'メーカー
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, 8)
        '商品
        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, 9)
        '顧客
        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, 10)
        '担当者
        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, 11)
        'クラス種別
        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, 12)
        'ランク設定
        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, 13)
        '値引率
        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, 14)
        'レジ番号
        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, 15)

        '品番
        strData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strData, 16)
        '会社
        strData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strData, 17)
        '船名
        strData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strData, 18)
        '部署
        strData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strData, 19)

        ' 年月日
        strData = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strData, 20)
        ' 年月日
        strData = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strData, 21)
        ' 年月日
        strData = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strData, 22)
        ' 年月日
        strData = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strData, 23)

        ' チェックボックス
        strData = Split(mXml画面定義.Xmlチェック1, ",")
        ' Checkbox groups are stored at 1 and 2, radio groups at 1 to 3 and header rows at 1 to 4;
        ' index 0 of those arrays is not filled here.
        Call subチェックボックス定義変換処理(strData, 1)
        ' チェックボックス
        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, 2)

        'ラジオボックス
        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, 3)

        ' 帳票ヘッダー項目定義
        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 3)
        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 4)

        gstrPrinterNm = mXml画面定義.Xmlプリンター

        'Command項目定義
        strData = Split(mstrCommand, ",")
        ' With no arguments Command returns an empty string, Split gives a single empty element,
        ' slot 1 becomes empty and subCommand_処理 sets type 0.
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)

    End Sub

    ''' <summary>
    ''' Numeric and flag fields convert implicitly from text, so "024" becomes 24, a flag "1"
    ''' becomes True and "0" False; only the labels are trimmed. A line with fewer than 39 fields
    ''' fails at the first missing index.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        Dim aa As Integer
        aa = intI

        gudtチェックボックス項目Data(aa).mintFlag = strData(1)
        gudtチェックボックス項目Data(aa).mstrGbxNm = strData(2)
        gudtチェックボックス項目Data(aa).mintLocationX = strData(3)
        gudtチェックボックス項目Data(aa).mintLocationY = strData(4)
        gudtチェックボックス項目Data(aa).mintSizeWidth = strData(5)
        gudtチェックボックス項目Data(aa).mintSizeHeight = strData(6)
        gudtチェックボックス項目Data(aa).mblnchkNm1Flag = strData(7)
        gudtチェックボックス項目Data(aa).mintchkNm1_X = strData(8)
        gudtチェックボックス項目Data(aa).mintchkNm1_Y = strData(9)
        gudtチェックボックス項目Data(aa).mstrchkNm1 = strData(10).Trim
        gudtチェックボックス項目Data(aa).mblnchkNm2Flag = strData(11)
        gudtチェックボックス項目Data(aa).mintchkNm2_X = strData(12)
        gudtチェックボックス項目Data(aa).mintchkNm2_Y = strData(13)
        gudtチェックボックス項目Data(aa).mstrchkNm2 = strData(14).Trim
        gudtチェックボックス項目Data(aa).mblnchkNm3Flag = strData(15)
        gudtチェックボックス項目Data(aa).mintchkNm3_X = strData(16)
        gudtチェックボックス項目Data(aa).mintchkNm3_Y = strData(17)
        gudtチェックボックス項目Data(aa).mstrchkNm3 = strData(18).Trim
        gudtチェックボックス項目Data(aa).mblnchkNm4Flag = strData(19)
        gudtチェックボックス項目Data(aa).mintchkNm4_X = strData(20)
        gudtチェックボックス項目Data(aa).mintchkNm4_Y = strData(21)
        gudtチェックボックス項目Data(aa).mstrchkNm4 = strData(22).Trim
        gudtチェックボックス項目Data(aa).mblnchkNm5Flag = strData(23)
        gudtチェックボックス項目Data(aa).mintchkNm5_X = strData(24)
        gudtチェックボックス項目Data(aa).mintchkNm5_Y = strData(25)
        gudtチェックボックス項目Data(aa).mstrchkNm5 = strData(26).Trim
        gudtチェックボックス項目Data(aa).mblnchkNm6Flag = strData(27)
        gudtチェックボックス項目Data(aa).mintchkNm6_X = strData(28)
        gudtチェックボックス項目Data(aa).mintchkNm6_Y = strData(29)
        gudtチェックボックス項目Data(aa).mstrchkNm6 = strData(30).Trim
        gudtチェックボックス項目Data(aa).mblnchkNm7Flag = strData(31)
        gudtチェックボックス項目Data(aa).mintchkNm7_X = strData(32)
        gudtチェックボックス項目Data(aa).mintchkNm7_Y = strData(33)
        gudtチェックボックス項目Data(aa).mstrchkNm7 = strData(34).Trim
        gudtチェックボックス項目Data(aa).mblnchkNm8Flag = strData(35)
        gudtチェックボックス項目Data(aa).mintchkNm8_X = strData(36)
        gudtチェックボックス項目Data(aa).mintchkNm8_Y = strData(37)
        gudtチェックボックス項目Data(aa).mstrchkNm8 = strData(38).Trim
    End Sub

    ''' <summary>
    ''' Same field layout as the checkbox lines, stored into the radio table at the group index
    ''' given by the caller.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        Dim aa As Integer
        aa = intI

        gudtラジオボックス項目Data(aa).mintFlag = strData(1)
        gudtラジオボックス項目Data(aa).mstrGbxNm = strData(2)
        gudtラジオボックス項目Data(aa).mintLocationX = strData(3)
        gudtラジオボックス項目Data(aa).mintLocationY = strData(4)
        gudtラジオボックス項目Data(aa).mintSizeWidth = strData(5)
        gudtラジオボックス項目Data(aa).mintSizeHeight = strData(6)
        gudtラジオボックス項目Data(aa).mblnchkNm1Flag = strData(7)
        gudtラジオボックス項目Data(aa).mintchkNm1_X = strData(8)
        gudtラジオボックス項目Data(aa).mintchkNm1_Y = strData(9)
        gudtラジオボックス項目Data(aa).mstrchkNm1 = strData(10).Trim
        gudtラジオボックス項目Data(aa).mblnchkNm2Flag = strData(11)
        gudtラジオボックス項目Data(aa).mintchkNm2_X = strData(12)
        gudtラジオボックス項目Data(aa).mintchkNm2_Y = strData(13)
        gudtラジオボックス項目Data(aa).mstrchkNm2 = strData(14).Trim
        gudtラジオボックス項目Data(aa).mblnchkNm3Flag = strData(15)
        gudtラジオボックス項目Data(aa).mintchkNm3_X = strData(16)
        gudtラジオボックス項目Data(aa).mintchkNm3_Y = strData(17)
        gudtラジオボックス項目Data(aa).mstrchkNm3 = strData(18).Trim
        gudtラジオボックス項目Data(aa).mblnchkNm4Flag = strData(19)
        gudtラジオボックス項目Data(aa).mintchkNm4_X = strData(20)
        gudtラジオボックス項目Data(aa).mintchkNm4_Y = strData(21)
        gudtラジオボックス項目Data(aa).mstrchkNm4 = strData(22).Trim
        gudtラジオボックス項目Data(aa).mblnchkNm5Flag = strData(23)
        gudtラジオボックス項目Data(aa).mintchkNm5_X = strData(24)
        gudtラジオボックス項目Data(aa).mintchkNm5_Y = strData(25)
        gudtラジオボックス項目Data(aa).mstrchkNm5 = strData(26).Trim
        gudtラジオボックス項目Data(aa).mblnchkNm6Flag = strData(27)
        gudtラジオボックス項目Data(aa).mintchkNm6_X = strData(28)
        gudtラジオボックス項目Data(aa).mintchkNm6_Y = strData(29)
        gudtラジオボックス項目Data(aa).mstrchkNm6 = strData(30).Trim
        gudtラジオボックス項目Data(aa).mblnchkNm7Flag = strData(31)
        gudtラジオボックス項目Data(aa).mintchkNm7_X = strData(32)
        gudtラジオボックス項目Data(aa).mintchkNm7_Y = strData(33)
        gudtラジオボックス項目Data(aa).mstrchkNm7 = strData(34).Trim
        gudtラジオボックス項目Data(aa).mblnchkNm8Flag = strData(35)
        gudtラジオボックス項目Data(aa).mintchkNm8_X = strData(36)
        gudtラジオボックス項目Data(aa).mintchkNm8_Y = strData(37)
        gudtラジオボックス項目Data(aa).mstrchkNm8 = strData(38).Trim
    End Sub

    ''' <summary>
    ''' Numeric fields arrive zero-padded, so "0003" becomes 3. The text flag is kept only when the
    ''' flag is 1: the date line has flag 0001 and keeps 1, while the shop line has flag 0000 and
    ''' gets 0 although its text flag reads 1. Label, note and memo text are stored untrimmed.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        Dim aa As Integer
        aa = intI

        gudt項目Data(aa).mstrName = strData(1)
        gudt項目Data(aa).mintFlag = strData(2)
        gudt項目Data(aa).mintKey = strData(3)
        gudt項目Data(aa).mintPosX = strData(4)
        gudt項目Data(aa).mintPosY = strData(5)
        gudt項目Data(aa).mintIndex = strData(6)
        gudt項目Data(aa).mintTabStop = strData(7)
        gudt項目Data(aa).mintHome = strData(8)
        gudt項目Data(aa).mintOrder = strData(9)
        gudt項目Data(aa).mintNoteFlag = strData(10)
        gudt項目Data(aa).mstrNoteContents = strData(11)
        If gudt項目Data(aa).mintFlag = 1 Then
            gudt項目Data(aa).mintToTxtFlag = strData(12)
        Else
            gudt項目Data(aa).mintToTxtFlag = 0
        End If
        ' Only slot 16 stores its range as strings, and only InitTo is trimmed, so InitFrom keeps
        ' any spaces from the file.
        If intI = 16 Then
            gudt項目Data(aa).mstrInitFrom = strData(13)
            gudt項目Data(aa).mstrInitTo = strData(14).Trim
        Else
            gudt項目Data(aa).mlngInitFrom = strData(13)
            gudt項目Data(aa).mlngInitTo = strData(14)
        End If
        gudt項目Data(aa).mintNnsMaxByte = strData(15)
        gudt項目Data(aa).mintCopyFlag = strData(16)
        gudt項目Data(aa).mstrMemo1 = strData(17)
        gudt項目Data(aa).mstrMemo2 = strData(18)
    End Sub

    ''' <summary>
    ''' Up to five arguments go to slots 1 to 5, argument 0 into slot 1. "2,A" sets slot 1 to "2"
    ''' and slot 2 to "A" and leaves slots 3 to 5 unchanged; a sixth argument is ignored.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intI As Integer

        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Fields 1 to 30 are copied verbatim without trimming, so each header line must split into at
    ''' least 31 elements.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        Dim aa As Integer
        aa = intI

        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm1 = strData(1)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm2 = strData(2)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm3 = strData(3)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm4 = strData(4)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm5 = strData(5)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm6 = strData(6)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm7 = strData(7)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm8 = strData(8)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm9 = strData(9)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm10 = strData(10)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm11 = strData(11)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm12 = strData(12)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm13 = strData(13)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm14 = strData(14)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm15 = strData(15)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm16 = strData(16)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm17 = strData(17)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm18 = strData(18)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm19 = strData(19)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm20 = strData(20)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm21 = strData(21)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm22 = strData(22)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm23 = strData(23)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm24 = strData(24)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm25 = strData(25)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm26 = strData(26)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm27 = strData(27)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm28 = strData(28)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm29 = strData(29)
        gudt帳票ヘッダー項目Data(aa).mstrHeaderNm30 = strData(30)
    End Sub

    '   サブ画面用
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)

        Select Case e

        End Select

    End Sub

    ''' <summary>
    ''' Raised when the dialog starts: redraws the title slot and puts focus on the shop From box.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()

        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_Disp()
            .txt店舗From.Focus()
        End With

    End Sub

    ''' <summary>
    ''' New display: the rate box takes two decimals within 0 to 99.99 shown as "#0.00", both date
    ''' boxes show gintSTART_Date through the mask "0000/00/00", so an eight-digit yyyyMMdd value
    ''' appears as yyyy/MM/dd, and focus goes to the department From box.
    ''' </summary>
    Public Sub gFrmプリント範囲_Disp_New_Go()

        With gFrmプリント範囲
            .txtレポートFrom.NnsDecimal = 2
            .txtレポートFrom.NnsMinValue = 0
            .txtレポートFrom.NnsMaxValue = 99.99D
            .txtレポートFrom.NnsFormat = "#0.00"
            .txt日付From.Text = Format(gintSTART_Date, "0000/00/00")
            .txt日付To.Text = Format(gintSTART_Date, "0000/00/00")
            .txt部門From.Focus()
        End With

    End Sub

    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e

            End Select
        End With

    End Sub

    ''' <summary>
    ''' Returns at once when gFrmプリント範囲 is Nothing, as it is after FormClosed. mblnChk_Cancel is
    ''' reset after every focus loss, so a cancel set by the dialog affects only the next one.
    ''' </summary>
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

        If gFrmプリント範囲 Is Nothing = True Then
            Exit Sub
        End If

        With gFrmプリント範囲

            If .mblnChk_Cancel = False Then
                Select Case e

                End Select
            End If

            .mblnChk_Cancel = False
        End With

    End Sub

    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)

        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select

    End Sub

    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)

        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select

    End Sub

    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)

        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select

    End Sub

    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)

        Select Case e

            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select

    End Sub

    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)

        Select Case e

            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select

    End Sub

    ''' <summary>
    ''' For e = 102, marked as the department item, the dialog's free department selection opens.
    ''' Because mintBakGot_e holds the last e, it opens again only after focus has moved to another
    ''' item.
    ''' </summary>
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)
        If mintBakGot_e <> e Then
            mintBakGot_e = e

            With gFrmプリント範囲
                Select Case e
                    Case 102
                        '      部門指定
                        Call .Sub部門自由選択()

                End Select
            End With
        End If
    End Sub

    ''' <summary>
    ''' Collects the targets with Fnc設定内容_Get, then for each department sets the rate and date range
    ''' on row 0 of gobjBumon, runs the update and the send-file step, all inside one transaction; a
    ''' failed department makes it return False.
    ''' </summary>
    Private Function Fnc部門値引実行() As Boolean
        Dim blnRtn As Boolean = True
        Dim intI As Integer

        ' The message is drawn and the footer refreshed before the loop, since the loop runs on
        ' the UI thread and a normal repaint would wait until it ends.
        gFrmプリント範囲.CntFP.mcntFPstrMsg = "設定変更処理中です。"
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()

        If Fnc設定内容_Get() = True Then
            ' The transaction is opened on mcnnmate, which is the same connection object handed to
            ' gobjBumon in Load. It is then passed to gobjBumon so that every department update in
            ' the loop below runs inside this one transaction. OracleClient commands on a
            ' connection with an open transaction must carry that transaction.
            mtrnOracle = mcnnmate.BeginTransaction
            gobjBumon.mtrnOracle = mtrnOracle

            Dim intJ As Integer
            Dim intMaxRecCnt As Integer

            With gFrmプリント範囲
                ' The progress bar gets the department count as maximum and each department's
                ' 1-based position, e.g. 3 of 8.
                intMaxRecCnt = gintBumon.Length
                .CntFP.mcntFPintPbar(0) = intMaxRecCnt
                .CntFP.mcntFPintPbar(1) = 1
                .CntFP.cntsubFP_Disp(6)
                For intI = 0 To intMaxRecCnt - 1
                    .CntFP.mcntFPintPbar(1) = intI + 1
                    .CntFP.cntsubFP_Disp(6)
                    With gobjBumon
                        .mintKaisya = gintIni会社
                        'マスタ有効フラグ設定
                        For intJ = 0 To 50
                            .mbln有効(intJ) = False
                        Next intJ
                        '更新する項目を設定
                        .mbln有効(20) = True
                        .mbln有効(21) = True
                        .mbln有効(22) = True
                        '部門構造体クリア
                        .sub部門_Clear_All()
                        With .mudtBUMON(0)
                            .mintKAISYA = gintIni会社        '会社
                            .mintCD = gintBumon(intI)        '部門コード
                            ' Every department gets the same rate and range, read once by
                            ' Fnc設定内容_Get.
                            .mdecNBRITU = gdecNRitu
                            .mintNBSDATE = gintS_Date
                            .mintNBEDATE = gintE_Date
                            .mintTNMTNO = gintIni端末
                            .mstrPGMID = gstrPGMID                'プログラムＩＤ
                        End With
                        ' The first failed update or send step stops the loop. blnRtn then stays
                        ' False, so the transaction is rolled back and no log line is written.
                        If .FncSQL_write_Exec_No(.fncBUMON_変更) = False Then
                            blnRtn = False
                            Exit For
                        End If

                        ' The send-file step is keyed by the object's own mintKaisya and mintCd,
                        ' set again here for the department just updated.
                        .mintKaisya = gintIni会社        '会社
                        .mintCd = gintBumon(intI)        '部門コード

                        If .Fnc送信部門ファイル処理(1) = False Then
                            blnRtn = False
                            Exit For
                        End If

                    End With
                Next intI

                ' The footer shows the loop result before the commit or rollback below runs.
                If blnRtn = True Then
                    .CntFP.mcntFPstrMsg = "設定変更終了しました。"
                Else
                    .CntFP.mcntFPstrMsg = "設定変更できませんでした。"
                End If
                .CntFP.cntsubFP_Disp(5)
                .CntFP.Refresh()
            End With

            ' Commit and logging happen only when every department succeeded; otherwise every
            ' change is rolled back. With an empty gintBumon the loop does not run and the commit
            ' carries no changes.
            If blnRtn = True Then

                mtrnOracle.Commit()

                ' One log line per department, written only after the commit. For department 12
                ' with rate 5 it contains ",部門 :12," and ",値引率 :5.00," with both dates as
                ' yyyy/MM/dd.
                For intI = 0 To intMaxRecCnt - 1
                    ' The staff number is taken from the dialog's glngIni担当者, not from the global.
                    ' The global is only updated from the dialog on F1 (gFrmプリント範囲_Out).
                    gobjCommDB.psbログ出力(gstrPGMID & ",部門 :" & Format(gintBumon(intI), "#0") & ",開始日付 :" & Format(gintS_Date, "0000/00/00") & ",終了日付 :" & Format(gintE_Date, "0000/00/00") & ",値引率 :" & Format(gdecNRitu, "#0.00") & ",を部門マスターに値引率変更登録しました。,担当者:" & CStr(gFrmプリント範囲.glngIni担当者))
                Next intI
            Else
                mtrnOracle.Rollback()
            End If
        End If

        Return blnRtn

    End Function

    ''' <summary>
    ''' Fills gintBumon and the shared rate and dates. With flag 10 or 11 the codes come from the
    ''' dialog's selection list, with any other non-zero flag from a department range query, and
    ''' with flag 0 gintBumon stays empty. Returns False only when the range query succeeds with no
    ''' rows.
    ''' </summary>
    Private Function Fnc設定内容_Get() As Boolean
        Dim blnRtn As Boolean = True
        Dim intI As Integer
        Dim intMaxRecCnt As Integer
        Dim intGcnt As Integer = -1

        Dim dtbBumon As DataTable
        Dim dtrBumon As DataRow

        intMaxRecCnt = gFrmプリント範囲.gFrm部門選択.mintBumon_Max


        dtbBumon = New DataTable
        ' ReDim to -1 makes a zero-length array, so a pass that finds nothing leaves Length 0 and
        ' the update loop runs no times.
        ReDim gintBumon(-1)

        With gFrmプリント範囲
            If gudt項目Data(6).mintFlag <> 0 Then            '　入力項目=0：未入力

                '     部門指定
                Select Case gudt項目Data(6).mintFlag
                    Case 10, 11         '部門指定
                        intMaxRecCnt = gFrmプリント範囲.gFrm部門選択.mintBumon_Max
                        For intI = 0 To intMaxRecCnt - 1
                            If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).blnBSEL Then        '部門の選択フラグ
                                ' intGcnt starts at -1, so the first selected entry lands at index
                                ' 0 and each further one grows the array by one, keeping list
                                ' order.
                                intGcnt = intGcnt + 1
                                ReDim Preserve gintBumon(intGcnt)
                                gintBumon(intGcnt) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).intCd
                            End If
                        Next
                    Case Else
                        gobjBumon.mintKaisya = gintIni会社        '会社
                        dtbBumon.Clear()
                        ' The four leading bounds are fixed at 0 and 9999; only the last two come
                        ' from the dialog's department From and To boxes.
                        If gobjBumon.FncBUMON_DataTable_Get_1(dtbBumon, 0, 9999, 0, 9999, CInt(.txt部門From.Text), CInt(.txt部門To.Text)) = True Then
                            intMaxRecCnt = dtbBumon.Rows.Count
                            If intMaxRecCnt = 0 Then
                                .CntFP.mcntFPstrMsg = "対象部門が設定されていません。"
                                .CntFP.cntsubFP_Disp(5)
                                blnRtn = False
                            Else

                                For intI = 0 To intMaxRecCnt - 1
                                    dtrBumon = dtbBumon.Rows(intI)
                                    ReDim Preserve gintBumon(intI)
                                    ' Codes are taken in the table's row order from column BUMON.
                                    gintBumon(intI) = dtrBumon("BUMON")
                                Next intI

                            End If
                        End If
                End Select
            End If

            ' The date boxes hold "yyyy/MM/dd" text as formatted on a new screen. Removing the slashes
            ' gives the eight-digit yyyyMMdd integer stored on the department row.
            gintS_Date = CInt(Replace(.txt日付From.Text, "/", ""))
            gintE_Date = CInt(Replace(.txt日付To.Text, "/", ""))
            ' The rate box is limited to 0.00–99.99 with two decimals on a new screen. CDec keeps those
            ' decimals, e.g. "5.00" becomes 5.00.
            gdecNRitu = CDec(.txtレポートFrom.Text)

        End With

        ' dtbBumon is released on every path before returning.
        DisposeObj(dtbBumon)

        Return blnRtn

    End Function

    '************************************************
    '**    Ｃｓｖ書出
    '************************************************
    Private Sub subＣＳＶ書出処理()

        Dim strReSult As String
        Dim intRtn As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With

        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
        ' Setting 1 starts the save dialog in the last used folder. That folder is recorded at
        ' below only after the whole file was written, and saved to settings in FormClosed.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        ' The default name is the stripped title, an underscore, the program id and ".csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
        gobjCommDB.pfcCSV_Write_Main()

        strReSult = gobjCommDB.mstrCSV_Write_File_Name
        intRtn = gobjCommDB.mintCSV_Write_Status
        If intRtn = 0 Then
            'CSVファイル書き込み
            If fncCSV_Write_Head() = True Then
                If fncCSV_Write_Item() = True Then
                    With gobjCommDB
                        If .FncGET_MSG(27, 27) = True Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With

                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    ' The last folder is recorded only when the header, the title row and every
                    ' data row were written.
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                End If
            End If

        Else
            ' The PDF path maps statuses 1 and 2 to messages 22 and 23 instead, so the two tables
            ' differ by one.
            If intRtn = 1 Then
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            ElseIf intRtn = 2 Then
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first line is the stripped title with the program id in parentheses. This call passes
    ''' False as the second argument and every later CSV write in this form passes True. On success
    ''' it goes on to the title row; any failure shows message 20 and returns False.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim blnRtn As Boolean
        Dim strData As String

        strData = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbNewLine

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strData) = True Then
            If fncCSV_Write_Title() = True Then
                blnRtn = True
            Else
                blnRtn = False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            blnRtn = False
        End If

        Return blnRtn

    End Function

    ''' <summary>
    ''' The seven names come from header A in slot 1; each is followed by a comma, so the row ends
    ''' with a trailing comma just like the data rows.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean
        Dim strData As String
        strData = ""

        '項目名称のセット
        strData = strData & gudt帳票ヘッダー項目Data(1).mstrHeaderNm1 & ","
        strData = strData & gudt帳票ヘッダー項目Data(1).mstrHeaderNm2 & ","
        strData = strData & gudt帳票ヘッダー項目Data(1).mstrHeaderNm3 & ","
        strData = strData & gudt帳票ヘッダー項目Data(1).mstrHeaderNm4 & ","
        strData = strData & gudt帳票ヘッダー項目Data(1).mstrHeaderNm5 & ","
        strData = strData & gudt帳票ヘッダー項目Data(1).mstrHeaderNm6 & ","
        strData = strData & gudt帳票ヘッダー項目Data(1).mstrHeaderNm7 & ","

        'データのセット
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
            'ファイル書き込み
            Return True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes one line per row of gdtbMain in the GRUP, CD order set by Fncデータ取得実行. The first
    ''' failed write shows message 20, stops the loop and returns False.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean
        Dim intI As Integer
        Dim intMaxRecCnt As Integer
        Dim rowData As DataRow

        Dim strData As String
        strData = ""
        '        gdtbMain 格納中身------------------------------------------------------------------
        '        GRUP =mdtrTarget(COL_分類)
        '        BNM  =mdtrTarget(COL_分類名称)
        '        CD   =mdtrTarget(COL_部門)
        '        NM   =mdtrTarget(COL_部門名称)
        '        NBRITU =mdtrTarget(COL_値引率)
        '        NBSDATE =mdtrTarget(COL_開始日付)
        '        NBEDATE =mdtrTarget(COL_終了日付)
        '------------------------------------------------------------------------------------------

        intI = 0
        'データのセット
        intMaxRecCnt = gdtbMain.Rows.Count
        fncCSV_Write_Item = True

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = intMaxRecCnt
            .CntFP.mcntFPintPbar(1) = intI
        End With

        While intI < intMaxRecCnt
            rowData = gdtbMain.Rows(intI)

            'データのセット
            strData = ""

            ' Codes use "###0", so 7 prints as "7"; the rate uses "###0.00", so 5 prints as "5.00"
            ' and 12.5 as "12.50"; dates use "00000000", keeping eight digits. Names are trimmed.
            strData = strData & Format(CInt(rowData("GRUP")), "###0") & ","
            strData = strData & CStr(rowData("BNM")).Trim & ","
            strData = strData & Format(CInt(rowData("CD")), "###0") & ","
            strData = strData & CStr(rowData("NM")).Trim & ","
            strData = strData & Format(CDec(rowData("NBRITU")), "###0.00") & ","
            strData = strData & Format(CInt(rowData("NBSDATE")), "00000000") & ","
            strData = strData & Format(CInt(rowData("NBEDATE")), "00000000") & ","

            ' Progress shows the 1-based row number against the row count set before the loop.
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intI + 1
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            'データのセット
            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
                'ファイル書き込み
            Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With

                fncCSV_Write_Item = False
                Exit While
            End If

            intI += 1
        End While
    End Function

    Private Function FncCSV_Write(ByVal strData As String) As Boolean
        FncCSV_Write = True

        'データのセット
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
            'ファイル書き込み
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If

    End Function

    ' 実行処理
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)

        Dim Fprintforward As New mFrmRptPrint

        With gFrmプリント範囲
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            Select Case e

                ' The settings dialog is modal; the footer is redrawn after it closes.
                Case 17     'F5:設定
                    '画面表示項目修正処理
                    Dim Frm設定 As New FrmMT1242_設定
                    Frm設定.ShowDialog()
                    Frm設定 = Nothing
                    Call .CntFP.cntsubFP_Disp(1)
                ' The dialog's staff number is copied to the global before closing, so FormClosed
                ' writes the current staff member back to the settings.
                Case 1     'F1:処理終了
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()

                ' The change runs only when the dialog has no input error and, for flag 10 or 11,
                ' a department name is shown.
                Case 12     'F12:実行
                    If fnc実行条件チェック() = True Then

                        If Fnc部門値引実行() = True Then

                        End If
                    End If

                Case 5     'F5:表示
                    If fnc実行条件チェック_Print() = True Then
                        If Fncデータ取得実行() = True Then
                            gintPrintType = 1
                            Fprintforward.ShowDialog()
                            Fprintforward = Nothing
                        End If
                    End If

                ' Message 24 is drawn and the footer refreshed before the modal report opens, and
                ' message 25 replaces it after the report closes.
                Case 6     'F6:即印字
                    If fnc実行条件チェック_Print() = True Then
                        If Fncデータ取得実行() = True Then
                            gintPrintType = 2
                            With gobjCommDB
                                If .FncGET_MSG(24, 24) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With

                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            gFrmプリント範囲.CntFP.Refresh()
                            Fprintforward.ShowDialog()
                            Fprintforward = Nothing

                            With gobjCommDB
                                If .FncGET_MSG(25, 25) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With

                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        End If
                    End If

                ' The save dialog follows the data fetch, and the report opens in mode 3 only when
                ' subPDFFile_Out returns status 0. When the fetch fails the footer message is
                ' cleared.
                Case 7     'F7:PDF
                    If fnc実行条件チェック_Print() = True Then
                        If Fncデータ取得実行() = True Then
                            'PDFファイル作成
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            If subPDFFile_Out() = 0 Then
                                gintPrintType = 3
                                Fprintforward.ShowDialog()
                                Fprintforward = Nothing
                            End If
                        Else
                            With gobjCommDB
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If


                ' Writes the CSV from the sorted gdtbMain produced by the fetch just before.
                Case 8     'F8:CSV
                    If fnc実行条件チェック_Print() = True Then
                        If Fncデータ取得実行() = True Then
                            'データ書き込み処理
                            Call subＣＳＶ書出処理()
                        End If
                    End If

            End Select
        End With

        e = Nothing
    End Sub

    ''' <summary>
    ''' F12 check: an input error flagged by the dialog shows message 17. With flag 10 or 11 an
    ''' empty department name label blocks the run; a String compared to Nothing with = counts as
    ''' empty, so "" matches.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean
        Dim blnRtn As Boolean = True
        With gFrmプリント範囲
            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                blnRtn = False
            ElseIf gudt項目Data(6).mintFlag = 10 Or gudt項目Data(6).mintFlag = 11 Then
                If .lbl部門NmFrom.Text = Nothing Then
                    .CntFP.mcntFPstrMsg = "対象部門が設定されていません。"
                    .CntFP.cntsubFP_Disp(5)
                    blnRtn = False
                End If
            End If
        End With

        Return blnRtn
    End Function

    ''' <summary>
    ''' Output paths check only the dialog's error flag; no department is required.
    ''' </summary>
    Private Function fnc実行条件チェック_Print() As Boolean
        Dim blnRtn As Boolean = True
        With gFrmプリント範囲
            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                blnRtn = False
            End If
        End With

        Return blnRtn
    End Function

    ''' <summary>
    ''' Reuses the CSV save settings on gobjCommDB with a PDF filter, always starting in
    ''' gstrIniPDF_PATH rather than a last-used folder. Status 0 shows message 29, 1 shows 22, 2
    ''' shows 23 and any other 20; the caller continues only on 0.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer
        Dim strReSult As String
        Dim intRtn As Integer
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        gobjCommDB.pfcCSV_Write_Main()

        strReSult = gobjCommDB.mstrCSV_Write_File_Name
        intRtn = gobjCommDB.mintCSV_Write_Status


        If intRtn = 0 Then
            With gobjCommDB
                If .FncGET_MSG(29, 29) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With

            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ElseIf intRtn = 1 Then
            With gobjCommDB
                If .FncGET_MSG(22, 22) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ElseIf intRtn = 2 Then
            With gobjCommDB
                If .FncGET_MSG(23, 23) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End If

        Return intRtn

    End Function

    ''' <summary>
    ''' Reads the class range from the dialog, fetches rows for the company into gdtbMain through
    ''' gobjBumon, then replaces gdtbMain with a copy sorted by GRUP then CD. The progress bar has
    ''' two steps: 1 before the fetch and 2 after sorting.
    ''' </summary>
    Private Function Fncデータ取得実行() As Boolean
        Dim blnRtn As Boolean = True
        Dim strOrder部門 As String = "GRUP , CD "                       '並べ替える順番
        Dim intS分類Cd As Integer
        Dim intE分類Cd As Integer

        Dim dtbSort As DataTable                                        '並べ替え用のデーターテーブル
        Dim dvwSort As DataView                                         '並べ替え用のデーターテーブル
        Dim drvSort As DataRowView                                      '並べ替え用のデーターテーブル

        dtbSort = New DataTable

        With gFrmプリント範囲
            ' The text converts implicitly to Integer, so "0012" gives 12.
            intS分類Cd = .txt分類From.Text
            intE分類Cd = .txt分類To.Text

            .CntFP.mcntFPintPbar(0) = 2
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)

            With gobjCommDB
                If .FncGET_MSG(37, 37) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With

            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            gdtbMain.Clear()
            With gobjBumon
                .mintKaisya = gintIni会社        '会社

                .FncBUMON_BUNRI_Get(gdtbMain, intS分類Cd, intE分類Cd)

            End With

            ' Sorting goes through the DefaultView; Clone copies only the schema, and ImportRow
            ' copies each row in view order. Rows (GRUP 2, CD 5), (1, 9), (1, 3) end up as (1, 3),
            ' (1, 9), (2, 5).
            dvwSort = gdtbMain.DefaultView

            'データテーブルを整理

            'データビューの並び順を設定
            dtbSort = gdtbMain.Clone                                    '元のデータテーブルと同じ構造にする

            'データビューの並び順を設定
            dvwSort.Sort = strOrder部門

            'データビューから変換後のデータテーブルへデータを移す。
            For Each drvSort In dvwSort
                dtbSort.ImportRow(drvSort.Row)
            Next
            gdtbMain.Clear()
            ' gdtbMain is global, so later readers such as fncCSV_Write_Item see the sorted table.
            gdtbMain = dtbSort

            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            mdecRec_Cnt = gdtbMain.Rows.Count

            ' No rows: message 15 in a box, focus back to the class From box, progress reset to 0
            ' and False returned, so no output starts.
            If mdecRec_Cnt = 0 Then
                With gobjCommDB
                    If .FncGET_MSG(15, 15) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                .txt分類From.Focus()
                .CntFP.mcntFPintPbar(1) = 0
                .CntFP.cntsubFP_Disp(6)
                Return False
            End If
        End With

        Return blnRtn
    End Function
End Class
