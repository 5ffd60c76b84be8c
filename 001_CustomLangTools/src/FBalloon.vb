''' <summary>
''' Shows a message with an OK button inside a painted speech balloon whose arrow points down at a
''' given screen position. The constructor only stores the text and point. Load fills the controls,
''' packs them against the top-left corner, sizes the form to the label and moves it above the
''' point. Paint then traces the outline from those final control positions, so its geometry depends
''' on Load having run. Clicking OK closes the form.
''' </summary>
Public Class FBalloon

    Public Sub New(ByVal msg As String, ByVal ok_text As String, ByVal xloc As Integer, ByVal yloc As Integer)
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        'Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent
        mMessage = msg
        mOkText = ok_text
        mLocX = xloc
        mLocY = yloc
    End Sub

    Private mMessage As String
    Private mOkText As String
    Private mLocX As Integer
    Private mLocY As Integer
    ''' <summary>
    ''' ARCSIZE is both the corner arc box and the top margin; ARROW_RIGHT and ARROW_LENGTH are also
    ''' used by Load to place the form.
    ''' </summary>
    Const ARCSIZE As Integer = 20
    Const ARROW_RIGHT As Integer = 5
    Const ARROW_WIDTH As Integer = 10
    Const ARROW_LENGTH As Integer = 20
    Private Sub FBalloon_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Dim g As Graphics = e.Graphics


        Dim gr As New Drawing2D.GraphicsPath
        '****************************************  CORNER DEFINITION  *******************************************
        '****************************************  CORNER DEFINITION  *******************************************
        '****************************************  CORNER DEFINITION  *******************************************
        Dim UpLeft As Point = New Point(lblCom.Location.X, 2)
        ' For a 200-px label at Left 21, UpRight.X is 221 and the right edge lies ARCSIZE further
        ' at 241, one pixel inside the 242-px form.
        Dim UpRight As Point = New Point(lblCom.Location.X + lblCom.Size.Width, 2)
        Dim UpLeft_fine As Point = New Point(UpRight.X + ARCSIZE, UpRight.Y + ARCSIZE)
        Dim DwnRight As Point = New Point(UpLeft_fine.X, btnOk.Location.Y + btnOk.Height)
        Dim DwnLeft_fine As Point = New Point(DwnRight.X - ARCSIZE, DwnRight.Y + ARCSIZE)
        Dim DwnLeft As Point = New Point(UpLeft.X, DwnLeft_fine.Y)

        ' The arrow starts ARROW_RIGHT pixels left of where the bottom-right arc ends, drops
        ' ARROW_LENGTH to its tip, then returns to a base point ARROW_WIDTH further left.
        Dim DL_Freccia As Point = New Point(DwnLeft_fine.X - ARROW_RIGHT, DwnLeft_fine.Y)
        Dim DR_Freccia As Point = New Point(DL_Freccia.X, DL_Freccia.Y + ARROW_LENGTH)

        Dim UL_Freccia As Point = New Point(DL_Freccia.X - ARROW_WIDTH, DL_Freccia.Y)

        Dim UpLeft_In As Point = New Point(DwnLeft.X - ARCSIZE, DwnLeft.Y - ARCSIZE)
        Dim UL As Point = New Point(UpLeft_In.X, UpLeft_fine.Y)

        '****************************************         DRAWING        *******************************************
        '****************************************         DRAWING        *******************************************
        '****************************************         DRAWING        *******************************************

        ' Draw border.
        gr.AddLine(UpLeft, UpRight)
        ' GraphicsPath joins each added segment to the previous one, so the call order here is the
        ' order of the outline, clockwise from the top-left.
        gr.AddArc(New Rectangle(UpRight, New Size(ARCSIZE, ARCSIZE)), 270, 90)
        gr.AddLine(UpLeft_fine, DwnRight)

        Dim rectUpRight_TO_UpLeft As New Rectangle(UpRight.X, UpLeft_In.Y, ARCSIZE, ARCSIZE)
        gr.AddArc(rectUpRight_TO_UpLeft, 0, 90)
        gr.AddLine(DwnLeft_fine, DL_Freccia)
        gr.AddLine(DL_Freccia, DR_Freccia)
        gr.AddLine(DR_Freccia, UL_Freccia)
        gr.AddLine(UL_Freccia, DwnLeft)
        gr.AddArc(New Rectangle(UpLeft_In, New Size(ARCSIZE, ARCSIZE)), 90, 90)
        gr.AddLine(UpLeft_In, UL)

        Dim rectDwnLeft_TO_UpLeft As New Rectangle(UL.X, UpLeft.Y, ARCSIZE, ARCSIZE)
        gr.AddArc(rectDwnLeft_TO_UpLeft, 180, 90)
        Dim ClosingLine As Point = New Point(rectDwnLeft_TO_UpLeft.Left + rectDwnLeft_TO_UpLeft.Width, rectDwnLeft_TO_UpLeft.Top)
        gr.AddLine(ClosingLine, UpLeft)

        ' Draw curve.

        Dim p As New Pen(Brushes.Black, 2)
        ' The fill is painted after the 2-px border, so it covers the border's inner half.
        g.DrawPath(p, gr)
        g.FillPath(Brushes.LemonChiffon, gr)
        p.Dispose()
        gr.Dispose()

    End Sub

    Private Sub FBalloon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnOk.Text = mOkText
        lblCom.Text = mMessage


        ' Everything left in the back colour, which is all of the form outside the filled path,
        ' becomes see-through, giving the balloon its shape.
        Me.TransparencyKey = Me.BackColor

        ' Both controls move by the same amount, so the label's top lands at ARCSIZE + 1 (21) and
        ' the button keeps its gap below it.
        Dim offsetY As Integer = lblCom.Top - ARCSIZE
        lblCom.Top -= (offsetY - 1)
        btnOk.Top -= (offsetY - 1)

        lblCom.Left = 21
        Me.Width = lblCom.Width + 40 + 2
        btnOk.Left = (Me.Width - btnOk.Width) \ 2

        ' height reaches the arrow tip, so Top = yloc - height puts the tip on yloc; the form's
        ' right side ends ARROW_RIGHT pixels right of xloc.
        Dim height As Integer = btnOk.Location.Y + btnOk.Height + ARCSIZE + ARROW_LENGTH
        Dim posFreccia As Point = New Point(mLocX + ARROW_RIGHT - Me.Width, mLocY - height)


        Me.Location = posFreccia

        lblCom.BackColor = Color.LemonChiffon
        btnOk.BackColor = Color.LemonChiffon
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub
End Class
