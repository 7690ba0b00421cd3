' Windows Form that fills the working area of the screen, stacks three picture boxes above a scale
' combo box and prepares print preview and page-setup objects. The constructor must run
' InitializeComponent before its own sizing and layout, because Layout_Panels reads cboScale.Top
' and resizes P1-P3. Most fields are form-wide state shared by the other members of this partial
' class: image buffers, per-letter groups suffixed A, C, G and T, file and sequence strings, and
' paging counters.
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing

Partial Public Class Picture
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Two-dimensional array with rows 0 to 4 and a single column 0, since Visual Basic bounds are
    ''' inclusive upper indexes.
    ''' </summary>
    Private ImageArray(4, 0) As Integer
    Private sScale As Single
    Private iCutOff As Integer = 50

    Private bmpImages() As Bitmap
    ''' <summary>
    ''' A Visual Basic Collection, so its items are indexed from 1, not 0.
    ''' </summary>
    Private colPBase As New Collection()
    Dim PicImage As Integer

    Private pd As System.Drawing.Printing.PrintDocument
    Private Preview As PrintPreviewDialog
    Private psObj As PageSettings

    Dim intStep As Integer
    Dim bAutomatic As Boolean


    Dim fSize As System.Drawing.Size
    Dim bRef As Boolean
    Private colProb As Collection

    Dim lngAveA As Long
    Dim lngAveC As Long
    Dim lngAveG As Long
    Dim lngAveT As Long
    Dim iCountA As Integer
    Dim iCountC As Integer
    Dim iCountG As Integer
    Dim iCountT As Integer
    Dim sA, sC, sG, sT As Single
    Dim lA As Long
    Dim lC As Long
    Dim lG As Long
    Dim lT As Long

    Private bDraw_Average As Boolean = False

    Private bThisway As Boolean = False

    Private strDataFile As String
    Private sequence As ArrayList
    Private strStart As String
    Private strEnd As String
    Private strA As String
    Private strB As String
    Private strType As String
    ''' <summary>
    ''' Starts with one empty slot at index 0.
    ''' </summary>
    Private strFileNames(0) As String

    Friend WithEvents miPSVanalysis As System.Windows.Forms.MenuItem
    Friend WithEvents miBaseCalling As System.Windows.Forms.MenuItem

    Private Current_type As Seq_Type
    Friend WithEvents miSelectV As System.Windows.Forms.MenuItem
    Friend WithEvents tResize As System.Windows.Forms.Timer
    Dim bVariant As Boolean

    Dim bResize As Boolean
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnForward As System.Windows.Forms.Button
    Dim strFileType As String

    Private intStartp As Integer
    Private intEndp As Integer
    Private intScansPerPanelp As Integer
    Private intPanelsPerPagep As Integer
    Private intScanTick As Integer
    Private bFirstPage As Boolean
    Private intBaseTick As Integer
    Private intPage As Integer


    Public Sub New()
        MyBase.New()


        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Dim Workingrectangle As System.Drawing.Rectangle = New _
                System.Drawing.Rectangle()

        ' An empty rectangle at the origin selects the display containing point (0,0), and the
        ' result excludes areas such as the taskbar.
        Workingrectangle = System.Windows.Forms.Screen.GetWorkingArea _
                                (Workingrectangle)
        ' The form takes the full working-area size and is pinned to the top-left corner, so
        ' nothing in this constructor keeps it on a second monitor.
        Me.Width = Workingrectangle.Width
        Me.Height = Workingrectangle.Height
        Me.Left = 0
        Me.Top = 0

        ' Must follow the resize above, since the panel heights are derived from where cboScale
        ' ends up.
        Layout_Panels()

        Preview = New PrintPreviewDialog()
        Preview.UseAntiAlias = True
        psObj = New PageSettings()

        ' The page-setup dialog edits psObj directly, so settings chosen there are the same object
        ' the form keeps in psObj.
        ps.PageSettings = psObj
    End Sub

    ''' <summary>
    ''' Lays P1-P3 out above cboScale, at start and after a resize.
    ''' </summary>
    Private Sub Layout_Panels()
        ' Splits the space above cboScale into three equal heights after four 8-pixel gaps; for
        ' example, cboScale.Top = 632 gives (632 - 32) / 3 = 200, so P1, P2 and P3 start at 8, 216
        ' and 424, and P3 ends at 624, 8 pixels above the combo box. The division yields a Double
        ' that CInt rounds, so 633 also gives 200.
        Dim l As Integer = CInt((cboScale.Top - 32) / 3)
        P1.Height = l
        P1.Top = 8
        P2.Height = l
        P2.Top = 16 + l
        P3.Height = l
        ' Each top is the previous top plus its height plus an 8-pixel gap.
        P3.Top = 24 + l + l
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are released only on an explicit dispose, not when called from
        ' finalization.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form still disposes its own resources in both cases.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents P1 As System.Windows.Forms.PictureBox
    Friend WithEvents P2 As System.Windows.Forms.PictureBox
    Friend WithEvents P3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboScale As System.Windows.Forms.ComboBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents miFile As System.Windows.Forms.MenuItem
    Friend WithEvents miOpen As System.Windows.Forms.MenuItem
    Friend WithEvents miClose As System.Windows.Forms.MenuItem
    Friend WithEvents miView As System.Windows.Forms.MenuItem
    Friend WithEvents miRedraw As System.Windows.Forms.MenuItem
    Friend WithEvents miPrint As System.Windows.Forms.MenuItem
    Friend WithEvents miPrintP As System.Windows.Forms.MenuItem
    Friend WithEvents PrintDialog As System.Windows.Forms.PrintDialog
    Friend WithEvents ps As System.Windows.Forms.PageSetupDialog
    Friend WithEvents PrintPreviewDialog As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents miMarker As System.Windows.Forms.MenuItem
    Friend WithEvents miNone As System.Windows.Forms.MenuItem
    Friend WithEvents miScan As System.Windows.Forms.MenuItem
    Friend WithEvents miBase As System.Windows.Forms.MenuItem
    Friend WithEvents miPageOri As System.Windows.Forms.MenuItem
    Friend WithEvents miLandscape As System.Windows.Forms.MenuItem
    Friend WithEvents miPortrait As System.Windows.Forms.MenuItem
    Friend WithEvents miLookFor As System.Windows.Forms.MenuItem
    Friend WithEvents miStats As System.Windows.Forms.MenuItem
    Friend WithEvents mmPeakHeights As System.Windows.Forms.MenuItem
    Friend WithEvents miVisualStats As System.Windows.Forms.MenuItem
    Friend WithEvents miSNP As System.Windows.Forms.MenuItem

End Class
