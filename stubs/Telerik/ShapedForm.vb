' Stand-in for Telerik UI for WinForms, which no registry serves: a small working replacement
' with only what frmAccesoGYM uses, a borderless form whose outline follows a rounded shape.
Imports System.Drawing.Drawing2D

Namespace Telerik.WinControls

    Public Class RoundRectShape

        Private ReadOnly radio As Integer

        Public Sub New(ByVal radius As Integer)
            radio = radius
        End Sub

        ' The outline of a rectangle whose corners are rounded at the shape's radius.
        Friend Function CreatePath(ByVal bounds As Rectangle) As GraphicsPath
            Dim path As New GraphicsPath()
            Dim d As Integer = Math.Max(1, Math.Min(radio * 2, Math.Min(bounds.Width, bounds.Height)))
            path.AddArc(bounds.X, bounds.Y, d, d, 180, 90)
            path.AddArc(bounds.Right - d, bounds.Y, d, d, 270, 90)
            path.AddArc(bounds.Right - d, bounds.Bottom - d, d, d, 0, 90)
            path.AddArc(bounds.X, bounds.Bottom - d, d, d, 90, 90)
            path.CloseFigure()
            Return path
        End Function

    End Class

End Namespace

Namespace Telerik.WinControls.UI

    Public Class ShapedForm
        Inherits Form

        Private forma As RoundRectShape
        Private colorBorde As Color = Color.Black
        Private anchoBorde As Integer = 1

        Public Sub New()
            FormBorderStyle = FormBorderStyle.None
        End Sub

        Public Property Shape() As RoundRectShape
            Get
                Return forma
            End Get
            Set(ByVal value As RoundRectShape)
                forma = value
                AplicarForma()
            End Set
        End Property

        Public Property BorderColor() As Color
            Get
                Return colorBorde
            End Get
            Set(ByVal value As Color)
                colorBorde = value
                Invalidate()
            End Set
        End Property

        Public Property BorderWidth() As Integer
            Get
                Return anchoBorde
            End Get
            Set(ByVal value As Integer)
                anchoBorde = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            AplicarForma()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If anchoBorde > 0 AndAlso forma IsNot Nothing Then
                Dim r As Rectangle = ClientRectangle
                r.Inflate(-(anchoBorde + 1) \ 2, -(anchoBorde + 1) \ 2)
                Using pen As New Pen(colorBorde, anchoBorde), path As GraphicsPath = forma.CreatePath(r)
                    e.Graphics.DrawPath(pen, path)
                End Using
            End If
        End Sub

        Private Sub AplicarForma()
            If forma IsNot Nothing AndAlso ClientSize.Width > 0 AndAlso ClientSize.Height > 0 Then
                Using path As GraphicsPath = forma.CreatePath(ClientRectangle)
                    Region = New Region(path)
                End Using
            End If
            Invalidate()
        End Sub

    End Class

End Namespace
