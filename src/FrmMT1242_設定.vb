''' <summary>
''' 画面表示項目修正: the lines of the screen-definition file, one row a field, saved back in
''' Shift_JIS in the shape mFrmMT1242 reads at its next start. Closing without 保存 changes nothing.
''' </summary>
Public Class FrmMT1242_設定
    Inherits Form

    Friend grd定義 As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False}
    Friend btn保存 As New Button With {.Text = "保存", .Dock = DockStyle.Bottom, .Height = 32}
    Private btn閉じる As New Button With {.Text = "閉じる", .Dock = DockStyle.Bottom, .Height = 32, .DialogResult = DialogResult.Cancel}
    ''' <summary>
    ''' Built once, when the form is made, from the definition-file name that gFrmプリント範囲 holds.
    ''' </summary>
    Private mstrFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
    ''' <summary>
    ''' The same serializer reads and writes, so the saved file keeps the XmlData shape.
    ''' </summary>
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmMT1242.XmlData))
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    Public Sub New()
        Text = "画面表示項目修正"
        ClientSize = New Size(1000, 640)
        StartPosition = FormStartPosition.CenterScreen
        CancelButton = btn閉じる
        grd定義.Columns.Add("項目", "項目")
        grd定義.Columns.Add("定義", "定義")
        grd定義.Columns(0).ReadOnly = True
        grd定義.Columns(0).Width = 160
        grd定義.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Controls.AddRange({grd定義, btn保存, btn閉じる})
        Dim objData As Object
        ' A missing or unreadable file throws from New, before the form is ever shown.
        Using sr As New System.IO.StreamReader(mstrFile, Shift_JIS)
            objData = serializer.Deserialize(sr)
        End Using
        For Each fld As Reflection.FieldInfo In GetType(mFrmMT1242.XmlData).GetFields
            ' One row for each public field, in GetFields order; column 0 keeps the field name,
            ' which save uses to find the field again.
            grd定義.Rows.Add(fld.Name, fld.GetValue(objData))
        Next
        AddHandler btn保存.Click, AddressOf btn保存_Click
    End Sub

    Private Sub btn保存_Click(sender As Object, e As EventArgs)
        ' XmlData is a structure, so it is held boxed as ValueType; SetValue then changes this one
        ' box instead of a passing copy.
        Dim objData As ValueType = New mFrmMT1242.XmlData
        For Each row As DataGridViewRow In grd定義.Rows
            ' Every field is set again from the grid, so no value from the file read at start is
            ' carried over.
            GetType(mFrmMT1242.XmlData).GetField(row.Cells(0).Value).SetValue(objData, row.Cells(1).Value)
        Next
        ' False replaces the whole file; 閉じる skips all of this, leaving the file untouched.
        Using sw As New System.IO.StreamWriter(mstrFile, False, Shift_JIS)
            serializer.Serialize(sw, objData)
        End Using
        Close()
    End Sub
End Class
