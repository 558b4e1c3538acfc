''' <summary>
''' The common part every program of the system shares: the settings file, the database connection,
''' the database date, the message master, the log, and the CSV file dialog and writer.
''' </summary>
Public Class clsCommDB

    ''' <summary>
    ''' INI\初期設定.xml, Shift_JIS. XmlSerializer uses the field names as element names.
    ''' </summary>
    Public Structure Xml初期設定Data
        Dim Xml会社 As String
        Dim Xml店舗 As String
        Dim Xml名称 As String
        Dim Xml端末 As String
        Dim Xml端末名称 As String
        Dim Xml担当者 As String
        Dim Xml複数起動 As String
        Dim Xmlオラクル As String
        Dim XmlCSV_READ_PATH As String
        Dim XmlCSV_READ_PATHLast As String
        Dim XmlCSV_READ_Last As String
        Dim XmlCSV_WRITE_PATH As String
        Dim XmlCSV_WRITE_PATHLast As String
        Dim XmlCSV_WRITE_Last As String
        Dim XmlEXCEL_PATH As String
        Dim XmlPDF_PATH As String
        Dim XmlLOG_PATH As String
        Dim XmlLOG As String
        Dim Xml端末Level As String
        Dim Xml担当Level As String
        Dim XmlメンテMode As String
        Dim Xml実行チェック As String
        Dim XmlSuperPassWord As String
        Dim XmlPrintNo As String
        Dim Xml検索 As String
        Dim Xml処理店舗 As String
        Dim Xmlプリンター As String
        Dim Xml週開始曜日 As String
        Dim Xml下代表示 As String
        Dim XmlTotalPage As String
    End Structure

    Public Xml初期設定 As Xml初期設定Data
    Public mstrPATH As String
    Public mcnnMate As New OracleConnection
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String

    Public mstrCSV_Write_Title As String
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    Public mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String
    Public mintCSV_Write_Status As Integer

    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(Xml初期設定Data))

    Private ReadOnly Property mstr初期設定_File As String
        Get
            Return mstrPATH & "\INI\初期設定.xml"
        End Get
    End Property

    ''' <summary>Reads the settings file. False when it is missing or unreadable.</summary>
    Public Function pfc共通開始(ByVal objForm As Object) As Boolean
        Try
            Using sr As New System.IO.StreamReader(mstr初期設定_File, Shift_JIS)
                Xml初期設定 = CType(serializer.Deserialize(sr), Xml初期設定Data)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Writes Xml初期設定 back to the settings file.</summary>
    Public Sub psb共通終了()
        Using sw As New System.IO.StreamWriter(mstr初期設定_File, False, Shift_JIS)
            serializer.Serialize(sw, Xml初期設定)
        End Using
    End Sub

    Public Function pfcDBOpen() As Boolean
        Try
            mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The database's local date (yyyyMMdd) and time (HHmmss).</summary>
    Public Sub pfcGetSysdate()
        Dim dtb As New DataTable
        Dim cmd As New OracleCommand("SELECT TO_CHAR(LOCALTIMESTAMP, 'YYYYMMDD') AS D, TO_CHAR(LOCALTIMESTAMP, 'HH24MISS') AS T", mcnnMate)
        Call New OracleDataAdapter(cmd).Fill(dtb)
        If dtb.Rows.Count > 0 Then
            mintSYSDATE = CInt(dtb.Rows(0)("D"))
            mintSYSDATE_Time = CInt(dtb.Rows(0)("T"))
        End If
    End Sub

    ''' <summary>The messages numbered intFrom–intTo, the first into mstrMsg_1. False when none.</summary>
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        Dim dtb As New DataTable
        Dim cmd As New OracleCommand("SELECT MSG FROM M_MSG WHERE MSGNO BETWEEN :MSGFROM AND :MSGTO ORDER BY MSGNO", mcnnMate)
        cmd.Parameters.AddWithValue("MSGFROM", intFrom)
        cmd.Parameters.AddWithValue("MSGTO", intTo)
        Try
            Call New OracleDataAdapter(cmd).Fill(dtb)
        Catch ex As Exception
            Return False
        End Try
        If dtb.Rows.Count = 0 Then
            Return False
        End If
        mstrMsg_1 = CStr(dtb.Rows(0)("MSG"))
        Return True
    End Function

    ''' <summary>Appends a dated line to LOG_PATH\yyyyMMdd.log when XmlLOG is 1.</summary>
    Public Sub psbログ出力(ByVal strMsg As String)
        If Xml初期設定.XmlLOG <> "1" Then
            Exit Sub
        End If
        Dim strDir As String = System.IO.Path.Combine(mstrPATH, Xml初期設定.XmlLOG_PATH)
        System.IO.Directory.CreateDirectory(strDir)
        System.IO.File.AppendAllText(System.IO.Path.Combine(strDir, Format(Now, "yyyyMMdd") & ".log"), Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strMsg & vbNewLine, Shift_JIS)
    End Sub

    ''' <summary>
    ''' Asks for the file to write. mintCSV_Write_Status: 0 chosen, 1 cancelled, 2 the name does
    ''' not end in mstrCSV_Write_Filter_Chk.
    ''' </summary>
    Public Sub pfcCSV_Write_Main()
        Using dlg As New SaveFileDialog
            dlg.Title = mstrCSV_Write_Title
            dlg.InitialDirectory = mstrCSV_Write_Path
            dlg.FileName = mstrCSV_Write_Name
            dlg.Filter = mstrCSV_Write_Filter
            dlg.OverwritePrompt = False
            If dlg.ShowDialog() <> DialogResult.OK Then
                mintCSV_Write_Status = 1
                Exit Sub
            End If
            mstrCSV_Write_File_Name = dlg.FileName
            mstrCSV_Write_Path = System.IO.Path.GetDirectoryName(dlg.FileName)
            If dlg.FileName.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
                mintCSV_Write_Status = 0
            Else
                mintCSV_Write_Status = 2
            End If
        End Using
    End Sub

    ''' <summary>Writes strData as a line, in Shift_JIS; a new file when blnAppend is False.</summary>
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
        Try
            Using sw As New System.IO.StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                sw.WriteLine(strData)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
