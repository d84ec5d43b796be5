' Part of the working replacement of the grid library (see Grid.vb): enums, event arguments and the
' small objects that the callers hold (ComboBox, ImageComboBoxItem, ImageCollection, PageSetup).
' Enum members that the callers spell in several ways are one value with several names.

Partial Public Class Grid

    Public Enum CellTypeEnum
        TextBox = 0
        ComboBox = 1
        ecCbo = 1
        CheckBox = 2
        Calendar = 3
        Button = 4
        HyperLink = 5
        DefaultType = 6
        [DEFAULT] = 6
    End Enum

    Public Enum MaskEnum
        DefaultMask = 0
        [DEFAULT] = 0
        NoneMask = 1
        NONE = 1
        ValidDigitMask = 2
        DIGITAL = 2
        Number = 2
        ValidLetterMask = 3
        LETTER = 3
        UpperCaseMask = 4
        UPPER = 4
        LowerCaseMask = 5
        LOWER = 5
        NumericMask = 6
        Numeric = 6
        MaskDecimal = 6
    End Enum

    ''' <summary>Value = 4 * horizontal + vertical; 0 General, then Left/Top, Center, Right/Bottom.</summary>
    Public Enum AlignmentEnum
        GeneralGeneral = 0 : GeneralTop = 1 : GeneralCenter = 2 : GeneralBottom = 3
        LeftGeneral = 4 : LeftTop = 5 : LeftCenter = 6 : LeftBottom = 7
        CenterGeneral = 8 : CenterTop = 9 : CenterCenter = 10 : CenterBottom = 11
        RightGeneral = 12 : RightTop = 13 : RightCenter = 14 : RightBottom = 15
        xlGeneralGeneral = 0 : xlGeneralTop = 1 : xlGeneralCenter = 2 : xlGeneralBottom = 3
        xlLeftGeneral = 4 : xlLeftTop = 5 : xlLeftCenter = 6 : xlLeftBottom = 7
        xlCenterGeneral = 8 : xlCenterTop = 9 : xlCenterCenter = 10 : xlCenterBottom = 11
        xlRightGeneral = 12 : xlRightTop = 13 : xlRightCenter = 14 : xlRightBottom = 15
        Center = 10
    End Enum

    <Flags()> Public Enum EdgeEnum
        Left = 1
        Top = 2
        Right = 4
        Bottom = 8
        InsideVertical = 16
        InsideVert = 16
        InsideHorizontal = 32
        InsideHorz = 32
        DiagonalDown = 64
        DiagonalUp = 128
        Outline = 15
        Inside = 48
    End Enum

    Public Enum LineStyleEnum
        None = 0
        Thin = 1
        xlThinLineStyle = 1
        Thick = 2
        xlMediumLineStyle = 2
    End Enum

    Public Enum DateFormatEnum
        [DEFAULT] = 0
        MMDDYYYY = 1
        YYYYMMDD = 2
        yymmdd = 3
    End Enum

    ''' <summary>Values 0 to 3 as the Designer's column dialog lists them; 0 and 3 give no user sort.</summary>
    Public Enum SortIndicatorEnum
        flexSortOnTriangleClick = 1
        flexSortOnAnyClick = 2
    End Enum

    Public Enum FixedRowColStyleEnum
        ThreeD = 0
        XP = 1
    End Enum

    Public Enum SelectionModeEnum
        Free = 0
        ByRow = 1
    End Enum

    Public Enum FocusRectEnum
        None = 0
        Solid = 1
    End Enum

    Public Enum DrawModeEnum
        Normal = 0
        OwnerDraw = 1
    End Enum

    Public Enum BorderStyleEnum
        None = 0
        FixedSingle = 1
    End Enum

    Public Class CellChangeEventArgs
        Inherits EventArgs
        Public ReadOnly Row As Integer, Col As Integer
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            Me.Row = row : Me.Col = col
        End Sub
    End Class

    Public Class LeaveCellEventArgs
        Inherits CellChangeEventArgs
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class RowColChangeEventArgs
        Inherits CellChangeEventArgs
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class MaskErrorEventArgs
        Inherits CellChangeEventArgs
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class ButtonClickEventArgs
        Inherits CellChangeEventArgs
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class LeaveRowEventArgs
        Inherits EventArgs
        Public ReadOnly Row As Integer
        Public Cancel As Boolean
        Public Sub New(ByVal row As Integer)
            Me.Row = row
        End Sub
    End Class

    Public Class GetCellTextEventArgs
        Inherits CellChangeEventArgs
        Public Text As String
        Public Changed As Boolean
        Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal text As String)
            MyBase.New(row, col)
            Me.Text = text
        End Sub
    End Class

    Public Class OwnerDrawCellEventArgs
        Inherits CellChangeEventArgs
        Public ReadOnly Graphics As Graphics
        Public ReadOnly Bounds As Rectangle
        Public Handled As Boolean
        Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal g As Graphics, ByVal bounds As Rectangle)
            MyBase.New(row, col)
            Graphics = g : Me.Bounds = bounds
        End Sub
    End Class
End Class

''' <summary>The drop-down list of a ComboBox column; Items is a list box's collection.</summary>
Public Class ComboBox
    Private ReadOnly m_List As New ListBox()
    Public Images As ImageList
    Public AutoComplete As Boolean
    ''' <summary>True: only an item of the list can be chosen, nothing typed.</summary>
    Public Locked As Boolean
    Public ReadOnly Property Items() As ListBox.ObjectCollection
        Get
            Return m_List.Items
        End Get
    End Property
End Class

Public Class ImageComboBoxItem
    Public ReadOnly Text As String, ImageIndex As Integer
    Public Sub New(ByVal text As String, ByVal imageIndex As Integer)
        Me.Text = text : Me.ImageIndex = imageIndex
    End Sub
    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

''' <summary>Pictures by key; Add keeps its own copy, so the caller may dispose the bitmap.</summary>
Public Class ImageCollection
    Friend ReadOnly Items As New Dictionary(Of String, Image)(StringComparer.OrdinalIgnoreCase)
    Public Sub Add(ByVal picture As Image, ByVal key As String)
        Items(key) = New Bitmap(picture)
    End Sub
    Friend Function Find(ByVal key As String) As Image
        Dim img As Image = Nothing
        If key IsNot Nothing Then Items.TryGetValue(key, img)
        Return img
    End Function
End Class

''' <summary>Margins are in centimetres; PrintRows/PrintColumns 0 print every row/column.</summary>
Public Class PageSetup
    Public CenterHorizontally As Boolean
    Public LeftMargin As Single = 2, RightMargin As Single = 2, TopMargin As Single = 2, BottomMargin As Single = 2
    Public PrintRows As Integer, PrintColumns As Integer
    Friend ReadOnly Document As New System.Drawing.Printing.PrintDocument()
End Class
