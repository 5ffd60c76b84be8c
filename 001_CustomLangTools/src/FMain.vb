' Partial designer half of the main window. Its Dispose override releases the designer's component
' container before handing off to the base Form. It declares the WithEvents control fields and the
' shared configuration, dictionary and serial-port objects. It also holds per-instance version
' data, arrays for error counts, section starts and codepages, and fixed field widths. Most of it
' is English UI text: tooltips, button, label and radio captions, status-bar lines and message-box
' texts, several carrying String.Format placeholders.
Imports Dallaza.Communication
Imports Dallaza.Dictionary
Imports Dallaza.Instruments
Imports System.IO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FMain
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally guarantees that MyBase.Dispose still runs, even if disposing the
        ' component container throws.
        Try
            ' When disposing is False the call comes from finalization, so other managed objects
            ' are left alone. The container stays Nothing if the designer never created one, which
            ' this check tolerates.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Form's Dispose must run last so that the window handle and child controls
            ' are released after the container.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods bind to these controls with Handles clauses. Replacing a
    ''' field's value rebinds those handlers to the new control.
    ''' </summary>
    Friend WithEvents rbtnErrors As System.Windows.Forms.RadioButton
    Friend WithEvents btnDownCustomLang As System.Windows.Forms.Button
    Friend WithEvents btnUpCustomLang As System.Windows.Forms.Button
    Friend WithEvents lblMaxLenght As System.Windows.Forms.Label
    Friend WithEvents lblSearchSrcLang As System.Windows.Forms.Label
    Friend WithEvents lblSearchCustomLang As System.Windows.Forms.Label
    Friend WithEvents btnGoTo As System.Windows.Forms.Button
    Friend WithEvents btnReplace As System.Windows.Forms.Button
    Friend WithEvents btnFind As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImageListFlags As System.Windows.Forms.ImageList
    Friend WithEvents cmbSections As System.Windows.Forms.ComboBox
    Friend WithEvents btnSaveRes As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button

#Region " NON-GUI CONTROLS "
    ''' <summary>
    ''' Shared makes one configuration, dictionary and serial port serve every FMain instance in the
    ''' process. A second form would read and overwrite the same objects.
    ''' </summary>
    Private Shared mConfig As Configuration
    Private Shared mDictionary As Dallaza.Dictionary.Dictionary
    Private Shared m_SC As Dallaza.Communication.SerialPort
    ''' <summary>
    ''' Unlike the shared fields above, the version object and its string form belong to each form
    ''' instance.
    ''' </summary>
    Private m_ver As Version
    Private StringVersion As String
#End Region

#Region " VARIABLES "
    'Versione e revisione da Configuration -> DictionaryInfo
    ''' <summary>
    ''' Arrays declared without bounds are Nothing until assigned or ReDim'd. Indexing them or
    ''' reading Length before that throws NullReferenceException.
    ''' </summary>
    Private TextError() As Integer 'Array che contiene il numero dei testi errati
    Private SectionStartText() As Integer 'Primo testo di ogni sezione
    Private Codepages() As Integer 'Array codepages usati inseriti nel dizionario
    Private ProjectName As String 'Nome file progetto
#End Region

#Region " COSTANTI "
    ''' <summary>
    ''' Fixed widths declared as Private Const are substituted as literal values at each use in this
    ''' class. Editing one changes every place that width is applied.
    ''' </summary>
    Private Const FirmwareNameLen As Integer = 8
    Private Const LabelLen As Integer = 2
    Private Const DescriptionLen As Integer = 16
    Private Const CodepageLen As Integer = 4
    ''' <summary>
    ''' A plain minimum count of lines; nothing in this part applies it.
    ''' </summary>
    Private Const MinFileLines As Integer = 6

    'Testi costanti formato csv
    Const DTXT_FILTER_CSV As String = "csv Files (*.csv)|*.csv"
    ''' <summary>
    ''' Both filters follow the FileDialog Filter syntax: a display name, a pipe, then a wildcard
    ''' pattern. Joining two of them with another pipe offers both choices in one dialog.
    ''' </summary>
    Const DTXT_FILTER_PRJ As String = "Project Files (*.prj)|*.prj"

    'Testi linguaggio inglese
    'Tooltip menubar
    Const DTXT_TOOLTIP_EXIT As String = "Exit"
    ''' <summary>
    ''' Const without an access modifier inside a class is Private, so these captions are visible
    ''' only within FMain.
    ''' </summary>
    Const DTXT_TOOLTIP_NEW As String = "New"
    Const DTXT_TOOLTIP_OPEN As String = "Open project"
    Const DTXT_TOOLTIP_SAVE As String = "Save project"
    Const DTXT_TOOLTIP_SAVE_AS As String = "Save project As..."
    Const DTXT_TOOLTIP_FIND As String = "Find"
    Const DTXT_TOOLTIP_LANGUAGE As String = "Language"
    Const DTXT_TOOLTIP_COMMUNICATION As String = "Communication"
    Const DTXT_TOOLTIP_ABOUT As String = "About..."

    'Group box
    Const DTXT_GROUPBOX1 As String = "Source Language"
    Const DTXT_GROUPBOX2 As String = "Custom Language"

    'Testi pulsanti
    Const DTXT_GET_TEXTS_BUTTON As String = "Get texts"
    Const DTXT_SEND_TEXTS_BUTTON As String = "Send texts"
    Const DTXT_COPY_BUTTON As String = "Copy selected to right"
    Const DTXT_COPY_ALL_BUTTON As String = "Copy All to right"
    Const DTXT_FIND_BUTTON As String = "Find"
    Const DTXT_VERIFY_BUTTON As String = "Check version"
    Const DTXT_IMPORT_BUTTON As String = "Import"
    Const DTXT_EXPORT_BUTTON As String = "Export"
    Const DTXT_REPLACE_BUTTON As String = "Replace"
    Const DTXT_GOTO_BUTTON As String = "Go To"
    Const DTXT_REMOVE_BUTTON As String = "Remove"

    'Testi label
    Const DTXT_LABEL_LBL As String = "Label"
    Const DTXT_DESCRIPTION_LBL As String = "Description"
    Const DTXT_CODEPAGE_LBL As String = "Code Page"
    ''' <summary>
    ''' The {0} slot is filled through String.Format. Formatting this with no argument throws
    ''' FormatException; for example, passing 16 yields "Max Lenght: 16".
    ''' </summary>
    Const DTXT_MAX_LENGHT_LBL As String = "Max Lenght: {0}"
    Const DTXT_FOUND_LBL As String = "Found: {0} times"

    'Testi radiobutton
    Const DTXT_BOTH_RADIOBUTTON As String = "Both"
    ''' <summary>
    ''' Each caption embeds a count. For example, String.Format with 3 gives "Errors (3)".
    ''' </summary>
    Const DTXT_ERRORS_RADIOBUTTON As String = "Errors ({0})"
    Const DTXT_WARNINGS_RADIOBUTTON As String = "Warnings ({0})"

    'Testi menu contestuale ListBox
    Const DTXT_MNULIST_FIND As String = "Find"

    'Status bar
    Const DTXT_COMMUNICATION_DISABLED As String = "Communication disabled"
    Const DTXT_SEARCH As String = "Search..."


    'Errori e messaggi MessageBox
    Const DTXT_COM_OPEN_ERROR As String = "COM{0} open error"
    ''' <summary>
    ''' Two format items mean String.Format needs at least two arguments, placed around the colon in
    ''' order.
    ''' </summary>
    Const DTXT_CONNECTION_SERVER_ERROR As String = "Connection error with server {0}:{1}"
    Const DTXT_SCALE_NO_CONNECTED As String = "Scale not connected!"
    Const DTXT_SCALE_NO_SETUP As String = "The scale is not in the setup environment!"
    Const DTXT_COMMUNICATION_ERR As String = "A communication error has occured!"
    Const DTXT_SRCLANG_TEXTS_RECEIVING As String = "Source language texts receiving under way..."
    Const DTXT_CUSTOMLANG_TEXTS_RECEIVING As String = "Custom language texts receiving under way..."
    Const DTXT_CUSTOMLANG_TEXTS_TRANSMITTING As String = "Custom language texts transmitting under way..."
    Const DTXT_RXALL_SUCCESSFULLY As String = "Receptionion successfully!"
    Const DTXT_TXALL_SUCCESSFULLY As String = "Transmission successfully!"
    Const DTXT_ASK_RESTART As String = "The selected language will be active the next time the application starts. Restart the application right now?"
    Const DTXT_ASK_SAVE As String = "Save changes?"
    Const DTXT_OPEN_ERROR As String = "Project not valid!"
    Const DTXT_CUSTOMLANG_DESCR_ERROR As String = "Insert label and description of the language before sending texts!"
    Const DTXT_CUSTOMLANG_ASK_SEND As String = "Are you sure you want to transmit the texts?"
    Const DTXT_CUSTOMLANG_WARNING As String = "Some texts have not been translated, proceed anyways with the transmission?"
    ''' <summary>
    ''' The pipe inside these message texts is an ordinary character to String.Format, not a format
    ''' item, so it survives formatting unchanged.
    ''' </summary>
    Const DTXT_CUSTOMLANG_TEXTS_ERROR As String = "Some texts are not correct.|Impossible to continue!"
    Const DTXT_CUSTOMLANG_TEXTS_ERROR_ONLY As String = "Some texts are not correct."
    Const DTXT_FMTSTR_DELETE As String = "Invalid text!|Remove formatting strings."
    Const DTXT_FMTSTR_ERROR As String = "Invalid text!|Verify formatting strings."
    ''' <summary>
    ''' A single placeholder names the item reported as missing. For example, an argument of "X"
    ''' gives "Invalid text!|X missing.".
    ''' </summary>
    Const DTXT_FMTSTR_MISSING As String = "Invalid text!|{0} missing."
    Const DTXT_WARNING_MISSING As String = "Missing or incorrect formatting strings."
    Const DTXT_WARNING_LEN As String = "Too long text."
    Const DTXT_WARNING_TRANSL As String = "Text not translated."
    Const DTXT_COPY_ALL As String = "Copy all the texts in the custom language?"
    Const DTXT_STRING_NOT_FOUND As String = "String not found!"
    Const DTXT_CHECK_VERSION_ERROR As String = "Connected scale version changed.|Impossible to continue!"
    Const DTXT_CHECK_VERSION_ASK_SAVE As String = "Do you want to save before restarting?"
    Const DTXT_CHECK_VERSION_OK As String = "Versions check successfully!"
    Const DTXT_CHECK_VERSION_COMPARE As String = "Saved version in the file does not match the one of the connected scale!|Do you want compare the texts?"
    Const DTXT_CHECK_VERSION_TEXTS_ERROR As String = "Some texts are not correct.|Correct the texts before proceeding!"
    Const DTXT_CHECK_VERSION_TEXTS_WARNING As String = "Some texts have not been translated.|Do you want to proceed anyways?"
    ''' <summary>
    ''' Argument order matters: the first value fills the error count, the second the warning count.
    ''' For example, 2 and 5 give "2 error(s) and 5 warning(s) found!".
    ''' </summary>
    Const DTXT_ERR_AND_WRN_FOUND As String = "{0} error(s) and {1} warning(s) found!"
#End Region

End Class
