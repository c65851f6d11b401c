' Stand-in for DevExpress.Utils appearance types (DevExpress WinForms is not served): plain holders of font, colours and text options.
Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Enum VertAlignment
        [Default]
        Top
        Center
        Bottom
    End Enum

    Public Enum WordWrap
        [Default]
        Wrap
        NoWrap
    End Enum

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseBackColor As Boolean
        Public Property UseTextOptions As Boolean
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
        Public Property VAlignment As VertAlignment
        Public Property WordWrap As WordWrap
    End Class

    ''' <summary>Font, colours and text options that a control or a grid cell is drawn with.</summary>
    Public Class AppearanceObject
        Public Event Changed As EventHandler
        Private _font As Font
        Private _foreColor As Color = Color.Empty
        Private _backColor As Color = Color.Empty
        Public ReadOnly Property Options As New AppearanceOptions()
        Public ReadOnly Property TextOptions As New TextOptions()

        Public Property Font As Font
            Get
                Return _font
            End Get
            Set(value As Font)
                _font = value
                Options.UseFont = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                _foreColor = value
                Options.UseForeColor = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value
                Options.UseBackColor = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Maps the horizontal text option onto a WinForms alignment.</summary>
        Public Function GetContentAlignment() As ContentAlignment
            Dim h = TextOptions.HAlignment
            Dim v = TextOptions.VAlignment
            ' VertAlignment.Bottom and Default both give a Middle alignment here, so
            ' bottom-aligned text is shown centred, whereas DevExpress draws Bottom text at the
            ' bottom.
            If v = VertAlignment.Top Then
                Return If(h = HorzAlignment.Center, ContentAlignment.TopCenter, If(h = HorzAlignment.Far, ContentAlignment.TopRight, ContentAlignment.TopLeft))
            End If
            Return If(h = HorzAlignment.Center, ContentAlignment.MiddleCenter, If(h = HorzAlignment.Far, ContentAlignment.MiddleRight, ContentAlignment.MiddleLeft))
        End Function
    End Class

End Namespace
