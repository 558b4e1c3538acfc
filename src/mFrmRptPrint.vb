''' <summary>
''' The department list of gdtbMain, by gintPrintType: 1 shows it in a preview, 2 prints it to
''' gstrPrinterNm (else the default printer), 3 writes it as a PDF to the file chosen for it.
''' Every page is drawn by fncPage描画, in 1/100 inch on an A4 page.
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    Private Const ROWS_PAGE As Integer = 45
    Private mintPage As Integer
    Private WithEvents mdoc As New Printing.PrintDocument

    Public Sub New()
        Text = gHeaderTitle
        ClientSize = New Size(900, 700)
        StartPosition = FormStartPosition.CenterScreen
        mdoc.DocumentName = gHeaderTitle
        mdoc.DefaultPageSettings.PaperSize = New Printing.PaperSize("A4", 827, 1169)
    End Sub

    Private Sub mFrmRptPrint_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Select Case gintPrintType
            Case 1
                Controls.Add(New PrintPreviewControl With {.Document = mdoc, .Dock = DockStyle.Fill, .Zoom = 0.75})
            Case 2
                If gstrPrinterNm <> "" Then
                    mdoc.PrinterSettings.PrinterName = gstrPrinterNm
                End If
                mdoc.Print()
                Close()
            Case 3
                subPDF出力(gobjCommDB.mstrCSV_Write_File_Name)
                Close()
        End Select
    End Sub

    Private Sub mdoc_BeginPrint(sender As Object, e As Printing.PrintEventArgs) Handles mdoc.BeginPrint
        mintPage = 0
    End Sub

    Private Sub mdoc_PrintPage(sender As Object, e As Printing.PrintPageEventArgs) Handles mdoc.PrintPage
        ' Mono's printer output places text in points whatever the page unit; there 1/100 inch is
        ' given as points scaled, which it follows for text and lines alike.
        If gintPrintType = 2 AndAlso Type.GetType("Mono.Runtime") IsNot Nothing Then
            e.Graphics.PageUnit = GraphicsUnit.Point
            e.Graphics.ScaleTransform(0.72, 0.72)
        End If
        e.HasMorePages = fncPage描画(e.Graphics, mintPage)
        mintPage += 1
    End Sub

    ''' <summary>Each page drawn onto a Bitmap, the pages written as one PDF.</summary>
    Private Sub subPDF出力(ByVal strFile As String)
        Using pdf As New PdfSharp.Pdf.PdfDocument
            Dim blnMore As Boolean = True
            Dim intPage As Integer = 0
            While blnMore
                ' 200 dots an inch: 1/100 inch doubled, fonts sized at 100 dpi and doubled with it.
                Using bmp As New Bitmap(1654, 2338), stm As New System.IO.MemoryStream
                    bmp.SetResolution(100, 100)
                    Using g As Graphics = Graphics.FromImage(bmp)
                        g.Clear(Color.White)
                        g.ScaleTransform(2, 2)
                        blnMore = fncPage描画(g, intPage)
                    End Using
                    bmp.Save(stm, Imaging.ImageFormat.Png)
                    Dim page As PdfSharp.Pdf.PdfPage = pdf.AddPage()
                    page.Size = PdfSharp.PageSize.A4
                    Using xg As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(page), img As PdfSharp.Drawing.XImage = PdfSharp.Drawing.XImage.FromStream(stm)
                        xg.DrawImage(img, 0, 0, page.Width.Point, page.Height.Point)
                    End Using
                End Using
                intPage += 1
            End While
            pdf.Save(strFile)
        End Using
    End Sub

    ''' <summary>Draws page intPage (from 0) of gdtbMain; True when more pages follow.</summary>
    Private Function fncPage描画(ByVal g As Graphics, ByVal intPage As Integer) As Boolean
        Dim intPages As Integer = Math.Max(1, Math.Ceiling(gdtbMain.Rows.Count / ROWS_PAGE))
        Dim intX() As Integer = {50, 110, 250, 310, 470, 550, 660}
        Using fnt As New Font("IPAGothic", 10), fntTitle As New Font("IPAGothic", 16, FontStyle.Bold)
            g.DrawString(gHeaderTitle, fntTitle, Brushes.Black, 300, 40)
            g.DrawString(gstrSysNM, fnt, Brushes.Black, 50, 90)
            g.DrawString(Format(Now, "yyyy/MM/dd") & "   " & (intPage + 1) & " / " & intPages & " 頁", fnt, Brushes.Black, 560, 90)
            With gudt帳票ヘッダー項目Data(1)
                Dim strHead() As String = {.mstrHeaderNm1, .mstrHeaderNm2, .mstrHeaderNm3, .mstrHeaderNm4, .mstrHeaderNm5, .mstrHeaderNm6, .mstrHeaderNm7}
                For intI As Integer = 0 To 6
                    g.DrawString(strHead(intI), fnt, Brushes.Black, intX(intI), 120)
                Next
            End With
            g.DrawLine(Pens.Black, 50, 138, 780, 138)
            For intR As Integer = intPage * ROWS_PAGE To Math.Min(gdtbMain.Rows.Count, (intPage + 1) * ROWS_PAGE) - 1
                Dim dtr As DataRow = gdtbMain.Rows(intR)
                Dim strCol() As String = {Format(CInt(dtr("GRUP")), "###0"), CStr(dtr("BNM")).Trim, Format(CInt(dtr("CD")), "###0"), CStr(dtr("NM")).Trim,
                    Format(CDec(dtr("NBRITU")), "###0.00"), Format(CInt(dtr("NBSDATE")), "0000/00/00"), Format(CInt(dtr("NBEDATE")), "0000/00/00")}
                For intI As Integer = 0 To 6
                    g.DrawString(strCol(intI), fnt, Brushes.Black, intX(intI), 145 + (intR - intPage * ROWS_PAGE) * 20)
                Next
            Next
        End Using
        Return intPage + 1 < intPages
    End Function
End Class
