''' <summary>
''' The About box: Dallaza.Product's name and image, the program's version and the company's
''' address, phone, fax, e-mail and web site.
''' </summary>
Public Class FInfo

#Region "Local vars"
    Private mDictionary As Dallaza.Dictionary.Dictionary
#End Region

#Region "Constants"
    Private Const DTXT_INFO_FNAME As String = "About"
    Private Const DTXT_INFO_VERSION As String = "Version {0}"
    Private Const DTXT_INFO_PHONE As String = "Phone: {0}"
    Private Const DTXT_INFO_FAX As String = "Fax: {0}"
    Private Const DTXT_INFO_EMAIL As String = "E-mail: {0}"
    Private Const DTXT_INFO_WWW As String = "Web: {0}"
    Private Const DTXT_OK As String = "OK"
#End Region

#Region "New"
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
#End Region

    Private Sub FInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Relies on FMain_Load having already run LoadLanguage, because FMain.Dictionary returns
        ' the shared mDictionary that LoadLanguage creates; before that it is Nothing and the
        ' GetText calls below would fail.
        mDictionary = FMain.Dictionary
        Me.Text = mDictionary.GetText("TXT_INFO_FNAME", DTXT_INFO_FNAME)
        Me.btnOk.Text = mDictionary.GetText("TXT_OK", DTXT_OK)
        ' Lines are joined with CRLF, and the empty entry leaves a blank line between the version
        ' and the company. Trim drops the joining space when City or Country is empty, so City ""
        ' and Country "Italy" give "Italy".
        Me.lblInfo.Text = String.Join(vbCrLf, New String() {
            Dallaza.Product.ProductName,
            String.Format(mDictionary.GetText("TXT_INFO_VERSION", DTXT_INFO_VERSION), Application.ProductVersion),
            "",
            Dallaza.Product.Company,
            Dallaza.Product.Address,
            Trim(Dallaza.Product.City & " " & Dallaza.Product.Country),
            String.Format(mDictionary.GetText("TXT_INFO_PHONE", DTXT_INFO_PHONE), Dallaza.Product.Phone),
            String.Format(mDictionary.GetText("TXT_INFO_FAX", DTXT_INFO_FAX), Dallaza.Product.Fax),
            String.Format(mDictionary.GetText("TXT_INFO_EMAIL", DTXT_INFO_EMAIL), Dallaza.Product.Email),
            String.Format(mDictionary.GetText("TXT_INFO_WWW", DTXT_INFO_WWW), Dallaza.Product.Www)})
        Me.picProduct.Image = Dallaza.Product.ProductImage
        ' Without a product icon the form keeps the icon it already has.
        If Dallaza.Product.ProductIcon IsNot Nothing Then Me.Icon = Dallaza.Product.ProductIcon
    End Sub

#Region "Exported functions"
    ''' <summary>Shows the box; modeless True leaves the caller running, False waits for OK.</summary>
    Public Sub Apri(ByVal modeless As Boolean)
        If modeless Then Show() Else ShowDialog()
    End Sub
#End Region

End Class
