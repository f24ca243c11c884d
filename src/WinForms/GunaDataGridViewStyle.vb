' Exposes a GunaDataGridView's appearance as nested, expandable property groups, so a designer
' property grid can edit rows, column headers, alternating rows and whole-grid settings in one
' place. GunaDataGridViewThemeStyle is built from a grid and builds the three sub-style objects
' itself, handing each the grid's own default cell style objects. Color and font properties read
' and write those shared style objects in place. Height, border and sizing-mode properties go to
' the grid itself. Only the rows border style is also kept in a field of its own.
Imports System.ComponentModel

Namespace WinForms
''' <summary>
''' The debugger steps over these accessors, and ExpandableObjectConverter makes the property grid
''' show each instance as a collapsible node whose children are the public properties below.
''' </summary>
<DebuggerStepThrough>
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class GunaDataGridViewRowsStyle
    ''' <summary>
    ''' Cell style that the grid uses for ordinary rows (its RowsDefaultCellStyle when built by
    ''' GunaDataGridViewThemeStyle); color and font setters change it in place.
    ''' </summary>
    Private sender As DataGridViewCellStyle
    ''' <summary>
    ''' Grid whose row template and cell border style Height and BorderStyle change.
    ''' </summary>
    Private parent As GunaDataGridView

    Sub New(sender As DataGridViewCellStyle, parent As GunaDataGridView)
        Me.sender = sender
        Me.parent = parent
    End Sub

    Private Property Self As GunaDataGridView
        Get
            ' With no grid supplied, every read of Self builds a separate new GunaDataGridView, so
            ' a value written through it is not seen on the next read.
            If parent IsNot Nothing Then
                Return parent
            Else
                Return New GunaDataGridView
            End If
        End Get
        Set(value As GunaDataGridView)

        End Set
    End Property
    Private Property Inner As DataGridViewCellStyle
        Get
            ' The same fallback applies to the cell style: a missing style yields a fresh
            ' DataGridViewCellStyle on each access.
            If sender IsNot Nothing Then
                Return sender
            Else
                Return New DataGridViewCellStyle
            End If
        End Get
        Set(value As DataGridViewCellStyle)

        End Set
    End Property

    Public Property Height As Integer
        Get
            ' RowTemplate is the pattern the grid copies for rows it adds, so a new height applies
            ' to rows created after the change.
            Return Self.RowTemplate.Height
        End Get
        Set(value As Integer)
            Self.RowTemplate.Height = value
        End Set
    End Property
    ''' <summary>
    ''' Starts at SingleHorizontal, but this default reaches the grid only when the setter runs. The
    ''' getter returns this field, not the grid's current CellBorderStyle.
    ''' </summary>
    Private _borderStyle As DataGridViewCellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
    Public Property BorderStyle As DataGridViewCellBorderStyle
        Get
            Return _borderStyle
        End Get
        Set(value As DataGridViewCellBorderStyle)
            Self.CellBorderStyle = value
            _borderStyle = value
        End Set
    End Property

    Public Property BackColor As Color
        Get
            ' The style object is shared with the grid, so a write here restyles the rows with no
            ' further call.
            Return Inner.BackColor
        End Get
        Set(value As Color)
            Inner.BackColor = value
        End Set
    End Property
    Public Property ForeColor As Color
        Get
            Return Inner.ForeColor
        End Get
        Set(value As Color)
            Inner.ForeColor = value
        End Set
    End Property
    Public Property Font As Font
        Get
            Return Inner.Font
        End Get
        Set(value As Font)
            Inner.Font = value
        End Set
    End Property
   
    ''' <summary>
    ''' Selection colors apply to selected cells in rows that are not alternating rows.
    ''' </summary>
    Public Property SelectionBackColor As Color
        Get
            Return Inner.SelectionBackColor
        End Get
        Set(value As Color)
            Inner.SelectionBackColor = value
        End Set
    End Property
    Public Property SelectionForeColor As Color
        Get
            Return Inner.SelectionForeColor
        End Get
        Set(value As Color)
            Inner.SelectionForeColor = value
        End Set
    End Property
End Class

<DebuggerStepThrough>
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class GunaDataGridViewHeaderStyle
    ''' <summary>
    ''' Receives the grid's ColumnHeadersDefaultCellStyle when built by GunaDataGridViewThemeStyle.
    ''' </summary>
    Private sender As DataGridViewCellStyle
    Private parent As GunaDataGridView

    Sub New(sender As DataGridViewCellStyle, parent As GunaDataGridView)
        Me.sender = sender
        Me.parent = parent
    End Sub

    ''' <summary>
    ''' Same fallback as in the rows style: a missing grid gives a new, separate instance on each
    ''' read.
    ''' </summary>
    Private Property Self As GunaDataGridView
        Get
            If parent IsNot Nothing Then
                Return parent
            Else
                Return New GunaDataGridView
            End If
        End Get
        Set(value As GunaDataGridView)

        End Set
    End Property
    Private Property Inner As DataGridViewCellStyle
        Get
            If sender IsNot Nothing Then
                Return sender
            Else
                Return New DataGridViewCellStyle
            End If
        End Get
        Set(value As DataGridViewCellStyle)

        End Set
    End Property

    ''' <summary>
    ''' Chooses between fixed, user-resizable and content-sized header height; the Height setter
    ''' below may change it.
    ''' </summary>
    Public Property HeaightSizeMode As DataGridViewColumnHeadersHeightSizeMode
        Get
            Return Self.ColumnHeadersHeightSizeMode
        End Get
        Set(value As DataGridViewColumnHeadersHeightSizeMode)
            Self.ColumnHeadersHeightSizeMode = value
        End Set
    End Property
    Public Property Height As Integer
        Get
            Return Self.ColumnHeadersHeight
        End Get
        Set(value As Integer)
            ' Under AutoSize the grid sizes headers from their content, so the mode is switched
            ' first to let the explicit height take effect; other modes are left alone. For
            ' example, mode AutoSize with value 40 ends as EnableResizing with height 40.
            If Self.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize Then
                Self.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
            End If
            Self.ColumnHeadersHeight = value
        End Set
    End Property
    Public Property BorderStyle As DataGridViewHeaderBorderStyle
        Get
            Return Self.ColumnHeadersBorderStyle
        End Get
        Set(value As DataGridViewHeaderBorderStyle)
            Self.ColumnHeadersBorderStyle = value
        End Set
    End Property
    Public Property BackColor As Color
        Get
            Return Inner.BackColor
        End Get
        Set(value As Color)
            Inner.BackColor = value
        End Set
    End Property
    Public Property ForeColor As Color
        Get
            Return Inner.ForeColor
        End Get
        Set(value As Color)
            Inner.ForeColor = value
        End Set
    End Property
    Public Property Font As Font
        Get
            Return Inner.Font
        End Get
        Set(value As Font)
            Inner.Font = value
        End Set
    End Property
End Class

<DebuggerStepThrough>
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class GunaDataGridViewAlternatingRowsStyle
    ''' <summary>
    ''' No grid reference is needed, because every property here lives on the alternating-rows cell
    ''' style itself.
    ''' </summary>
    Private sender As DataGridViewCellStyle

    Sub New(sender As DataGridViewCellStyle)
        Me.sender = sender
    End Sub

    Private Property Inner As DataGridViewCellStyle
        Get
            ' A missing style falls back to a new, separate DataGridViewCellStyle on each access.
            If sender IsNot Nothing Then
                Return sender
            Else
                Return New DataGridViewCellStyle
            End If
        End Get
        Set(value As DataGridViewCellStyle)

        End Set
    End Property

    Public Property BackColor As Color
        Get
            Return Inner.BackColor
        End Get
        Set(value As Color)
            Inner.BackColor = value
        End Set
    End Property
    Public Property ForeColor As Color
        Get
            Return Inner.ForeColor
        End Get
        Set(value As Color)
            Inner.ForeColor = value
        End Set
    End Property
    Public Property Font As Font
        Get
            Return Inner.Font
        End Get
        Set(value As Font)
            Inner.Font = value
        End Set
    End Property
   
    Public Property SelectionBackColor As Color
        Get
            Return Inner.SelectionBackColor
        End Get
        Set(value As Color)
            Inner.SelectionBackColor = value
        End Set
    End Property
    Public Property SelectionForeColor As Color
        Get
            Return Inner.SelectionForeColor
        End Get
        Set(value As Color)
            Inner.SelectionForeColor = value
        End Set
    End Property
End Class

<DebuggerStepThrough>
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class GunaDataGridViewThemeStyle
    Private sender As GunaDataGridView
    ''' <summary>
    ''' The grid must be stored before the sub-styles are built, because Self reads it. Each
    ''' sub-style gets the grid's live default style objects, so editing the three groups edits the
    ''' grid directly.
    ''' </summary>
    Sub New(sender As GunaDataGridView)
        Me.sender = sender
        Me.AlternatingRowsStyle = New GunaDataGridViewAlternatingRowsStyle(Self.AlternatingRowsDefaultCellStyle)
        Me.RowsStyle = New GunaDataGridViewRowsStyle(Self.RowsDefaultCellStyle, Me.sender)
        Me.HeaderStyle = New GunaDataGridViewHeaderStyle(Self.ColumnHeadersDefaultCellStyle, Me.sender)
    End Sub

    Private Property Self As GunaDataGridView
        Get
            If sender IsNot Nothing Then
                Return sender
            Else
                Return New GunaDataGridView
            End If
        End Get
        Set(value As GunaDataGridView)

        End Set
    End Property

    ''' <summary>
    ''' Content serialization makes the designer write out each sub-style's own properties rather
    ''' than the object as a whole. These auto-properties are filled once, in the constructor.
    ''' </summary>
    <Browsable(True)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
    Public Property RowsStyle() As GunaDataGridViewRowsStyle
    <Browsable(True)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
    Public Property HeaderStyle() As GunaDataGridViewHeaderStyle
    <Browsable(True)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
    Public Property AlternatingRowsStyle() As GunaDataGridViewAlternatingRowsStyle

    ''' <summary>
    ''' Maps to the grid's BackgroundColor, the area not covered by cells, not to any cell's back
    ''' color.
    ''' </summary>
    Public Property BackColor As Color
        Get
            Return Self.BackgroundColor
        End Get
        Set(value As Color)
            Self.BackgroundColor = value
        End Set
    End Property
    Public Property GridColor As Color
        Get
            Return Self.GridColor
        End Get
        Set(value As Color)
            Self.GridColor = value
        End Set
    End Property
    ''' <summary>
    ''' Brackets are needed because ReadOnly is a Visual Basic keyword.
    ''' </summary>
    Public Property [ReadOnly] As Boolean
        Get
            Return Self.ReadOnly
        End Get
        Set(value As Boolean)
            Self.ReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the text shown on the collapsed node in the property grid; it summarises only the
    ''' three top-level values.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "BackColor: " & BackColor.ToString & "; GridColor: " & GridColor.ToString & "; ReadOnly: " & Me.ReadOnly.ToString
    End Function
End Class
End Namespace
