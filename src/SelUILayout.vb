''' <summary>
''' Fixed layout sizes for the selection forms: row height and padding, label width, and minimum and
''' initial widths for the simple and expanded form layouts.
''' </summary>
Friend Class SelUILayout
    Public Const RowHeight As Integer = 21
    Public Const RowPadding As Integer = 6
    ''' <summary>
    ''' Half of RowPadding (3 of 6).
    ''' </summary>
    Public Const RowPaddingHalf As Integer = 3
    Public Const RowLabelWidth As Integer = 120
    Public Const FormRightBorderPadding = 8
    Public Const FormMinHeight As Integer = 350
    Public Const FormMinWidthSimple As Integer = 350
    Public Const FormMinWidthExpanded As Integer = 595
    Public Const FormInitialWidthSimple As Integer = 350
    Public Const FormInitialWidthExpanded As Integer = 600
    Public Const LeftAreaInitialWidthExpanded As Integer = 290
    ''' <summary>
    ''' Tied to FormInitialWidthSimple, so in the simple layout the left area spans the whole
    ''' initial form width.
    ''' </summary>
    Public Const LeftAreaInitialWidthSimple As Integer = FormInitialWidthSimple
    Public Const RightAreaInitialWidthExpanded As Integer = 300

End Class
