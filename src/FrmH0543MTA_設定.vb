Imports System.Drawing.Printing
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The settings of this program: the printer that F6 prints on, kept as Xmlプリンター of the
''' screen definition file.
''' </summary>
Public Class FrmH0543MTA_設定
    Inherits System.Windows.Forms.Form

    Public cmbプリンター As New ComboBox
    Public btnOK As New Button
    Public btnCancel As New Button

    Public Sub New()
        Me.Text = "設定"
        Me.ClientSize = New Size(420, 120)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False

        Dim lbl As New Label With {.Text = "プリンター", .Location = New Point(12, 23), .AutoSize = True}
        cmbプリンター.SetBounds(100, 20, 300, 24)
        cmbプリンター.DropDownStyle = ComboBoxStyle.DropDownList
        btnOK.Text = "ＯＫ"
        btnOK.SetBounds(220, 70, 85, 30)
        btnCancel.Text = "キャンセル"
        btnCancel.SetBounds(315, 70, 85, 30)
        btnCancel.DialogResult = DialogResult.Cancel
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {lbl, cmbプリンター, btnOK, btnCancel})
        AddHandler btnOK.Click, AddressOf btnOK_Click

        ' The installed printers, with the current one chosen (the default one when none is set).
        For Each strPrinter As String In PrinterSettings.InstalledPrinters
            cmbプリンター.Items.Add(strPrinter)
        Next
        Dim strNow As String = gstrPrinterNm.Trim
        If strNow = "" Then strNow = New PrinterSettings().PrinterName
        cmbプリンター.SelectedItem = strNow
    End Sub

    ''' <summary>
    ''' Writes the chosen printer into the screen definition file, keeping its other records, and
    ''' shows it in the header.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        If cmbプリンター.SelectedItem Is Nothing Then Exit Sub
        Dim strPrinter As String = CStr(cmbプリンター.SelectedItem)
        Dim strFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        Dim shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim serializer As New XmlSerializer(GetType(mFrmH0543MTA.XmlData))
        Dim xml画面定義 As mFrmH0543MTA.XmlData

        Using reader As New StreamReader(strFile, shift_JIS)
            xml画面定義 = CType(serializer.Deserialize(reader), mFrmH0543MTA.XmlData)
        End Using
        xml画面定義.Xmlプリンター = strPrinter
        Using writer As New StreamWriter(strFile, False, shift_JIS)
            serializer.Serialize(writer, xml画面定義)
        End Using

        gstrPrinterNm = strPrinter
        gFrmプリント範囲.CntHP.mcntHP_NAME(11) = strPrinter
        gFrmプリント範囲.CntHP.mcntHP_Disp()
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
