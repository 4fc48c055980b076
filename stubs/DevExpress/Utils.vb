' Stand-in for DevExpress.Utils: the enums, appearance objects, tooltip controller, SVG image holder
' and editor menu types that the program names, built on Windows Forms.
Namespace DevExpress.Utils
    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum WordWrap
        [Default]
        Wrap
        NoWrap
    End Enum

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Enum FormatType
        None
        Numeric
        DateTime
        Custom
    End Enum

    Public Enum Locations
        [Default]
        Left
        Top
        Right
        Bottom
    End Enum

    Public Enum ToolTipType
        [Default]
        Standard
        SuperTip
        Flyout
    End Enum

    Public Class FormatInfo
        Public Property FormatString As String = ""
        Public Property FormatType As FormatType = FormatType.None
    End Class

    Public Class TextOptions
        Public Property WordWrap As WordWrap = WordWrap.Default
        Public Property HAlignment As HorzAlignment = HorzAlignment.Default
    End Class

    Public Class AppearanceOptions
        Private _useForeColor As Boolean
        Friend Event Changed As EventHandler
        ''' <summary>
        ''' Unlike UseForeColor, setting this and the other Use flags raises no Changed here, so the
        ''' owner is not told to repaint, whereas DevExpress reports every option change.
        ''' </summary>
        Public Property UseFont As Boolean
        ''' <summary>Turned on and off at run time (an item's emphasis follows its state), so the owner repaints.</summary>
        Public Property UseForeColor As Boolean
            Get
                Return _useForeColor
            End Get
            Set(value As Boolean)
                _useForeColor = value : RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property UseBackColor As Boolean
        Public Property UseBorderColor As Boolean
        Public Property UseTextOptions As Boolean
    End Class

    ''' <summary>Colours and font of a control or item; Changed tells the owner to repaint.</summary>
    Public Class AppearanceObject
        Private _font As Font
        Private _foreColor As Color = Color.Empty
        Private _backColor As Color = Color.Empty
        Private _borderColor As Color = Color.Empty
        Public ReadOnly Property Options As New AppearanceOptions()
        Public ReadOnly Property TextOptions As New TextOptions()
        Public Event Changed As EventHandler

        Public Sub New()
            AddHandler Options.Changed, Sub() OnChanged()
        End Sub

        Public Property Font As Font
            Get
                Return _font
            End Get
            Set(value As Font)
                _font = value : OnChanged()
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                _foreColor = value : OnChanged()
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value : OnChanged()
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(value As Color)
                _borderColor = value : OnChanged()
            End Set
        End Property

        Public Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Function GetFont(fallback As Font) As Font
            Return If(Options.UseFont AndAlso _font IsNot Nothing, _font, fallback)
        End Function

        Public Function GetForeColor(fallback As Color) As Color
            Return If(Options.UseForeColor AndAlso Not _foreColor.IsEmpty, _foreColor, fallback)
        End Function

        Public Function GetBackColor(fallback As Color) As Color
            Return If(Options.UseBackColor AndAlso Not _backColor.IsEmpty, _backColor, fallback)
        End Function

        Public Function GetBorderColor(fallback As Color) As Color
            Return If(Options.UseBorderColor AndAlso Not _borderColor.IsEmpty, _borderColor, fallback)
        End Function
    End Class

    ''' <summary>Shows each control's tooltip title and text through a Windows Forms ToolTip.</summary>
    Public Class ToolTipController
        Inherits Component

        Private ReadOnly _toolTip As New ToolTip()

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property AutoPopDelay As Integer
            Get
                Return _toolTip.AutoPopDelay
            End Get
            Set(value As Integer)
                _toolTip.AutoPopDelay = value
            End Set
        End Property

        Public Property InitialDelay As Integer
            Get
                Return _toolTip.InitialDelay
            End Get
            Set(value As Integer)
                _toolTip.InitialDelay = value
            End Set
        End Property

        ''' <summary>
        ''' Both values are only stored: the Windows Forms ToolTip used here shows plain text
        ''' whatever they hold, whereas DevExpress uses them to choose and size the tooltip window.
        ''' </summary>
        Public Property SuperTipMaxWidth As Integer
        Public Property ToolTipType As ToolTipType

        ''' <summary>Sets the tip on the control and on the child controls that take the pointer.</summary>
        Public Sub SetToolTip(control As Control, title As String, text As String)
            Dim tip As String = If(String.IsNullOrEmpty(title), text, title & Environment.NewLine & text)
            _toolTip.SetToolTip(control, tip)
            For Each child As Control In control.Controls
                SetToolTip(child, title, text)
            Next
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _toolTip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace

Namespace DevExpress.Utils.Svg
    ''' <summary>Holds an SVG document. Drawing SVG is a renderer and is not rebuilt here.</summary>
    Public Class SvgImage
        Public ReadOnly Property Document As String

        Public Sub New(document As String)
            Me.Document = document
        End Sub

        Public Shared Function FromStream(stream As IO.Stream) As SvgImage
            Using reader As New IO.StreamReader(stream)
                Return New SvgImage(reader.ReadToEnd())
            End Using
        End Function
    End Class
End Namespace

Namespace DevExpress.Utils.Menu
    Public Class DXMenuItem
        Public Property Caption As String
        Public Property Enabled As Boolean = True
        Public Event Click As EventHandler

        Public Sub New(caption As String, Optional click As EventHandler = Nothing)
            Me.Caption = caption
            If click IsNot Nothing Then AddHandler Me.Click, click
        End Sub

        Public Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class DXSubMenuItem
        Inherits DXMenuItem

        Public ReadOnly Property Items As New List(Of DXMenuItem)()

        Public Sub New(caption As String)
            MyBase.New(caption)
        End Sub
    End Class
End Namespace
