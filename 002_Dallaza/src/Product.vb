' Holds product and branding settings for the whole application in Shared fields, filled from the
' PRODUCT section of Product.ini beside the executable. LoadProduct must run before the read-only
' properties are used, because none of them loads on demand; until then strings and images are
' Nothing, and points and sizes are zero. Text keys are copied as they are and flag keys become
' Boolean. LoadImageFile turns image keys into icons or bitmaps, and ReadCoupleData turns "x,y"
' keys into points and sizes. After one complete load the values do not change for the life of the
' process.
Imports Dallaza.Dictionary

''' <summary>
''' Product Setup data container class
''' </summary>
Public Class Product
    Private Shared mProductName As String
    Private Shared mProductIcon As Icon
    Private Shared mProductImage As Bitmap
    Private Shared mCompany As String
    Private Shared mEmail As String
    Private Shared mWWW As String
    Private Shared mCustIcon As System.Drawing.Icon
    Private Shared mProductBackImage As Bitmap
    Private Shared mDriverIcon As Icon
    Private Shared mWCSkin As Bitmap
    Private Shared mWCIcon As System.Drawing.Icon
    Private Shared mWCName As String
    ''' <summary>
    ''' These layout values for the WC window each hold (-1,-1) after loading when their key is
    ''' absent or is not a valid pair of non-negative integers, a value no valid entry can produce.
    ''' </summary>
    Private Shared mWCWeightLabelLocation As Point
    Private Shared mWCWeightLabelSize As Size
    Private Shared mWCZeroKeyLocation As Point
    Private Shared mWCZeroKeySize As Size
    Private Shared mWCTareKeyLocation As Point
    Private Shared mWCTareKeySize As Size
    Private Shared mWCCKeyLocation As Point
    Private Shared mWCCKeySize As Size
    Private Shared mAddress As String
    Private Shared mCity As String
    Private Shared mCountry As String
    Private Shared mPhone As String
    Private Shared mFax As String
    Private Shared mNetUpdate As Boolean
    ''' <summary>
    ''' This is set only at the very end of LoadProduct, so a load that throws part way, for example
    ''' on an undecodable image file, is run again in full on the next call.
    ''' </summary>
    Private Shared mLoaded As Boolean = False
    Private Shared mIsCustom As Boolean = False


    Public Shared ReadOnly Property IsCustom() As Boolean
        Get
            Return mIsCustom
        End Get
    End Property
    Public Shared ReadOnly Property ProductName() As String
        Get
            Return mProductName
        End Get
    End Property

    Public Shared ReadOnly Property ProductIcon() As Icon
        Get
            Return mProductIcon
        End Get
    End Property

    Public Shared ReadOnly Property ProductImage() As Bitmap
        Get
            Return mProductImage
        End Get
    End Property

    Public Shared ReadOnly Property Company() As String
        Get
            Return mCompany
        End Get
    End Property

    Public Shared ReadOnly Property Email() As String
        Get
            Return mEmail
        End Get
    End Property

    Public Shared ReadOnly Property Www() As String
        Get
            Return mWWW
        End Get
    End Property

    Public Shared ReadOnly Property CustIcon() As System.Drawing.Icon
        Get
            Return mCustIcon
        End Get
    End Property

    Public Shared ReadOnly Property ProductBackImage() As Bitmap
        Get
            Return mProductBackImage
        End Get
    End Property

    Public Shared ReadOnly Property Address() As String
        Get
            Return mAddress
        End Get
    End Property

    Public Shared ReadOnly Property City() As String
        Get
            Return mCity
        End Get
    End Property

    Public Shared ReadOnly Property Country() As String
        Get
            Return mCountry
        End Get
    End Property

    Public Shared ReadOnly Property Phone() As String
        Get
            Return mPhone
        End Get
    End Property

    Public Shared ReadOnly Property Fax() As String
        Get
            Return mFax
        End Get
    End Property


    Public Shared ReadOnly Property DriverIcon() As Icon
        Get
            Return mDriverIcon
        End Get
    End Property


    Public Shared ReadOnly Property WCSkin() As Bitmap
        Get
            Return mWCSkin
        End Get
    End Property

    Public Shared ReadOnly Property WCIcon() As System.Drawing.Icon
        Get
            Return mWCIcon
        End Get
    End Property

    Public Shared ReadOnly Property WCName() As String
        Get
            Return mWCName
        End Get
    End Property

    Public Shared ReadOnly Property WCWeightLabelLocation() As Point
        Get
            Return mWCWeightLabelLocation
        End Get
    End Property

    Public Shared ReadOnly Property WCWeightLabelSize() As Size
        Get
            Return mWCWeightLabelSize
        End Get
    End Property

    Public Shared ReadOnly Property WCZeroKeyLocation() As Point
        Get
            Return mWCZeroKeyLocation
        End Get
    End Property

    Public Shared ReadOnly Property WCZeroKeySize() As Size
        Get
            Return mWCZeroKeySize
        End Get
    End Property

    Public Shared ReadOnly Property WCTareKeyLocation() As Point
        Get
            Return mWCTareKeyLocation
        End Get
    End Property

    Public Shared ReadOnly Property WCTareKeySize() As Size
        Get
            Return mWCTareKeySize
        End Get
    End Property

    Public Shared ReadOnly Property WCCKeyLocation() As Point
        Get
            Return mWCCKeyLocation
        End Get
    End Property

    Public Shared ReadOnly Property WCCKeySize() As Size
        Get
            Return mWCCKeySize
        End Get
    End Property

    Public Shared ReadOnly Property NetUpdate() As Boolean
        Get
            Return mNetUpdate
        End Get
    End Property

    ''' <summary>
    ''' Reads Product.ini beside the executable (section PRODUCT) into the Shared fields, once.
    ''' Image and icon keys name files beside the executable; a file that is missing or not named
    ''' leaves its field Nothing.
    ''' </summary>
    Public Shared Sub LoadProduct()
        ' Later calls return at once and the file is not read again, so changes to Product.ini are
        ' not seen by a running process.
        If mLoaded Then Exit Sub
        Dim dict As New Dallaza.Dictionary.Dictionary(Application.StartupPath & "\Product.ini", "PRODUCT")
        ' ProductName falls back to the application's own product name, while every other text key
        ' falls back to an empty string.
        mProductName = dict.GetText("ProductName", Application.ProductName)
        mCompany = dict.GetText("Company", "")
        mAddress = dict.GetText("Address", "")
        mCity = dict.GetText("City", "")
        mCountry = dict.GetText("Country", "")
        mPhone = dict.GetText("Phone", "")
        mFax = dict.GetText("Fax", "")
        mEmail = dict.GetText("Email", "")
        mWWW = dict.GetText("Www", "")
        mWCName = dict.GetText("WCName", "")
        ' Only the exact text "1" turns a flag on; "0", "true", a missing key or any other text
        ' gives False.
        mNetUpdate = dict.GetText("NetUpdate", "0") = "1"
        mIsCustom = dict.GetText("IsCustom", "0") = "1"
        ' An icon or bitmap stays Nothing when its key is empty or the named file does not exist.
        ' A file that exists but cannot be decoded makes the constructor throw, and that exception
        ' leaves LoadProduct.
        mProductIcon = CType(LoadImageFile(dict, "ProductIcon", True), Icon)
        mCustIcon = CType(LoadImageFile(dict, "CustIcon", True), Icon)
        mDriverIcon = CType(LoadImageFile(dict, "DriverIcon", True), Icon)
        mWCIcon = CType(LoadImageFile(dict, "WCIcon", True), Icon)
        mProductImage = CType(LoadImageFile(dict, "ProductImage", False), Bitmap)
        mProductBackImage = CType(LoadImageFile(dict, "ProductBackImage", False), Bitmap)
        mWCSkin = CType(LoadImageFile(dict, "WCSkin", False), Bitmap)
        mWCWeightLabelLocation = ReadCoupleData(dict, "WCWeightLabelLocation")
        ' New Size(Point) takes Width from X and Height from Y. So "120, 40" gives a 120 by 40
        ' size, and a missing or malformed key gives -1 by -1.
        mWCWeightLabelSize = New Size(ReadCoupleData(dict, "WCWeightLabelSize"))
        mWCZeroKeyLocation = ReadCoupleData(dict, "WCZeroKeyLocation")
        mWCZeroKeySize = New Size(ReadCoupleData(dict, "WCZeroKeySize"))
        mWCTareKeyLocation = ReadCoupleData(dict, "WCTareKeyLocation")
        mWCTareKeySize = New Size(ReadCoupleData(dict, "WCTareKeySize"))
        mWCCKeyLocation = ReadCoupleData(dict, "WCCKeyLocation")
        mWCCKeySize = New Size(ReadCoupleData(dict, "WCCKeySize"))
        mLoaded = True
    End Sub

    ''' <summary>
    ''' Returns Object so one routine serves both kinds: isIcon picks the Icon or Bitmap
    ''' constructor, and the caller casts the result to match. The file name is taken relative to
    ''' the executable's folder.
    ''' </summary>
    Private Shared Function LoadImageFile(ByVal dict As Dallaza.Dictionary.Dictionary, ByVal key As String, ByVal isIcon As Boolean) As Object
        Dim name As String = dict.GetText(key, "")
        If name = "" OrElse Not IO.File.Exists(Application.StartupPath & "\" & name) Then Return Nothing
        ' Read through a stream, so the path goes through the framework's file access.
        Dim data As New IO.MemoryStream(IO.File.ReadAllBytes(Application.StartupPath & "\" & name))
        If isIcon Then Return New Icon(data)
        ' The MemoryStream is left open because a Bitmap built from a stream needs that stream for
        ' as long as the image is used. Disposing it here would break later drawing.
        Return New Bitmap(data)
    End Function

    ''' <summary>
    ''' Parses an "x,y" entry into a Point, trimming spaces around each part. Anything other than
    ''' exactly two comma-separated non-negative integers yields (-1,-1). For example, "10, 20"
    ''' gives (10,20), while "10,20,30", "-5,3", "a,3" and an empty value all give (-1,-1).
    ''' </summary>
    Private Shared Function ReadCoupleData(ByVal dict As Dallaza.Dictionary.Dictionary, ByVal key As String) As Point
        Dim ret As Point = New Point(-1, -1)
        Dim val As String = dict.GetText(key, "")
        If val <> "" Then
            Dim splitValue() As String = val.Split(","c)
            If splitValue IsNot Nothing Then
                If splitValue.Length = 2 Then
                    Dim v(1) As Integer
                    Dim isValidField As Boolean = True
                    For i As Integer = 0 To 1
                        splitValue(i) = splitValue(i).Trim()
                        ' The first part that fails stops the loop, and OrElse skips the range
                        ' check after a failed parse. Because ret is replaced only when both parts
                        ' pass, a half-valid entry never produces a half-filled point.
                        If Not Integer.TryParse(splitValue(i), v(i)) OrElse v(i) < 0 Then
                            isValidField = False
                            Exit For
                        End If
                    Next
                    If isValidField Then
                        ret = New Point(v(0), v(1))
                    End If
                End If
            End If
        End If
        Return ret
    End Function


End Class
