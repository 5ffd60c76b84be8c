Imports Dallaza.Dictionary

''' <summary>
''' Product Setup data container class
''' </summary>
Public Class Product
    ''' <summary>
    ''' Every field is Shared and exposed only through ReadOnly properties. All callers in the
    ''' process see the same values, and none can be set from outside this class.
    ''' </summary>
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
    Private Shared mNetUPdate As Boolean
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
            Return mNetUPdate
        End Get
    End Property

    ''' <summary>
    ''' Reads an "x, y" pair stored under key and returns it as a Point, so "120, 45" gives (120,
    ''' 45). Any of these returns (-1, -1): a missing or empty value, anything other than exactly
    ''' two comma-separated parts (so "120,45,3" fails), a part that is not an integer, or a
    ''' negative number.
    ''' </summary>
    Private Shared Function ReadCoupleData(ByVal dict As Dallaza.Dictionary.Dictionary, ByVal key As String) As Point
        ' No accepted value can produce -1 because negatives are rejected below. Callers can
        ' therefore test for a negative coordinate to find an absent or invalid setting.
        Dim ret As Point = New Point(-1, -1)
        Dim val As String = dict.GetText(key, "")
        If val <> "" Then
            Dim splitValue() As String = val.Split(","c)
            If splitValue IsNot Nothing Then
                If splitValue.Length = 2 Then
                    ' Both numbers are parsed into v first and copied into ret only if both pass.
                    ' A pair with one good half still returns (-1, -1), never a mixed point.
                    Dim v(1) As Integer
                    Dim isValidField As Boolean = True
                    For i As Integer = 0 To 1
                        ' Trimming lets entries written with spaces around the comma, such as "10
                        ' , 20", parse the same as "10,20".
                        splitValue(i) = splitValue(i).Trim()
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
