''' <summary>
''' The About box: Dallaza.Product's name and image, the program's version and the company's
''' address, phone, fax, e-mail and web site.
''' </summary>
Public Class FInfo
    Inherits System.Windows.Forms.Form

    Private Const DTXT_INFO_FNAME As String = "About"
    Private Const DTXT_INFO_VERSION As String = "Version {0}"
    Private Const DTXT_INFO_PHONE As String = "Phone: {0}"
    Private Const DTXT_INFO_FAX As String = "Fax: {0}"
    Private Const DTXT_INFO_EMAIL As String = "E-mail: {0}"
    Private Const DTXT_INFO_WWW As String = "Web: {0}"

    Friend picProduct As New PictureBox
    Friend lblInfo As New Label
    Friend WithEvents btnOk As New Button

    Public Sub New()
        MyBase.New()
        Dim dict As Dallaza.Dictionary.Dictionary = FMain.Dictionary
        Text = dict.GetText("TXT_INFO_FNAME", DTXT_INFO_FNAME)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(400, 230)
        picProduct.SetBounds(10, 10, 100, 100)
        picProduct.SizeMode = PictureBoxSizeMode.Zoom
        picProduct.Image = Dallaza.Product.ProductImage
        lblInfo.SetBounds(120, 10, 270, 170)
        lblInfo.Text = String.Join(vbCrLf, New String() {
            Dallaza.Product.ProductName,
            String.Format(dict.GetText("TXT_INFO_VERSION", DTXT_INFO_VERSION), Application.ProductVersion),
            "",
            Dallaza.Product.Company,
            Dallaza.Product.Address,
            Trim(Dallaza.Product.City & " " & Dallaza.Product.Country),
            String.Format(dict.GetText("TXT_INFO_PHONE", DTXT_INFO_PHONE), Dallaza.Product.Phone),
            String.Format(dict.GetText("TXT_INFO_FAX", DTXT_INFO_FAX), Dallaza.Product.Fax),
            String.Format(dict.GetText("TXT_INFO_EMAIL", DTXT_INFO_EMAIL), Dallaza.Product.Email),
            String.Format(dict.GetText("TXT_INFO_WWW", DTXT_INFO_WWW), Dallaza.Product.Www)})
        btnOk.Text = "OK"
        btnOk.SetBounds(310, 195, 80, 26)
        btnOk.DialogResult = DialogResult.OK
        AcceptButton = btnOk
        Controls.AddRange(New Control() {picProduct, lblInfo, btnOk})
        If Dallaza.Product.ProductIcon IsNot Nothing Then Icon = Dallaza.Product.ProductIcon
    End Sub

    ''' <summary>Shows the box; modeless True leaves the caller running, False waits for OK.</summary>
    Public Sub Apri(ByVal modeless As Boolean)
        If modeless Then Show() Else ShowDialog()
    End Sub
End Class
