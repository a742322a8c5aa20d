Imports System.Drawing.Printing
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

''' <summary>
''' The price-change report of gdtbMain, landscape A4. Each page is drawn once onto a Bitmap, and
''' that Bitmap goes onto the preview (gintPrintType 1), the printer (2) and the PDF (3) alike.
''' </summary>
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

#Region "メンバー定義"
    ''' <summary>
    ''' A4 landscape in hundredths of an inch (11.69 x 8.27 inches). These are the same units as the
    ''' printer Graphics in PrintPage, so one set of drawing coordinates serves the page images, the
    ''' printer and the preview.
    ''' </summary>
    Private Const mintPageW As Integer = 1169            'A4 横 (1/100 インチ)
    Private Const mintPageH As Integer = 827
    ''' <summary>
    ''' The page images are drawn 1.5 times finer than the page units. For example, CInt rounds 1169
    ''' x 1.5 = 1753.5 to 1754 and 827 x 1.5 = 1240.5 to 1240 (to even), so each Bitmap is 1754 x
    ''' 1240.
    ''' </summary>
    Private Const msngScale As Single = 1.5F             'Bitmap の画素 / (1/100 インチ)
    ''' <summary>
    ''' With rows 16 apart from y 130, the 40th row starts at 130 + 39 x 16 = 754 and ends at 770,
    ''' which is still inside the 827 page height.
    ''' </summary>
    Private Const mintRows As Integer = 40               '1頁の明細行数
    Private Const mintTop As Integer = 130               '明細の開始位置
    Private Const mintRowH As Integer = 16

    ' Left edge and width of the 18 columns; numbers are drawn to the right.
    Private ReadOnly mintColX() As Integer = {22, 62, 152, 192, 272, 372, 522, 562, 632, 672, 737, 802, 857, 912, 947, 1002, 1057, 1092}
    ''' <summary>
    ''' Each column's text box runs from mintColX to mintColX + mintColW. The last column ends at
    ''' 1092 + 55 = 1147, the same right edge as the ruled lines.
    ''' </summary>
    Private ReadOnly mintColW() As Integer = {38, 88, 38, 78, 98, 148, 38, 68, 38, 63, 63, 53, 53, 33, 53, 53, 33, 55}
    ''' <summary>
    ''' Indexed like the arrays from fncHeader_Get and fncRow_Get. The codes and amounts are
    ''' right-aligned; the names, the JAN description, the start date and the flag are left-aligned.
    ''' </summary>
    Private ReadOnly mblnColRight() As Boolean = {True, False, True, False, True, False, True, False, True, True, True, True, True, True, True, True, True, False}

    ''' <summary>
    ''' Holds one Bitmap per page, filled by subPage_Make before any output and disposed in
    ''' FormClosed.
    ''' </summary>
    Private mbmpPage As New List(Of Bitmap)
    ''' <summary>
    ''' The next page for PrintPage. BeginPrint resets it, so every print run, the preview's own
    ''' rendering included, starts at page 1.
    ''' </summary>
    Private mintPrintPage As Integer
    Private WithEvents mprdDoc As New PrintDocument
    Private mppcPreview As New PrintPreviewControl
    Private mnudPage As New NumericUpDown
#End Region

#Region "コンストラクタ"
    Public Sub New()
        Me.Text = "価格変更確認表"
        Me.ClientSize = New Size(1000, 700)
        Me.StartPosition = FormStartPosition.CenterScreen

        Dim pnlTool As New Panel With {.Dock = DockStyle.Top, .Height = 36}
        Dim lblPage As New Label With {.Text = "頁", .Location = New Point(10, 9), .AutoSize = True}
        mnudPage.SetBounds(50, 6, 70, 24)
        mnudPage.Minimum = 1
        Dim btnClose As New Button With {.Text = "閉じる", .Location = New Point(140, 4), .Size = New Size(90, 28)}
        AddHandler btnClose.Click, Sub() Me.Close()
        ' The up-down counts pages from 1, while StartPage counts from 0.
        AddHandler mnudPage.ValueChanged, Sub() mppcPreview.StartPage = CInt(mnudPage.Value) - 1
        pnlTool.Controls.AddRange(New Control() {lblPage, mnudPage, btnClose})

        mppcPreview.Dock = DockStyle.Fill
        ' Without this, AutoZoom would override the Zoom set in Shown.
        mppcPreview.AutoZoom = False
        Me.Controls.Add(mppcPreview)
        Me.Controls.Add(pnlTool)

        With mprdDoc.DefaultPageSettings
            .Landscape = True
            .Margins = New Margins(0, 0, 0, 0)
        End With
    End Sub
#End Region

#Region "Shown"
    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        ' The pages are drawn before the Select because all three outputs read mbmpPage.
        Call subPage_Make()
        Select Case gintPrintType
            Case 1
                ' Mono's preview draws a landscape page upright, so the preview gets a paper as
                ' wide as A4 is long.
                mprdDoc.DefaultPageSettings.Landscape = False
                ' With Landscape off, this is a portrait paper 1169 wide and 827 high, so the
                ' upright preview still shows the whole landscape image.
                mprdDoc.DefaultPageSettings.PaperSize = New PaperSize("A4", mintPageW, mintPageH)
                ' subPage_Make always makes at least one page, so Maximum never falls below the
                ' Minimum of 1.
                mnudPage.Maximum = mbmpPage.Count
                ' One page at a time, zoomed to the preview's width less its scroll bar and its
                ' padding of 8 on each side; the rest scrolls. Only Mono shows Rows + 1 rows of
                ' pages and takes Rows = 0; .NET Framework keeps its default of 1.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then mppcPreview.Rows = 0
                ' VB's / divides as Double, so the zoom is not truncated to 0. For example, a
                ' client width of 1000 with a 17-pixel scroll bar gives (1000 - 17 - 16) / 1169 ≈
                ' 0.83.
                mppcPreview.Zoom = (mppcPreview.ClientSize.Width - SystemInformation.VerticalScrollBarWidth - 16) / mintPageW
                ' Assigned last, because setting the Document makes the preview render it with the
                ' paper and zoom already in place.
                mppcPreview.Document = mprdDoc
            Case 2
                ' A blank or all-space name leaves the default printer.
                If gstrPrinterNm.Trim <> "" Then mprdDoc.PrinterSettings.PrinterName = gstrPrinterNm.Trim
                ' This replaces the default WinForms controller, which shows a printing-progress
                ' dialog.
                mprdDoc.PrintController = New StandardPrintController
                mprdDoc.Print()
                ' The form closes only after Print returns, because closing disposes the page
                ' Bitmaps that PrintPage draws.
                Me.Close()
            Case 3
                ' The PDF is written to the path held in gobjCommDB.mstrCSV_Write_File_Name.
                Call subPDF_Write(gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select
    End Sub

    Private Sub mFrmRptPrint_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Runs after every kind of output, including the immediate print and the PDF, since both
        ' close the form.
        For Each bmp As Bitmap In mbmpPage
            bmp.Dispose()
        Next
    End Sub
#End Region

#Region "頁作成"
    ''' <summary>
    ''' Draws every page of gdtbMain, in its order, onto its own Bitmap.
    ''' </summary>
    Private Sub subPage_Make()
        ' Ceiling division, with a floor of one page. For example, 81 rows give (81 + 39) \ 40 = 3
        ' pages, and 0 rows still give one page with headings only.
        Dim intPages As Integer = Math.Max(1, (gdtbMain.Rows.Count + mintRows - 1) \ mintRows)
        ' Taken once, so every page shows the same time.
        Dim strDate As String = Format(Now, "yyyy/MM/dd HH:mm")
        Dim strHead() As String = fncHeader_Get()

        ' Pixel-sized fonts are scaled by the transform set below. The body font of 9 page units
        ' becomes 13.5 pixels on the Bitmap.
        Using fntTitle As New Font("IPAGothic", 20, FontStyle.Bold, GraphicsUnit.Pixel),
              fntBody As New Font("IPAGothic", 9, GraphicsUnit.Pixel),
              pen As New Pen(Color.Black, 1)

            For intPage As Integer = 1 To intPages
                Dim bmp As New Bitmap(CInt(mintPageW * msngScale), CInt(mintPageH * msngScale))
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    ' After this, all coordinates are page units (1/100 inch), not Bitmap pixels.
                    g.ScaleTransform(msngScale, msngScale)
                    g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

                    g.DrawString(gHeaderTitle, fntTitle, Brushes.Black, New RectangleF(0, 30, mintPageW, 30),
                                 New StringFormat With {.Alignment = StringAlignment.Center})
                    g.DrawString(strDate, fntBody, Brushes.Black, 22, 50)
                    ' The page number is right-aligned within 900 to 1147, ending at the same
                    ' right edge as the ruled lines.
                    g.DrawString(intPage & " / " & intPages & " 頁", fntBody, Brushes.Black,
                                 New RectangleF(900, 50, 247, 16), New StringFormat With {.Alignment = StringAlignment.Far})

                    ' The column headings sit at y 100, between the rules at 96 and 118; detail
                    ' rows start below, at mintTop.
                    subRow_Draw(g, fntBody, strHead, 100)
                    g.DrawLine(pen, 22, 96, 1147, 96)
                    g.DrawLine(pen, 22, 118, 1147, 118)

                    ' This page's slice of gdtbMain. For example, with 81 rows, page 2 covers i =
                    ' 40 to Min(80, 81) - 1 = 79, and page 3 covers only i = 80.
                    For i As Integer = (intPage - 1) * mintRows To Math.Min(intPage * mintRows, gdtbMain.Rows.Count) - 1
                        ' i Mod 40 gives the slot on the page. For example, i = 41 is drawn at 130
                        ' + 1 x 16 = 146.
                        subRow_Draw(g, fntBody, fncRow_Get(gdtbMain.Rows(i)), mintTop + (i Mod mintRows) * mintRowH)
                    Next
                End Using
                mbmpPage.Add(bmp)
            Next
        End Using
    End Sub

    Private Sub subRow_Draw(ByVal g As Graphics, ByVal fnt As Font, ByVal strValue() As String, ByVal intY As Integer)
        ' Expects at least 18 values; both callers pass exactly 18.
        For c As Integer = 0 To 17
            ' NoWrap with character trimming cuts over-long text at the column width instead of
            ' wrapping it into the next row.
            Dim sfm As New StringFormat With {.Alignment = If(mblnColRight(c), StringAlignment.Far, StringAlignment.Near),
                                              .Trimming = StringTrimming.Character, .FormatFlags = StringFormatFlags.NoWrap}
            g.DrawString(strValue(c), fnt, Brushes.Black, New RectangleF(mintColX(c), intY, mintColW(c), mintRowH), sfm)
        Next
    End Sub

    Private Function fncHeader_Get() As String()
        ' Takes the first 18 of the 30 names in element 1 of the header data.
        With gudt帳票ヘッダー項目Data(1)
            Return {.mstrHeaderNm1, .mstrHeaderNm2, .mstrHeaderNm3, .mstrHeaderNm4, .mstrHeaderNm5, .mstrHeaderNm6,
                    .mstrHeaderNm7, .mstrHeaderNm8, .mstrHeaderNm9, .mstrHeaderNm10, .mstrHeaderNm11, .mstrHeaderNm12,
                    .mstrHeaderNm13, .mstrHeaderNm14, .mstrHeaderNm15, .mstrHeaderNm16, .mstrHeaderNm17, .mstrHeaderNm18}
        End With
    End Function

    ''' <summary>
    ''' The 18 values of a row, as the CSV writes them.
    ''' </summary>
    Private Function fncRow_Get(ByVal drowData As DataRow) As String()
        Dim strFlag As String = ""
        ' Any FLAG other than 0 or 1 leaves the last column blank.
        Select Case CInt(drowData("FLAG"))
            Case 0
                strFlag = "未実行"
            Case 1
                strFlag = "実行済み"
        End Select
        ' Each row runs two name queries, one for the store and one for the department. STRDATE,
        ' an 8-digit integer, is shown with slashes after its 4th and 6th digits.
        Return {Format(CInt(drowData("TENPO")), "0"), fncTenpo_Nm_Get(drowData("TENPO")),
                Format(CInt(drowData("BUMON")), "0"), fncBumon_Nm_Get(drowData("BUMON")),
                Format(CLng(drowData("JAN")), "0"), CStr(drowData("SNM")),
                Format(CInt(drowData("CD")), "0"), Format(CInt(drowData("STRDATE")), "0000/00/00"),
                Format(CInt(drowData("URITAX")), "0"), Format(CDec(drowData("DKIN")), "0.00"),
                Format(CDec(drowData("DKINS")), "0.00"), Format(CInt(drowData("UKIN")), "0"),
                Format(CInt(drowData("UKINS")), "0"), Format(CInt(drowData("TAXRATE1")), "0"),
                Format(CInt(drowData("UKIN_K2")), "0"), Format(CInt(drowData("UKINS_K2")), "0"),
                Format(CInt(drowData("TAXRATE2")), "0"), strFlag}
    End Function
#End Region

#Region "印刷・ＰＤＦ"
    Private Sub mprdDoc_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles mprdDoc.BeginPrint
        mintPrintPage = 0
    End Sub

    Private Sub mprdDoc_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles mprdDoc.PrintPage
        ' The Bitmap is stretched into the full 1169 x 827 page units, whatever its pixel size.
        e.Graphics.DrawImage(mbmpPage(mintPrintPage), New Rectangle(0, 0, mintPageW, mintPageH))
        mintPrintPage += 1
        ' Stops after the last Bitmap, so the printed page count equals mbmpPage.Count.
        e.HasMorePages = mintPrintPage < mbmpPage.Count
    End Sub

    ''' <summary>
    ''' Each page image as one landscape A4 page of the PDF file.
    ''' </summary>
    Private Sub subPDF_Write(ByVal strFile As String)
        Using pdfDoc As New PdfDocument
            For Each bmp As Bitmap In mbmpPage
                Dim pdfPage As PdfPage = pdfDoc.AddPage()
                ' A4 landscape in PdfSharp is 842 x 595 points, and the image fills it below.
                pdfPage.Size = PdfSharp.PageSize.A4
                pdfPage.Orientation = PdfSharp.PageOrientation.Landscape
                Using stmPng As New MemoryStream
                    ' The Bitmap goes through PNG in memory because XImage is loaded from a
                    ' stream. Position must go back to 0, or the read would start at the end of
                    ' the data.
                    bmp.Save(stmPng, Imaging.ImageFormat.Png)
                    stmPng.Position = 0
                    Using xg As XGraphics = XGraphics.FromPdfPage(pdfPage), ximg As XImage = XImage.FromStream(stmPng)
                        xg.DrawImage(ximg, 0, 0, pdfPage.Width.Point, pdfPage.Height.Point)
                    End Using
                End Using
            Next
            ' Saved once, after every page has been added.
            pdfDoc.Save(strFile)
        End Using
    End Sub
#End Region

End Class
