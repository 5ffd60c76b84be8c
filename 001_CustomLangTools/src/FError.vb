''' <summary>
''' Shows an unhandled thread exception in a dialog and can package it into a zip report. Apri must
''' be used to show the form: it fills the message and caption that Load copies into the controls.
''' It also ends the application when the dialog returns Abort. If reading the exception fails, Load
''' disables Continue and Report and a fixed fatal message is shown instead.
''' </summary>
Public Class FError

    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        'Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent

    End Sub

    'Private variables
    Private mMessage As String
    Private mCaption As String
    Private bCanContinue As Boolean = True


    Public Sub Apri(ByVal e As System.Threading.ThreadExceptionEventArgs)
        Try
            ' Gives a leading line break, the message, then two line breaks before the stack trace.
            mMessage = String.Format("{0}{1}{0}{0}{2}", vbCrLf, e.Exception.Message, e.Exception.StackTrace)
            mCaption = String.Format("An error of type '{0}' has occured in {1}:", e.Exception.GetType.ToString, Dallaza.Product.ProductName)
        Catch
            ' Reached if building either string throws; Load reads this flag to disable both
            ' buttons.
            bCanContinue = False
            mMessage = "The application will be terminated."
            mCaption = "Fatal error"
        End Try

        ' ShowDialog blocks until the form closes; only an Abort result exits the application, any
        ' other result returns to the caller.
        If Me.ShowDialog() = DialogResult.Abort Then
            Application.Exit()
        End If
    End Sub


    Private Sub FError_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Are we able to continue/report?
        If bCanContinue Then
            btnContinue.Enabled = True
            btnReport.Enabled = True
        Else
            btnContinue.Enabled = False
            btnReport.Enabled = False
        End If

        'Show info
        Me.lblCaption.Text = mCaption
        Me.txtMessage.Text = mMessage

    End Sub

    Private Sub btnReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReport.Click
        Try
            ' Any previous report is removed first; a failed delete is ignored because the
            ' StreamWriter below overwrites the file anyway.
            Dim finfo As New IO.FileInfo(Application.StartupPath & "\LastException.xml")
            Try
                finfo.Delete()
            Catch
            End Try
            'Write the last exception
            Dim sw As New IO.StreamWriter(Application.StartupPath & "\LastException.xml")
            Dim xtw As New Xml.XmlTextWriter(sw)
            With xtw
                .WriteStartElement("root")
                .WriteElementString("version", Application.ProductVersion)
                .WriteElementString("date", Date.Now.ToString)
                .WriteElementString("path", Application.StartupPath)
                .WriteElementString("exception", lblCaption.Text)
                .WriteElementString("stacktrace", txtMessage.Text)
                .WriteEndElement()
                ' Closing the XmlTextWriter also closes the StreamWriter, so the file is flushed
                ' and released before it is zipped.
                .Close()
            End With

            'Now create the zip file and ask to send it
            With New dnzip102interop.CGZipFilesClass
                ' The name carries a timestamp down to the second, so each report gets its own zip
                ' unless two are made in the same second.
                .ZipFileName = Application.StartupPath & "\Error" & Date.Now.ToString("yyyyMMddHHmmss") & ".zip"
                .AddFile(Application.StartupPath & "\Configuration.xml")
                .AddFile(Application.StartupPath & "\Port.xml")
                .AddFile(Application.StartupPath & "\LastException.xml")
                .IgnorePath = True
                .MakeZipFile()
                MessageBox.Show("Report is ready to send at " & Chr(13) & "'" & .ZipFileName & "'.", "Report Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End With

        Catch ex As Exception
            ' Any exception from writing the XML or building the zip ends here with one generic
            ' message and no details.
            MessageBox.Show("An error occured preparing report.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
