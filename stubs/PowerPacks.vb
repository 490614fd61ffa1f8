' Stand-in for Microsoft.VisualBasic.PowerPacks (the Visual Basic Power Packs shapes, which Mono lacks):
' a ShapeContainer control that paints its rectangle shapes (ProRead's colour legend). Only the members
' the designers use.
Imports System.Collections.ObjectModel

Namespace Microsoft.VisualBasic.PowerPacks

    ''' <summary>
    ''' Paints rectangle shapes on a ShapeContainer, which redraws whenever a shape is added or a
    ''' shape's colour, fill, location or size changes. FillStyle holds only Transparent and Solid,
    ''' where the Power Packs enum also lists hatch patterns.
    ''' </summary>
    Public Enum FillStyle
        Transparent = 0
        Solid = 1
    End Enum

    ''' <summary>A shape drawn by the ShapeContainer it belongs to; changes repaint the container.</summary>
    Public MustInherit Class Shape
        Private m_borderColor As Color = SystemColors.WindowText
        Friend Container As ShapeContainer

        Public Property Name() As String

        Public Property BorderColor() As Color
            Get
                Return m_borderColor
            End Get
            Set(ByVal Value As Color)
                m_borderColor = Value
                Changed()
            End Set
        End Property

        Protected Sub Changed()
            If Container IsNot Nothing Then Container.Invalidate()
        End Sub

        Friend MustOverride Sub Draw(ByVal g As Graphics)
    End Class

    Public Class RectangleShape
        Inherits Shape

        Private m_bounds As New Rectangle(0, 0, 75, 23)
        Private m_fillColor As Color = Color.Black
        Private m_fillStyle As FillStyle = FillStyle.Transparent

        ''' <summary>Kept as set and not drawn: a back colour shows only with an opaque back style, which ProRead never sets.</summary>
        Public Property BackColor() As Color = SystemColors.Window

        Public Property FillColor() As Color
            Get
                Return m_fillColor
            End Get
            Set(ByVal Value As Color)
                m_fillColor = Value
                Changed()
            End Set
        End Property

        Public Property FillStyle() As FillStyle
            Get
                Return m_fillStyle
            End Get
            Set(ByVal Value As FillStyle)
                m_fillStyle = Value
                Changed()
            End Set
        End Property

        Public Property Location() As Point
            Get
                Return m_bounds.Location
            End Get
            Set(ByVal Value As Point)
                m_bounds.Location = Value
                Changed()
            End Set
        End Property

        Public Property Size() As Size
            Get
                Return m_bounds.Size
            End Get
            Set(ByVal Value As Size)
                m_bounds.Size = Value
                Changed()
            End Set
        End Property

        Friend Overrides Sub Draw(ByVal g As Graphics)
            If m_fillStyle = FillStyle.Solid Then
                Using b As New SolidBrush(m_fillColor)
                    g.FillRectangle(b, m_bounds)
                End Using
            End If
            Using p As New Pen(BorderColor)
                ' The border is always one pixel wide, because this stub has no BorderWidth or
                ' BorderStyle as the Power Packs shapes do.
                g.DrawRectangle(p, m_bounds.X, m_bounds.Y, m_bounds.Width - 1, m_bounds.Height - 1)
            End Using
        End Sub
    End Class

    Public Class ShapeCollection
        Inherits Collection(Of Shape)

        Private ReadOnly m_owner As ShapeContainer

        Friend Sub New(ByVal owner As ShapeContainer)
            m_owner = owner
        End Sub

        Public Sub AddRange(ByVal shapes() As Shape)
            For Each s As Shape In shapes
                Add(s)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Shape)
            MyBase.InsertItem(index, item)
            item.Container = m_owner
            m_owner.Invalidate()
        End Sub
    End Class

    ''' <summary>A control that paints its shapes, in order, over its background.</summary>
    Public Class ShapeContainer
        Inherits UserControl

        Private ReadOnly m_shapes As ShapeCollection

        Public Sub New()
            m_shapes = New ShapeCollection(Me)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public ReadOnly Property Shapes() As ShapeCollection
            Get
                Return m_shapes
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each s As Shape In m_shapes
                s.Draw(e.Graphics)
            Next
        End Sub
    End Class

End Namespace
